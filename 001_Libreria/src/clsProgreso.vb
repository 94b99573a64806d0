' Progress reporter with empty methods; Progreso always returns True to callers.
Option Strict Off
Option Explicit On

Public Class clsProgreso

    Public Sub clear()
    End Sub
    Public Function Progreso(ByVal sMsg As String, ByVal lValor As Long, ByVal lMax As Long, ByVal frmMenu As Object) As Boolean
        Return True
    End Function

End Class
