<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenu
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMenu))
        Me.sta = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.MenuStrip = New System.Windows.Forms.MenuStrip
        Me.mnuOpciones = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFirmar = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuEstado = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuReparadores = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuReparaciones = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTipos = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuSalida = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuVentanas = New System.Windows.Forms.ToolStripMenuItem
        Me.CascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TileVerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TileHorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ArrangeIconsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ReportesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.repReparaciones = New System.Windows.Forms.ToolStripMenuItem
        Me.sta.SuspendLayout()
        Me.MenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'sta
        '
        Me.sta.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel})
        Me.sta.Location = New System.Drawing.Point(0, 431)
        Me.sta.Name = "sta"
        Me.sta.Size = New System.Drawing.Size(632, 22)
        Me.sta.TabIndex = 7
        Me.sta.Text = "StatusStrip"
        '
        'ToolStripStatusLabel
        '
        Me.ToolStripStatusLabel.Name = "ToolStripStatusLabel"
        Me.ToolStripStatusLabel.Size = New System.Drawing.Size(38, 17)
        Me.ToolStripStatusLabel.Text = "Status"
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpciones, Me.ReportesToolStripMenuItem, Me.mnuVentanas})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.MdiWindowListItem = Me.mnuVentanas
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(632, 24)
        Me.MenuStrip.TabIndex = 9
        Me.MenuStrip.Text = "MenuStrip"
        '
        'mnuOpciones
        '
        Me.mnuOpciones.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFirmar, Me.ToolStripMenuItem1, Me.mnuEstado, Me.mnuReparadores, Me.mnuReparaciones, Me.mnuTipos, Me.ToolStripSeparator5, Me.mnuSalida})
        Me.mnuOpciones.ImageTransparentColor = System.Drawing.SystemColors.ActiveBorder
        Me.mnuOpciones.Name = "mnuOpciones"
        Me.mnuOpciones.Size = New System.Drawing.Size(63, 20)
        Me.mnuOpciones.Text = "&Opciones"
        '
        'mnuFirmar
        '
        Me.mnuFirmar.Name = "mnuFirmar"
        Me.mnuFirmar.Size = New System.Drawing.Size(189, 22)
        Me.mnuFirmar.Text = "Firmar"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(186, 6)
        '
        'mnuEstado
        '
        Me.mnuEstado.Name = "mnuEstado"
        Me.mnuEstado.Size = New System.Drawing.Size(189, 22)
        Me.mnuEstado.Text = "Estado"
        '
        'mnuReparadores
        '
        Me.mnuReparadores.Image = My.Resources.Resources.Area
        Me.mnuReparadores.Name = "mnuReparadores"
        Me.mnuReparadores.Size = New System.Drawing.Size(189, 22)
        Me.mnuReparadores.Text = "Sastres"
        '
        'mnuReparaciones
        '
        Me.mnuReparaciones.Image = My.Resources.Resources.tools
        Me.mnuReparaciones.Name = "mnuReparaciones"
        Me.mnuReparaciones.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.mnuReparaciones.Size = New System.Drawing.Size(189, 22)
        Me.mnuReparaciones.Text = "Reparaciones"
        '
        'mnuTipos
        '
        Me.mnuTipos.Name = "mnuTipos"
        Me.mnuTipos.Size = New System.Drawing.Size(189, 22)
        Me.mnuTipos.Text = "Tipos"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(186, 6)
        '
        'mnuSalida
        '
        Me.mnuSalida.Name = "mnuSalida"
        Me.mnuSalida.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.mnuSalida.Size = New System.Drawing.Size(189, 22)
        Me.mnuSalida.Text = "&Salida"
        '
        'mnuVentanas
        '
        Me.mnuVentanas.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CascadeToolStripMenuItem, Me.TileVerticalToolStripMenuItem, Me.TileHorizontalToolStripMenuItem, Me.CloseAllToolStripMenuItem, Me.ArrangeIconsToolStripMenuItem})
        Me.mnuVentanas.Name = "mnuVentanas"
        Me.mnuVentanas.Size = New System.Drawing.Size(64, 20)
        Me.mnuVentanas.Text = "&Ventanas"
        '
        'CascadeToolStripMenuItem
        '
        Me.CascadeToolStripMenuItem.Name = "CascadeToolStripMenuItem"
        Me.CascadeToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.CascadeToolStripMenuItem.Text = "&Cascada"
        '
        'TileVerticalToolStripMenuItem
        '
        Me.TileVerticalToolStripMenuItem.Name = "TileVerticalToolStripMenuItem"
        Me.TileVerticalToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.TileVerticalToolStripMenuItem.Text = "Aplilar &Vertical"
        '
        'TileHorizontalToolStripMenuItem
        '
        Me.TileHorizontalToolStripMenuItem.Name = "TileHorizontalToolStripMenuItem"
        Me.TileHorizontalToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.TileHorizontalToolStripMenuItem.Text = "Apilar &Horizontal"
        '
        'CloseAllToolStripMenuItem
        '
        Me.CloseAllToolStripMenuItem.Name = "CloseAllToolStripMenuItem"
        Me.CloseAllToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.CloseAllToolStripMenuItem.Text = "C&errar Todas"
        '
        'ArrangeIconsToolStripMenuItem
        '
        Me.ArrangeIconsToolStripMenuItem.Name = "ArrangeIconsToolStripMenuItem"
        Me.ArrangeIconsToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.ArrangeIconsToolStripMenuItem.Text = "&Organizar Iconos"
        '
        'ReportesToolStripMenuItem
        '
        Me.ReportesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.repReparaciones})
        Me.ReportesToolStripMenuItem.Name = "ReportesToolStripMenuItem"
        Me.ReportesToolStripMenuItem.Size = New System.Drawing.Size(63, 20)
        Me.ReportesToolStripMenuItem.Text = "Reportes"
        '
        'repReparaciones
        '
        Me.repReparaciones.Name = "repReparaciones"
        Me.repReparaciones.Size = New System.Drawing.Size(152, 22)
        Me.repReparaciones.Text = "Reparaciones"
        '
        'frmMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.SolraDex__Logo_Color
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(632, 453)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.sta)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "frmMenu"
        Me.Text = "melreVo"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.sta.ResumeLayout(False)
        Me.sta.PerformLayout()
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents sta As System.Windows.Forms.StatusStrip
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuOpciones As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVentanas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFirmar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReparaciones As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSalida As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileVerticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileHorizontalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArrangeIconsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReparadores As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEstado As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTipos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents repReparaciones As System.Windows.Forms.ToolStripMenuItem
End Class
