' Numeric text box that filters typed keys to digits, Backspace and one decimal point, and reads
' its text as a Double.
Imports System.Windows.Forms
Namespace TextBoxExtend
Public Class TextBoxDecimal
    Inherits TextBoxText
    Private m_requerido As Boolean = False
    Public Sub ChangeText(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' A "." is refused whenever the text already holds one, even if that text is selected.
        If (Not Char.IsDigit(e.KeyChar) And e.KeyChar <> ControlChars.Back _
           And (e.KeyChar <> "."c Or CType(sender, TextBox).Text.IndexOfAny(".") <> -1)) Then

            e.Handled = True '"."c es un char
        End If
    End Sub
    Public ReadOnly Property valor() As Double
        Get
            Return mb.Valor(Me.Text)
        End Get
    End Property
End Class
End Namespace
