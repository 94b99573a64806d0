''' <summary>
''' Pares campo/valor que se convierten en el SET de un insert o replace.
''' </summary>
Public Class clsRegistro
    Private items As New List(Of clsRegItem)
    Public Sub limpiar()
        items.Clear()
    End Sub
    Public Sub Add(ByVal campo As String, ByVal valor As Object)
        Dim o As New clsRegItem
        o.nombre = campo
        o.Dato = valor
        items.Add(o)
    End Sub
    Default Public ReadOnly Property Item(ByVal campo As String) As clsRegItem
        Get
            Return items.Find(Function(o) UCase(o.nombre) = UCase(campo))
        End Get
    End Property
    ''' <summary>
    ''' " set `a`=1,`b`='x'": column names in backquotes, since some (sql) are reserved words.
    ''' </summary>
    Public Function getString() As String
        Dim s As New clsString
        For Each o As clsRegItem In items
            If s.Largo > 0 Then s.Add(",")
            s.Add("`" & o.nombre & "`=" & o.Comillas)
        Next
        Return " set " & s.Texto
    End Function
End Class
