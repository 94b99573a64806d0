Public Class frmResultados

    Public sCodigoValor As String
    Public sDescripcionValor As String

    Private Sub frmResultados_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub grd_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles grd.KeyDown

    End Sub

    Private Sub grd_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles grd.KeyPress

    End Sub

    ''' <summary>
    ''' Keeps the chosen code and description, then ends the dialog through DialogResult, which keeps
    ''' the form alive so the caller can still read both fields.
    ''' </summary>
    Private Sub grd_Seleccion(ByVal sCodigo As String, ByVal sDescripcion As String) Handles grd.Seleccion
        sCodigoValor = sCodigo
        sDescripcionValor = sDescripcion
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
