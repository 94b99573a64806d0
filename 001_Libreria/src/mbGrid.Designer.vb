<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mbGrid
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mbGrid))
        Me.numLimite = New System.Windows.Forms.ToolStripTextBox()
        Me.grd = New System.Windows.Forms.DataGridView()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.botRefrescar = New System.Windows.Forms.ToolStripButton()
        Me.botMostrar = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuOcultar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMostrar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGuardarOrden = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTitulos = New System.Windows.Forms.ToolStripMenuItem()
        Me.cboCols = New System.Windows.Forms.ToolStripComboBox()
        Me.botFiltrar = New System.Windows.Forms.ToolStripButton()
        Me.txtBuscar = New System.Windows.Forms.ToolStripTextBox()
        Me.mnuAnterior = New System.Windows.Forms.ToolStripMenuItem()
        Me.botBuscar = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuPrimero = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSiguiente = New System.Windows.Forms.ToolStripMenuItem()
        Me.botCopiar = New System.Windows.Forms.ToolStripButton()
        Me.botAnterior = New System.Windows.Forms.ToolStripButton()
        Me.botExportar = New System.Windows.Forms.ToolStripButton()
        Me.botInicio = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.bindingNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.botSiguiente = New System.Windows.Forms.ToolStripButton()
        Me.botFinal = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.botNuevo = New System.Windows.Forms.ToolStripButton()
        Me.botBorrar = New System.Windows.Forms.ToolStripButton()
        Me.botGrabar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.botImprimir = New System.Windows.Forms.ToolStripButton()
        Me.MyPrintDocument = New System.Drawing.Printing.PrintDocument()
        Me.bindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.pb = New System.Windows.Forms.ProgressBar()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bindingNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.bindingNavigator.SuspendLayout()
        CType(Me.bindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'numLimite
        '
        Me.numLimite.Name = "numLimite"
        Me.numLimite.Size = New System.Drawing.Size(50, 25)
        Me.numLimite.Text = "100"
        '
        'grd
        '
        Me.grd.AllowUserToOrderColumns = True
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.grd.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.grd.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.grd.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.grd.Location = New System.Drawing.Point(0, 25)
        Me.grd.Name = "grd"
        Me.grd.Size = New System.Drawing.Size(786, 283)
        Me.grd.TabIndex = 3
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'botRefrescar
        '
        Me.botRefrescar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botRefrescar.Image = CType(resources.GetObject("botRefrescar.Image"), System.Drawing.Image)
        Me.botRefrescar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botRefrescar.Name = "botRefrescar"
        Me.botRefrescar.Size = New System.Drawing.Size(23, 22)
        Me.botRefrescar.Text = "Refrescar"
        Me.botRefrescar.ToolTipText = "Refrescar..."
        '
        'botMostrar
        '
        Me.botMostrar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botMostrar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOcultar, Me.mnuMostrar, Me.mnuGuardarOrden, Me.mnuTitulos})
        Me.botMostrar.Image = CType(resources.GetObject("botMostrar.Image"), System.Drawing.Image)
        Me.botMostrar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botMostrar.Name = "botMostrar"
        Me.botMostrar.Size = New System.Drawing.Size(32, 22)
        Me.botMostrar.Text = "Columnas"
        Me.botMostrar.ToolTipText = "Mostrar Columnas..."
        '
        'mnuOcultar
        '
        Me.mnuOcultar.Name = "mnuOcultar"
        Me.mnuOcultar.Size = New System.Drawing.Size(171, 22)
        Me.mnuOcultar.Text = "Ocultar Columna"
        Me.mnuOcultar.ToolTipText = "Ocultar la columna actual..."
        '
        'mnuMostrar
        '
        Me.mnuMostrar.Name = "mnuMostrar"
        Me.mnuMostrar.Size = New System.Drawing.Size(171, 22)
        Me.mnuMostrar.Text = "Mostrar Columnas"
        Me.mnuMostrar.ToolTipText = "Mostrar todas las columnas..."
        '
        'mnuGuardarOrden
        '
        Me.mnuGuardarOrden.Name = "mnuGuardarOrden"
        Me.mnuGuardarOrden.Size = New System.Drawing.Size(171, 22)
        Me.mnuGuardarOrden.Text = "Guardar Orden"
        '
        'mnuTitulos
        '
        Me.mnuTitulos.Name = "mnuTitulos"
        Me.mnuTitulos.Size = New System.Drawing.Size(171, 22)
        Me.mnuTitulos.Text = "Titulos"
        '
        'cboCols
        '
        Me.cboCols.Name = "cboCols"
        Me.cboCols.Size = New System.Drawing.Size(121, 25)
        Me.cboCols.Text = "Columnas"
        '
        'botFiltrar
        '
        Me.botFiltrar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botFiltrar.Image = CType(resources.GetObject("botFiltrar.Image"), System.Drawing.Image)
        Me.botFiltrar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botFiltrar.Name = "botFiltrar"
        Me.botFiltrar.Size = New System.Drawing.Size(23, 22)
        Me.botFiltrar.Text = "Filtrar"
        Me.botFiltrar.ToolTipText = "Filtrar..."
        '
        'txtBuscar
        '
        ' Under Mono a toolbar text box is as wide as its text: empty, it can't be seen.
        Me.txtBuscar.Control.MinimumSize = New System.Drawing.Size(100, 0)
        Me.txtBuscar.Name = "txtBuscar"
        Me.txtBuscar.Size = New System.Drawing.Size(100, 25)
        '
        'mnuAnterior
        '
        Me.mnuAnterior.Name = "mnuAnterior"
        Me.mnuAnterior.Size = New System.Drawing.Size(129, 22)
        Me.mnuAnterior.Text = "Anterior"
        '
        'botBuscar
        '
        Me.botBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botBuscar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrimero, Me.mnuSiguiente, Me.mnuAnterior})
        Me.botBuscar.Image = CType(resources.GetObject("botBuscar.Image"), System.Drawing.Image)
        Me.botBuscar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botBuscar.Name = "botBuscar"
        Me.botBuscar.Size = New System.Drawing.Size(29, 22)
        Me.botBuscar.Text = "Buscar..."
        '
        'mnuPrimero
        '
        Me.mnuPrimero.Name = "mnuPrimero"
        Me.mnuPrimero.Size = New System.Drawing.Size(129, 22)
        Me.mnuPrimero.Text = "Primero"
        '
        'mnuSiguiente
        '
        Me.mnuSiguiente.Name = "mnuSiguiente"
        Me.mnuSiguiente.Size = New System.Drawing.Size(129, 22)
        Me.mnuSiguiente.Text = "Siguiente"
        '
        'botCopiar
        '
        Me.botCopiar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botCopiar.Image = CType(resources.GetObject("botCopiar.Image"), System.Drawing.Image)
        Me.botCopiar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botCopiar.Name = "botCopiar"
        Me.botCopiar.Size = New System.Drawing.Size(23, 22)
        Me.botCopiar.Text = "Copiar"
        Me.botCopiar.ToolTipText = "Copiar..."
        '
        'botAnterior
        '
        Me.botAnterior.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botAnterior.Image = CType(resources.GetObject("botAnterior.Image"), System.Drawing.Image)
        Me.botAnterior.Name = "botAnterior"
        Me.botAnterior.RightToLeftAutoMirrorImage = True
        Me.botAnterior.Size = New System.Drawing.Size(23, 22)
        Me.botAnterior.Text = "Anterior"
        '
        'botExportar
        '
        Me.botExportar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botExportar.Image = CType(resources.GetObject("botExportar.Image"), System.Drawing.Image)
        Me.botExportar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botExportar.Name = "botExportar"
        Me.botExportar.Size = New System.Drawing.Size(23, 22)
        Me.botExportar.Text = "Exportar a Excel"
        Me.botExportar.ToolTipText = "Exportar..."
        '
        'botInicio
        '
        Me.botInicio.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botInicio.Image = CType(resources.GetObject("botInicio.Image"), System.Drawing.Image)
        Me.botInicio.Name = "botInicio"
        Me.botInicio.RightToLeftAutoMirrorImage = True
        Me.botInicio.Size = New System.Drawing.Size(23, 22)
        Me.botInicio.Text = "Primero"
        '
        'BindingNavigatorSeparator
        '
        Me.BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        Me.BindingNavigatorSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'bindingNavigator
        '
        Me.bindingNavigator.AddNewItem = Nothing
        Me.bindingNavigator.CountItem = Me.BindingNavigatorCountItem
        Me.bindingNavigator.DeleteItem = Nothing
        Me.bindingNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.botInicio, Me.botAnterior, Me.BindingNavigatorSeparator, Me.BindingNavigatorPositionItem, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.botSiguiente, Me.botFinal, Me.BindingNavigatorSeparator2, Me.botNuevo, Me.botBorrar, Me.botGrabar, Me.ToolStripSeparator1, Me.botImprimir, Me.botExportar, Me.botCopiar, Me.botMostrar, Me.ToolStripSeparator2, Me.numLimite, Me.botRefrescar, Me.cboCols, Me.txtBuscar, Me.botBuscar, Me.botFiltrar})
        Me.bindingNavigator.Location = New System.Drawing.Point(0, 0)
        Me.bindingNavigator.MoveFirstItem = Me.botInicio
        Me.bindingNavigator.MoveLastItem = Me.botFinal
        Me.bindingNavigator.MoveNextItem = Me.botSiguiente
        Me.bindingNavigator.MovePreviousItem = Me.botAnterior
        Me.bindingNavigator.Name = "bindingNavigator"
        Me.bindingNavigator.PositionItem = Me.BindingNavigatorPositionItem
        Me.bindingNavigator.Size = New System.Drawing.Size(785, 25)
        Me.bindingNavigator.TabIndex = 4
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(36, 22)
        Me.BindingNavigatorCountItem.Text = "of {0}"
        Me.BindingNavigatorCountItem.ToolTipText = "Total de registros"
        '
        'BindingNavigatorPositionItem
        '
        Me.BindingNavigatorPositionItem.AccessibleName = "Position"
        Me.BindingNavigatorPositionItem.AutoSize = False
        Me.BindingNavigatorPositionItem.Name = "BindingNavigatorPositionItem"
        Me.BindingNavigatorPositionItem.Size = New System.Drawing.Size(50, 21)
        Me.BindingNavigatorPositionItem.Text = "0"
        '
        'BindingNavigatorSeparator1
        '
        Me.BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        Me.BindingNavigatorSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'botSiguiente
        '
        Me.botSiguiente.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botSiguiente.Image = CType(resources.GetObject("botSiguiente.Image"), System.Drawing.Image)
        Me.botSiguiente.Name = "botSiguiente"
        Me.botSiguiente.RightToLeftAutoMirrorImage = True
        Me.botSiguiente.Size = New System.Drawing.Size(23, 22)
        Me.botSiguiente.Text = "Proximo"
        '
        'botFinal
        '
        Me.botFinal.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botFinal.Image = CType(resources.GetObject("botFinal.Image"), System.Drawing.Image)
        Me.botFinal.Name = "botFinal"
        Me.botFinal.RightToLeftAutoMirrorImage = True
        Me.botFinal.Size = New System.Drawing.Size(23, 22)
        Me.botFinal.Text = "Ultimo"
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'botNuevo
        '
        Me.botNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botNuevo.Image = My.Resources.Resources.Nuevo
        Me.botNuevo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botNuevo.Name = "botNuevo"
        Me.botNuevo.Size = New System.Drawing.Size(23, 22)
        Me.botNuevo.Text = "Nuevo"
        Me.botNuevo.ToolTipText = "Agregar nuevo registro..."
        '
        'botBorrar
        '
        Me.botBorrar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botBorrar.Image = CType(resources.GetObject("botBorrar.Image"), System.Drawing.Image)
        Me.botBorrar.Name = "botBorrar"
        Me.botBorrar.RightToLeftAutoMirrorImage = True
        Me.botBorrar.Size = New System.Drawing.Size(23, 22)
        Me.botBorrar.Text = "Eliminar"
        '
        'botGrabar
        '
        Me.botGrabar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botGrabar.Image = CType(resources.GetObject("botGrabar.Image"), System.Drawing.Image)
        Me.botGrabar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botGrabar.Name = "botGrabar"
        Me.botGrabar.Size = New System.Drawing.Size(23, 22)
        Me.botGrabar.Text = "Grabar"
        Me.botGrabar.ToolTipText = "Grabar..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'botImprimir
        '
        Me.botImprimir.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.botImprimir.Image = CType(resources.GetObject("botImprimir.Image"), System.Drawing.Image)
        Me.botImprimir.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botImprimir.Name = "botImprimir"
        Me.botImprimir.Size = New System.Drawing.Size(23, 22)
        Me.botImprimir.Text = "Imprimir"
        Me.botImprimir.ToolTipText = "Imprimir..."
        '
        'pb
        '
        Me.pb.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pb.Location = New System.Drawing.Point(0, 309)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(785, 10)
        Me.pb.TabIndex = 5
        '
        'mbGrid
        '
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.pb)
        Me.Controls.Add(Me.grd)
        Me.Controls.Add(Me.bindingNavigator)
        Me.Name = "mbGrid"
        Me.Size = New System.Drawing.Size(785, 319)
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bindingNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.bindingNavigator.ResumeLayout(False)
        Me.bindingNavigator.PerformLayout()
        CType(Me.bindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents numLimite As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents grd As System.Windows.Forms.DataGridView
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents botRefrescar As System.Windows.Forms.ToolStripButton
    Friend WithEvents botMostrar As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents mnuOcultar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMostrar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cboCols As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents botFiltrar As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtBuscar As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents mnuAnterior As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents bindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents botBuscar As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuPrimero As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSiguiente As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents botCopiar As System.Windows.Forms.ToolStripButton
    Friend WithEvents botAnterior As System.Windows.Forms.ToolStripButton
    Friend WithEvents botExportar As System.Windows.Forms.ToolStripButton
    Friend WithEvents botInicio As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents bindingNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents botBorrar As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorPositionItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents botSiguiente As System.Windows.Forms.ToolStripButton
    Friend WithEvents botFinal As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents botGrabar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents botImprimir As System.Windows.Forms.ToolStripButton
    Friend WithEvents MyPrintDocument As System.Drawing.Printing.PrintDocument
    Friend WithEvents pb As System.Windows.Forms.ProgressBar
    Friend WithEvents botNuevo As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuGuardarOrden As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTitulos As System.Windows.Forms.ToolStripMenuItem
End Class
