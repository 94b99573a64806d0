<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInputBox
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPrompt = New System.Windows.Forms.Label()
        Me.botOk = New System.Windows.Forms.Button()
        Me.botCancelar = New System.Windows.Forms.Button()
        Me.txt = New Libreria.TextBoxExtend.TextBoxText()
        Me.num = New Libreria.TextBoxExtend.TextBoxDecimal()
        Me.fec = New System.Windows.Forms.DateTimePicker()
        Me.SuspendLayout()
        '
        'lblPrompt
        '
        Me.lblPrompt.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrompt.Location = New System.Drawing.Point(13, 13)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(395, 58)
        Me.lblPrompt.TabIndex = 0
        Me.lblPrompt.Text = "lblPrompt"
        '
        'botOk
        '
        Me.botOk.Location = New System.Drawing.Point(414, 12)
        Me.botOk.Name = "botOk"
        Me.botOk.Size = New System.Drawing.Size(75, 23)
        Me.botOk.TabIndex = 1
        Me.botOk.Text = "Ok"
        Me.botOk.UseVisualStyleBackColor = True
        '
        'botCancelar
        '
        Me.botCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.botCancelar.Location = New System.Drawing.Point(414, 41)
        Me.botCancelar.Name = "botCancelar"
        Me.botCancelar.Size = New System.Drawing.Size(75, 23)
        Me.botCancelar.TabIndex = 2
        Me.botCancelar.Text = "Cancelar"
        Me.botCancelar.UseVisualStyleBackColor = True
        '
        'txt
        '
        Me.txt.BackColor = System.Drawing.Color.LightGray
        Me.txt.Location = New System.Drawing.Point(2, 94)
        Me.txt.Name = "txt"
        Me.txt.requerido = False
        Me.txt.returnIgualTab = True
        Me.txt.Size = New System.Drawing.Size(487, 20)
        Me.txt.TabIndex = 0
        '
        'num
        '
        Me.num.BackColor = System.Drawing.Color.LightGray
        Me.num.Location = New System.Drawing.Point(2, 94)
        Me.num.Name = "num"
        Me.num.requerido = False
        Me.num.returnIgualTab = True
        Me.num.Size = New System.Drawing.Size(487, 20)
        Me.num.TabIndex = 0
        '
        'fec
        '
        Me.fec.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.fec.Location = New System.Drawing.Point(2, 93)
        Me.fec.Name = "fec"
        Me.fec.Size = New System.Drawing.Size(487, 20)
        Me.fec.TabIndex = 0
        '
        'frmInputBox
        '
        Me.AcceptButton = Me.botOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.botCancelar
        Me.ClientSize = New System.Drawing.Size(492, 126)
        Me.Controls.Add(Me.fec)
        Me.Controls.Add(Me.num)
        Me.Controls.Add(Me.txt)
        Me.Controls.Add(Me.botCancelar)
        Me.Controls.Add(Me.botOk)
        Me.Controls.Add(Me.lblPrompt)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInputBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmInputBox"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents botOk As System.Windows.Forms.Button
    Friend WithEvents botCancelar As System.Windows.Forms.Button
    Friend WithEvents txt As Libreria.TextBoxExtend.TextBoxText
    Friend WithEvents num As Libreria.TextBoxExtend.TextBoxDecimal
    Friend WithEvents fec As System.Windows.Forms.DateTimePicker
End Class
