''' <summary>
''' Shows a modal prompt with one of three inputs (text `txt`, number `num`, date `fec`). It checks
''' the visible input against the blank, minimum-length and maximum-value settings, and reports
''' acceptance through `ok`. The caller sets `tipo`, `bPermiteBlanco`, `minimo` and `valorMaximo`
''' before showing the form, because Load reads `tipo` and the checks read the rest. Both buttons
''' close with DialogResult.OK, so only `ok` tells acceptance from cancel. The TextChanged handlers
''' repeat the OK checks without messages, so the input turns salmon as the user types.
''' </summary>
Public Class frmInputBox
    Public bPermiteBlanco As Boolean
    ''' <summary>
    ''' Minimum text length; zero or less turns the check off, and it counts characters, not numeric
    ''' value.
    ''' </summary>
    Public minimo As Integer
    ''' <summary>
    ''' Upper bound compared with mb.Valor of the text; zero or less turns the check off, and a
    ''' value equal to it passes.
    ''' </summary>
    Public valorMaximo As Integer
    Dim bOK As Boolean
    Dim sTipo As String
    ''' <summary>
    ''' "N" shows num, "C" shows txt and "D" shows fec; any other value keeps the designer's
    ''' visibility, because only Load reads it.
    ''' </summary>
    Public WriteOnly Property tipo() As String
        Set(ByVal value As String)
            sTipo = value
        End Set
    End Property

    Public ReadOnly Property ok() As Boolean
        Get
            Return bOK
        End Get
    End Property
    ''' <summary>
    ''' Ending through DialogResult (not Hide, which left the owner disabled under Mono) keeps the instance alive, so the caller can still read ok after
    ''' the dialog returns.
    ''' </summary>
    Private Sub botCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botCancelar.Click
        bOK = False
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botOk.Click
        ' The shown input is the one checked: num for numbers, fec for dates, txt otherwise.
        Dim c As Control = txt
        If Not txt.Visible Then
            ' When txt is hidden, num is used if it is visible and fec otherwise.
            c = IIf(num.Visible, num, fec)
        End If
        c.BackColor = System.Drawing.Color.White
        ' The checks run in order and only the first failure is reported; with minimo 3 and text
        ' "ab", the length message names 3.
        If c.Text = "" And bPermiteBlanco = False Then
            MsgBox("No se permite dejar en blanco el campo", MsgBoxStyle.Critical)
            c.BackColor = Color.Salmon
            c.Focus()
        ElseIf minimo > 0 And Len(c.Text) < minimo Then

            MsgBox("Ingresar como mínimo " & minimo & " caracteres", MsgBoxStyle.Critical)
            c.BackColor = Color.Salmon
            c.Focus()
        ElseIf valorMaximo > 0 And mb.Valor(c.Text) > valorMaximo Then

            MsgBox("El valor máximo para este campo es de " & valorMaximo, MsgBoxStyle.Critical)
            c.BackColor = Color.Salmon
            c.Focus()
        Else
            ' This is the only place bOK becomes True, so a caller reading ok sees False after
            ' Cancel or a closed form.
            bOK = True
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub frmInputBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If sTipo = "N" Then
            fec.Visible = False
            num.Visible = True
            txt.Visible = False
        ElseIf sTipo = "C" Then
            fec.Visible = False
            num.Visible = False
            txt.Visible = True
        ElseIf sTipo = "D" Then
            fec.Visible = True
            num.Visible = False
            txt.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Uses the same rules as botOk_Click, but colouring is its only effect; fec has no such
    ''' handler.
    ''' </summary>
    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt.TextChanged
        txt.BackColor = System.Drawing.Color.White
        If txt.Text = "" And bPermiteBlanco = False Then
            txt.BackColor = Color.Salmon
        ElseIf minimo > 0 And Len(txt.Text) < minimo Then
            txt.BackColor = Color.Salmon
        ElseIf valorMaximo > 0 And mb.Valor(txt.Text) > valorMaximo Then
            txt.BackColor = Color.Salmon
        Else
        End If
    End Sub

    Private Sub num_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles num.TextChanged
        num.BackColor = System.Drawing.Color.White
        If num.Text = "" And bPermiteBlanco = False Then
            num.BackColor = Color.Salmon
        ElseIf minimo > 0 And Len(num.Text) < minimo Then
            num.BackColor = Color.Salmon
        ElseIf valorMaximo > 0 And mb.Valor(num.Text) > valorMaximo Then
            num.BackColor = Color.Salmon
        Else
        End If

    End Sub
End Class
