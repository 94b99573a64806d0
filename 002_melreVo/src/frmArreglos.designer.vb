<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmArreglos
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
        Me.grd = New Libreria.mbGrid()
        Me.botNuevo = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'grd
        '
        Me.grd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grd.codigoCol = 0
        Me.grd.descripcionCol = 0
        Me.grd.distinct = False
        Me.grd.Location = New System.Drawing.Point(-5, 47)
        Me.grd.Name = "grd"
        Me.grd.Size = New System.Drawing.Size(785, 319)
        Me.grd.TabIndex = 0
        '
        'botNuevo
        '
        Me.botNuevo.Image = My.Resources.Resources.Nuevo
        Me.botNuevo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botNuevo.Location = New System.Drawing.Point(-5, 1)
        Me.botNuevo.Name = "botNuevo"
        Me.botNuevo.Size = New System.Drawing.Size(87, 40)
        Me.botNuevo.TabIndex = 1
        Me.botNuevo.Text = "Nuevo"
        Me.botNuevo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botNuevo.UseVisualStyleBackColor = True
        '
        'frmArreglos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(782, 322)
        Me.Controls.Add(Me.botNuevo)
        Me.Controls.Add(Me.grd)
        Me.Name = "frmArreglos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Arreglos..."
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grd As Libreria.mbGrid
    Friend WithEvents botNuevo As System.Windows.Forms.Button
End Class
