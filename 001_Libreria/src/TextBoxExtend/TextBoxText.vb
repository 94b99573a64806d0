' Text box that colours its background by state and can turn Enter into Tab. The colour is
' recomputed by one routine whenever the text changes, focus arrives or leaves, or the required
' flag is set; clicks and focus select the whole text.
Imports System.Windows.Forms
Namespace TextBoxExtend
Public Class TextBoxText
    Inherits TextBox
    Private m_requerido As Boolean = False
    Private m_returnIgualTab As Boolean = True
    Public Property returnIgualTab() As Boolean
        Get
            Return m_returnIgualTab
        End Get
        Set(ByVal Value As Boolean)
            m_returnIgualTab = Value
        End Set
    End Property
    Public Property requerido() As Boolean
        Get
            Return m_requerido
        End Get
        Set(ByVal Value As Boolean)
            m_requerido = Value
            ' Recolours at once, since otherwise the new flag would only show on the next edit or
            ' focus change.
            requeridoValidar()
        End Set
    End Property
    ''' <summary>
    ''' Read-only wins over everything (MistyRose); otherwise any non-empty text is green, and an
    ''' empty box is pink if required or gray if not.
    ''' </summary>
    Private Sub requeridoValidar()
        If Me.ReadOnly Then
            BackColor = Color.MistyRose
        Else
            If m_requerido Then
                If Text = "" Then
                    BackColor = Color.LightPink
                Else
                    BackColor = Color.LightGreen
                End If
            Else
                If Text <> "" Then
                    BackColor = Color.LightGreen
                Else
                    BackColor = Color.LightGray
                End If
            End If
        End If
    End Sub
    Private Sub TextBoxText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        Me.SelectAll()
    End Sub
    ''' <summary>
    ''' Changing ReadOnly does not recolour by itself, so the colour is refreshed here as focus
    ''' arrives.
    ''' </summary>
    Private Sub TextBoxText_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.GotFocus
        requeridoValidar()
        Me.SelectAll()
    End Sub
    Private Sub TextBoxText_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        If m_returnIgualTab Then
            ' Enter becomes a Tab keystroke, which moves focus on; the Enter itself is
            ' not marked handled.
            If e.KeyChar = ControlChars.Cr Then
                 SendKeys.Send("{TAB}")
            End If
        End If
    End Sub
    Private Sub TextBoxText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.LostFocus
        requeridoValidar()
    End Sub
    Private Sub TextBoxText_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.TextChanged
        requeridoValidar()
    End Sub
End Class
End Namespace
