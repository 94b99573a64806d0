''' <summary>
''' Lets the user pick from the combo `cbo` in a modal dialog and hands back the chosen code and
''' description. Each Seleccion event stores both values and enables OK once the code is non-empty.
''' OK then reads them again from cbo and sets `Ok`. Cancel clears only the code.
''' </summary>
Public Class frmInputCombo
    Dim bOK As Boolean
    Dim sCod As String
    Dim sDes As String
    Public ReadOnly Property Ok() As Boolean
        Get
            Return bOK
        End Get
    End Property

    Private Sub cbo_GotFocus()
        bOK = False
        botOk.Enabled = False
    End Sub
    Public ReadOnly Property getCodigo() As String
        Get
            Return sCod
        End Get
    End Property
    Public ReadOnly Property getDescripcion() As String
        Get
            Return sDes
        End Get
    End Property
    Public Sub New()
        InitializeComponent()
        ' OK stays disabled until cbo raises Seleccion with a non-empty code.
        botOk.Enabled = False
    End Sub
    Private Sub botCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botCancelar.Click
        ' sDes keeps the last selection, so callers should check Ok or an empty code.
        sCod = ""
        bOK = False
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botOk.Click
        sCod = cbo.codigoTexto
        sDes = cbo.descripcion
        bOK = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cbo_Seleccion(ByVal sCodigo As String, ByVal sDescripcion As String) Handles cbo.Seleccion
        sCod = sCodigo
        sDes = sDescripcion
        ' An empty code leaves OK as it was, so an earlier enable is not undone.
        If sCod = "" Then
        Else
            botOk.Enabled = True
            botOk.Select()
            botOk.Focus()
        End If
    End Sub
End Class
