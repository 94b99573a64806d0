' A short-format date picker that can jump to the first of the current month, renders its value as
' a quoted yyyy-MM-dd SQL literal, and turns Enter into Tab.
Imports System.Windows.Forms

Public Class mbDateTimePicker
    Inherits DateTimePicker

    Sub New()
        MyBase.New()

        Format = DateTimePickerFormat.Short

    End Sub
    Public Sub mesPrimerDiaSet()
        Value = DateSerial(Year(Date.Today), Month(Date.Today), 1)
    End Sub
    Public Function fechaSQL() As String
        Return "'" & Value.ToString("yyyy-MM-dd") & "'"
    End Function

    Private Sub mbDateTimePicker_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyValue = Keys.Enter Then
            ' Swallows the Enter so that only the sent Tab moves focus.
            e.SuppressKeyPress = True
            SendKeys.Send("{TAB}")
        End If

    End Sub

    Private Sub mbDateTimePicker_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

    End Sub
End Class
