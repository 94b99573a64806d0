<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImpresionPrevia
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImpresionPrevia))
        Me.lblReporte = New System.Windows.Forms.Label()
        Me.cbo = New System.Windows.Forms.ComboBox()
        Me.lbl = New System.Windows.Forms.Label()
        Me.tool = New System.Windows.Forms.ToolStrip()
        Me.botImprimir = New System.Windows.Forms.ToolStripButton()
        Me.botVistaPrevia = New System.Windows.Forms.ToolStripButton()
        Me.toolExportar = New System.Windows.Forms.ToolStripSplitButton()
        Me.botExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.botExcelDatos = New System.Windows.Forms.ToolStripMenuItem()
        Me.botWord = New System.Windows.Forms.ToolStripMenuItem()
        Me.botPDF = New System.Windows.Forms.ToolStripMenuItem()
        Me.botHTML = New System.Windows.Forms.ToolStripMenuItem()
        Me.botTexto = New System.Windows.Forms.ToolStripMenuItem()
        Me.botSalir = New System.Windows.Forms.ToolStripButton()
        Me.botSeparador = New System.Windows.Forms.ToolStripSeparator()
        Me.tool.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblReporte
        '
        Me.lblReporte.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblReporte.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblReporte.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReporte.Location = New System.Drawing.Point(0, 0)
        Me.lblReporte.Name = "lblReporte"
        Me.lblReporte.Size = New System.Drawing.Size(435, 46)
        Me.lblReporte.TabIndex = 0
        Me.lblReporte.Text = "Nombre Completo del Reporte con todo y directorio y toda la ruta de acceso dispon" & _
            "ible"
        Me.lblReporte.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbo
        '
        Me.cbo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbo.FormattingEnabled = True
        Me.cbo.Location = New System.Drawing.Point(0, 66)
        Me.cbo.Name = "cbo"
        Me.cbo.Size = New System.Drawing.Size(435, 24)
        Me.cbo.TabIndex = 1
        '
        'lbl
        '
        Me.lbl.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lbl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl.Location = New System.Drawing.Point(0, 50)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(435, 18)
        Me.lbl.TabIndex = 2
        Me.lbl.Text = "Impresoras"
        Me.lbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tool
        '
        Me.tool.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tool.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.tool.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.tool.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.botImprimir, Me.botVistaPrevia, Me.toolExportar, Me.botSeparador, Me.botSalir})
        Me.tool.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tool.Location = New System.Drawing.Point(0, 101)
        Me.tool.Name = "tool"
        Me.tool.Size = New System.Drawing.Size(437, 40)
        Me.tool.TabIndex = 7
        Me.tool.Text = "tool"
        '
        'botImprimir
        '
        Me.botImprimir.Image = CType(resources.GetObject("botImprimir.Image"), System.Drawing.Image)
        Me.botImprimir.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botImprimir.Name = "botImprimir"
        Me.botImprimir.Size = New System.Drawing.Size(81, 36)
        Me.botImprimir.Text = "Imprimir"
        Me.botImprimir.ToolTipText = "Imprimir..."
        '
        'botVistaPrevia
        '
        Me.botVistaPrevia.Image = CType(resources.GetObject("botVistaPrevia.Image"), System.Drawing.Image)
        Me.botVistaPrevia.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botVistaPrevia.Name = "botVistaPrevia"
        Me.botVistaPrevia.Size = New System.Drawing.Size(99, 36)
        Me.botVistaPrevia.Text = "Vista Previa"
        '
        'toolExportar
        '
        Me.toolExportar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.botExcel, Me.botExcelDatos, Me.botWord, Me.botPDF, Me.botHTML, Me.botTexto})
        Me.toolExportar.Image = CType(resources.GetObject("toolExportar.Image"), System.Drawing.Image)
        Me.toolExportar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolExportar.Name = "toolExportar"
        Me.toolExportar.Size = New System.Drawing.Size(97, 36)
        Me.toolExportar.Text = "Exportar"
        '
        'botExcel
        '
        Me.botExcel.Image = My.Resources.Resources.calc
        Me.botExcel.Name = "botExcel"
        Me.botExcel.Size = New System.Drawing.Size(168, 38)
        Me.botExcel.Text = "Excel"
        '
        'botExcelDatos
        '
        Me.botExcelDatos.Image = My.Resources.Resources.calc
        Me.botExcelDatos.Name = "botExcelDatos"
        Me.botExcelDatos.Size = New System.Drawing.Size(168, 38)
        Me.botExcelDatos.Text = "Excel Datos"
        '
        'botWord
        '
        Me.botWord.Image = My.Resources.Resources.writer
        Me.botWord.Name = "botWord"
        Me.botWord.Size = New System.Drawing.Size(168, 38)
        Me.botWord.Text = "Word"
        '
        'botPDF
        '
        Me.botPDF.Image = My.Resources.Resources.pdf_icon
        Me.botPDF.Name = "botPDF"
        Me.botPDF.Size = New System.Drawing.Size(168, 38)
        Me.botPDF.Text = "PDF"
        '
        'botHTML
        '
        Me.botHTML.Image = My.Resources.Resources.html
        Me.botHTML.Name = "botHTML"
        Me.botHTML.Size = New System.Drawing.Size(168, 38)
        Me.botHTML.Text = "HTML"
        '
        'botTexto
        '
        Me.botTexto.Image = My.Resources.Resources.other
        Me.botTexto.Name = "botTexto"
        Me.botTexto.Size = New System.Drawing.Size(168, 38)
        Me.botTexto.Text = "Texto"
        '
        'botSalir
        '
        Me.botSalir.Image = My.Resources.Resources.Salir2
        Me.botSalir.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botSalir.Name = "botSalir"
        Me.botSalir.Size = New System.Drawing.Size(63, 36)
        Me.botSalir.Text = "Salir"
        '
        'botSeparador
        '
        Me.botSeparador.AutoSize = False
        Me.botSeparador.Name = "botSeparador"
        Me.botSeparador.Size = New System.Drawing.Size(60, 40)
        '
        'frmImpresionPrevia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 141)
        Me.Controls.Add(Me.tool)
        Me.Controls.Add(Me.lbl)
        Me.Controls.Add(Me.cbo)
        Me.Controls.Add(Me.lblReporte)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImpresionPrevia"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Opciones..."
        Me.tool.ResumeLayout(False)
        Me.tool.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblReporte As System.Windows.Forms.Label
    Friend WithEvents cbo As System.Windows.Forms.ComboBox
    Friend WithEvents lbl As System.Windows.Forms.Label

    Friend WithEvents tool As System.Windows.Forms.ToolStrip
    Friend WithEvents botImprimir As System.Windows.Forms.ToolStripButton
    Friend WithEvents botVistaPrevia As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolExportar As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents botExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents botExcelDatos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents botWord As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents botPDF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents botHTML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents botTexto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents botSalir As System.Windows.Forms.ToolStripButton
    Friend WithEvents botSeparador As System.Windows.Forms.ToolStripSeparator
End Class
