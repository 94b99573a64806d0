''' <summary>
''' Pide usuario (código o nombre) y clave; deja usr.valido en True sólo si el usuario existe, la
''' clave coincide y está activo.
''' </summary>
Public Class frmLogin
    Inherits System.Windows.Forms.Form
    Private usr As clsUsuario
    Private WithEvents txtUsuario As New TextBoxExtend.TextBoxText
    Private WithEvents txtClave As New TextBoxExtend.TextBoxText
    Private WithEvents botOk As New Button
    Private botCancelar As New Button
    Public Sub New(ByVal con As conexion, ByVal usuario As clsUsuario, ByVal iSistema As clsUsuario.sistema)
        usr = usuario
        ' The user is marked not valid before the dialog opens, so closing it with Cancel or the
        ' window box leaves the user unsigned.
        usr.valido = False
        usr.iSistema = iSistema
        Me.Text = "Firmar"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(330, 80)
        Dim lblUsuario As New Label With {.Text = "Usuario", .Location = New Point(10, 14), .AutoSize = True}
        Dim lblClave As New Label With {.Text = "Clave", .Location = New Point(10, 44), .AutoSize = True}
        txtUsuario.SetBounds(80, 10, 150, 20)
        txtClave.SetBounds(80, 40, 150, 20)
        txtClave.PasswordChar = "*"c
        botOk.SetBounds(245, 9, 75, 23)
        botOk.Text = "Ok"
        botCancelar.SetBounds(245, 39, 75, 23)
        botCancelar.Text = "Cancelar"
        botCancelar.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {lblUsuario, txtUsuario, lblClave, txtClave, botOk, botCancelar})
        Me.AcceptButton = botOk
        Me.CancelButton = botCancelar
    End Sub
    Private Sub botOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles botOk.Click
        ' The checks run in order: existence, then password, then active state. buscar loads the
        ' user that clave and estaActivo then read, and each failure shows its own message.
        If txtUsuario.Text = "" OrElse Not usr.buscar(txtUsuario.Text) Then
            MsgBox("Usuario no existe", MsgBoxStyle.Critical)
        ElseIf usr.clave() <> txtClave.Text Then
            MsgBox("Clave incorrecta", MsgBoxStyle.Critical)
        ElseIf Not usr.estaActivo() Then
            MsgBox("Usuario inactivo", MsgBoxStyle.Critical)
        Else
            ' Success closes the form without touching valido here; Exit Sub skips the reset
            ' below.
            Me.Close()
            Exit Sub
        End If
        ' Any failed check clears valido and closes the form, so a wrong password ends the dialog
        ' instead of letting the user try again.
        usr.valido = False
        Me.Close()
    End Sub
End Class
