<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInputCombo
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
        Me.cbo = New Libreria.mbCombo()
        Me.SuspendLayout()
        '
        'lblPrompt
        '
        Me.lblPrompt.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrompt.Location = New System.Drawing.Point(0, 1)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(534, 55)
        Me.lblPrompt.TabIndex = 0
        Me.lblPrompt.Text = "Prompt"
        '
        'botOk
        '
        Me.botOk.Location = New System.Drawing.Point(561, 1)
        Me.botOk.Name = "botOk"
        Me.botOk.Size = New System.Drawing.Size(75, 23)
        Me.botOk.TabIndex = 1
        Me.botOk.Text = "Ok"
        Me.botOk.UseVisualStyleBackColor = True
        '
        'botCancelar
        '
        Me.botCancelar.Location = New System.Drawing.Point(561, 30)
        Me.botCancelar.Name = "botCancelar"
        Me.botCancelar.Size = New System.Drawing.Size(75, 23)
        Me.botCancelar.TabIndex = 2
        Me.botCancelar.Text = "Cancelar"
        Me.botCancelar.UseVisualStyleBackColor = True
        '
        'cbo
        '
        Me.cbo.codigoTexto = "0"
        Me.cbo.codigoTitulo = "Código"
        Me.cbo.codigoValor = 0
        Me.cbo.descripcion = ""
        Me.cbo.descripcionTitulo = "Descripción"
        Me.cbo.Location = New System.Drawing.Point(3, 59)
        Me.cbo.MinimumSize = New System.Drawing.Size(300, 20)
        Me.cbo.Name = "cbo"
        Me.cbo.Size = New System.Drawing.Size(633, 44)
        Me.cbo.soloLectura = False
        Me.cbo.sql = Nothing
        Me.cbo.TabIndex = 0
        Me.cbo.tabla = Nothing
        '
        'frmInputCombo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(638, 103)
        Me.ControlBox = False
        Me.Controls.Add(Me.cbo)
        Me.Controls.Add(Me.botCancelar)
        Me.Controls.Add(Me.botOk)
        Me.Controls.Add(Me.lblPrompt)
        Me.Name = "frmInputCombo"
        Me.Text = "Titulo..."
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents botOk As System.Windows.Forms.Button
    Friend WithEvents botCancelar As System.Windows.Forms.Button
    Friend WithEvents cbo As Libreria.mbCombo
End Class
