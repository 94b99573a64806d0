<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSeries
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPrompt = New System.Windows.Forms.Label()
        Me.txtSeries = New System.Windows.Forms.TextBox()
        Me.lstSeries = New System.Windows.Forms.CheckedListBox()
        Me.botOk = New System.Windows.Forms.Button()
        Me.botCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblPrompt
        '
        Me.lblPrompt.Location = New System.Drawing.Point(12, 9)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(360, 20)
        Me.lblPrompt.Text = "Series"
        '
        'txtSeries: one serial number per line (entries)
        '
        Me.txtSeries.Location = New System.Drawing.Point(12, 32)
        Me.txtSeries.AcceptsReturn = True
        Me.txtSeries.Multiline = True
        Me.txtSeries.Name = "txtSeries"
        Me.txtSeries.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSeries.Size = New System.Drawing.Size(360, 200)
        Me.txtSeries.TabIndex = 0
        '
        'lstSeries: serial numbers in stock to pick from (exits)
        '
        Me.lstSeries.CheckOnClick = True
        Me.lstSeries.Location = New System.Drawing.Point(12, 32)
        Me.lstSeries.Name = "lstSeries"
        Me.lstSeries.Size = New System.Drawing.Size(360, 200)
        Me.lstSeries.TabIndex = 1
        Me.lstSeries.Visible = False
        '
        'botOk
        '
        Me.botOk.Location = New System.Drawing.Point(216, 240)
        Me.botOk.Name = "botOk"
        Me.botOk.Size = New System.Drawing.Size(75, 25)
        Me.botOk.TabIndex = 2
        Me.botOk.Text = "&Aceptar"
        '
        'botCancelar
        '
        Me.botCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.botCancelar.Location = New System.Drawing.Point(297, 240)
        Me.botCancelar.Name = "botCancelar"
        Me.botCancelar.Size = New System.Drawing.Size(75, 25)
        Me.botCancelar.TabIndex = 3
        Me.botCancelar.Text = "&Cancelar"
        '
        'frmSeries
        '
        Me.AcceptButton = Me.botOk
        Me.CancelButton = Me.botCancelar
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 277)
        Me.Controls.Add(Me.lblPrompt)
        Me.Controls.Add(Me.txtSeries)
        Me.Controls.Add(Me.lstSeries)
        Me.Controls.Add(Me.botOk)
        Me.Controls.Add(Me.botCancelar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmSeries"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSeries"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents txtSeries As System.Windows.Forms.TextBox
    Friend WithEvents lstSeries As System.Windows.Forms.CheckedListBox
    Friend WithEvents botOk As System.Windows.Forms.Button
    Friend WithEvents botCancelar As System.Windows.Forms.Button
End Class
