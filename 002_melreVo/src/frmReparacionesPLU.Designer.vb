<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReparacionesPLU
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
        Me.botArreglos = New System.Windows.Forms.Button()
        Me.botSalir = New System.Windows.Forms.Button()
        Me.botRecogida = New System.Windows.Forms.Button()
        Me.botAvisada = New System.Windows.Forms.Button()
        Me.botReparada = New System.Windows.Forms.Button()
        Me.botAsignacion = New System.Windows.Forms.Button()
        Me.botNuevo = New System.Windows.Forms.Button()
        Me.grdArr = New Libreria.mbGrid()
        Me.SuspendLayout()
        '
        'grd
        '
        Me.grd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grd.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grd.codigoCol = 0
        Me.grd.descripcionCol = 0
        Me.grd.distinct = False
        Me.grd.Location = New System.Drawing.Point(0, 47)
        Me.grd.Name = "grd"
        Me.grd.Size = New System.Drawing.Size(766, 228)
        Me.grd.TabIndex = 8
        '
        'botArreglos
        '
        Me.botArreglos.Image = My.Resources.Resources.Parametros
        Me.botArreglos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botArreglos.Location = New System.Drawing.Point(93, 1)
        Me.botArreglos.Name = "botArreglos"
        Me.botArreglos.Size = New System.Drawing.Size(75, 40)
        Me.botArreglos.TabIndex = 1
        Me.botArreglos.Text = "Arreglos"
        Me.botArreglos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botArreglos.UseVisualStyleBackColor = True
        '
        'botSalir
        '
        Me.botSalir.Image = My.Resources.Resources.Salir2
        Me.botSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botSalir.Location = New System.Drawing.Point(580, 1)
        Me.botSalir.Name = "botSalir"
        Me.botSalir.Size = New System.Drawing.Size(71, 40)
        Me.botSalir.TabIndex = 7
        Me.botSalir.Text = "Salir"
        Me.botSalir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botSalir.UseVisualStyleBackColor = True
        '
        'botRecogida
        '
        Me.botRecogida.Image = My.Resources.Resources.Competencia2
        Me.botRecogida.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botRecogida.Location = New System.Drawing.Point(481, 1)
        Me.botRecogida.Name = "botRecogida"
        Me.botRecogida.Size = New System.Drawing.Size(93, 40)
        Me.botRecogida.TabIndex = 6
        Me.botRecogida.Text = "Recogida"
        Me.botRecogida.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botRecogida.UseVisualStyleBackColor = True
        '
        'botAvisada
        '
        Me.botAvisada.Image = My.Resources.Resources.TarifasNegociadas
        Me.botAvisada.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botAvisada.Location = New System.Drawing.Point(388, 1)
        Me.botAvisada.Name = "botAvisada"
        Me.botAvisada.Size = New System.Drawing.Size(87, 40)
        Me.botAvisada.TabIndex = 4
        Me.botAvisada.Text = "Avisada"
        Me.botAvisada.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botAvisada.UseVisualStyleBackColor = True
        '
        'botReparada
        '
        Me.botReparada.Image = My.Resources.Resources.tools
        Me.botReparada.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botReparada.Location = New System.Drawing.Point(282, 1)
        Me.botReparada.Name = "botReparada"
        Me.botReparada.Size = New System.Drawing.Size(100, 40)
        Me.botReparada.TabIndex = 4
        Me.botReparada.Text = "Reparada"
        Me.botReparada.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botReparada.UseVisualStyleBackColor = True
        '
        'botAsignacion
        '
        Me.botAsignacion.Image = My.Resources.Resources.Area
        Me.botAsignacion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botAsignacion.Location = New System.Drawing.Point(174, 1)
        Me.botAsignacion.Name = "botAsignacion"
        Me.botAsignacion.Size = New System.Drawing.Size(102, 40)
        Me.botAsignacion.TabIndex = 3
        Me.botAsignacion.Text = "Asignación"
        Me.botAsignacion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botAsignacion.UseVisualStyleBackColor = True
        '
        'botNuevo
        '
        Me.botNuevo.Image = My.Resources.Resources.Nuevo
        Me.botNuevo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botNuevo.Location = New System.Drawing.Point(0, 1)
        Me.botNuevo.Name = "botNuevo"
        Me.botNuevo.Size = New System.Drawing.Size(87, 40)
        Me.botNuevo.TabIndex = 0
        Me.botNuevo.Text = "Nuevo"
        Me.botNuevo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botNuevo.UseVisualStyleBackColor = True
        '
        'grdArr
        '
        Me.grdArr.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.grdArr.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grdArr.codigoCol = 0
        Me.grdArr.descripcionCol = 0
        Me.grdArr.distinct = False
        Me.grdArr.Location = New System.Drawing.Point(767, 47)
        Me.grdArr.Name = "grdArr"
        Me.grdArr.Size = New System.Drawing.Size(181, 228)
        Me.grdArr.TabIndex = 9
        '
        'frmReparacionesPLU
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(951, 275)
        Me.Controls.Add(Me.grdArr)
        Me.Controls.Add(Me.botArreglos)
        Me.Controls.Add(Me.botSalir)
        Me.Controls.Add(Me.botRecogida)
        Me.Controls.Add(Me.botAvisada)
        Me.Controls.Add(Me.botReparada)
        Me.Controls.Add(Me.botAsignacion)
        Me.Controls.Add(Me.botNuevo)
        Me.Controls.Add(Me.grd)
        Me.Name = "frmReparacionesPLU"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmReparaciones"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grd As Libreria.mbGrid
    Friend WithEvents botNuevo As System.Windows.Forms.Button
    Friend WithEvents botAsignacion As System.Windows.Forms.Button
    Friend WithEvents botReparada As System.Windows.Forms.Button
    Friend WithEvents botAvisada As System.Windows.Forms.Button
    Friend WithEvents botRecogida As System.Windows.Forms.Button
    Friend WithEvents botSalir As System.Windows.Forms.Button
    Friend WithEvents botArreglos As System.Windows.Forms.Button
    Friend WithEvents grdArr As Libreria.mbGrid
End Class
