<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReparaciones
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
    Me.opcTodas = New System.Windows.Forms.RadioButton()
    Me.opcRecogidas = New System.Windows.Forms.RadioButton()
    Me.opcAvisadas = New System.Windows.Forms.RadioButton()
    Me.opcReparadas = New System.Windows.Forms.RadioButton()
    Me.opcAsignadas = New System.Windows.Forms.RadioButton()
    Me.opcRecibidas = New System.Windows.Forms.RadioButton()
    Me.fecFin = New Libreria.mbDateTimePicker()
    Me.fecIni = New Libreria.mbDateTimePicker()
    Me.grd = New Libreria.mbGrid()
    Me.prtDoc = New System.Drawing.Printing.PrintDocument()
    Me.opcAnuladas = New System.Windows.Forms.RadioButton()
    Me.botAnular = New System.Windows.Forms.Button()
    Me.botCliente = New System.Windows.Forms.Button()
    Me.botFiltrar = New System.Windows.Forms.Button()
    Me.botProductos = New System.Windows.Forms.Button()
    Me.botSalir = New System.Windows.Forms.Button()
    Me.botImprimir = New System.Windows.Forms.Button()
    Me.botNuevo = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'opcTodas
    '
    Me.opcTodas.AutoSize = True
    Me.opcTodas.Checked = True
    Me.opcTodas.Location = New System.Drawing.Point(251, 3)
    Me.opcTodas.Name = "opcTodas"
    Me.opcTodas.Size = New System.Drawing.Size(55, 17)
    Me.opcTodas.TabIndex = 28
    Me.opcTodas.TabStop = True
    Me.opcTodas.Text = "Todas"
    Me.opcTodas.UseVisualStyleBackColor = True
    '
    'opcRecogidas
    '
    Me.opcRecogidas.AutoSize = True
    Me.opcRecogidas.Location = New System.Drawing.Point(627, 5)
    Me.opcRecogidas.Name = "opcRecogidas"
    Me.opcRecogidas.Size = New System.Drawing.Size(76, 17)
    Me.opcRecogidas.TabIndex = 27
    Me.opcRecogidas.Text = "Recogidas"
    Me.opcRecogidas.UseVisualStyleBackColor = True
    '
    'opcAvisadas
    '
    Me.opcAvisadas.AutoSize = True
    Me.opcAvisadas.Location = New System.Drawing.Point(553, 5)
    Me.opcAvisadas.Name = "opcAvisadas"
    Me.opcAvisadas.Size = New System.Drawing.Size(68, 17)
    Me.opcAvisadas.TabIndex = 26
    Me.opcAvisadas.Text = "Avisadas"
    Me.opcAvisadas.UseVisualStyleBackColor = True
    '
    'opcReparadas
    '
    Me.opcReparadas.AutoSize = True
    Me.opcReparadas.Location = New System.Drawing.Point(470, 5)
    Me.opcReparadas.Name = "opcReparadas"
    Me.opcReparadas.Size = New System.Drawing.Size(77, 17)
    Me.opcReparadas.TabIndex = 25
    Me.opcReparadas.Text = "Reparadas"
    Me.opcReparadas.UseVisualStyleBackColor = True
    '
    'opcAsignadas
    '
    Me.opcAsignadas.AutoSize = True
    Me.opcAsignadas.Location = New System.Drawing.Point(390, 5)
    Me.opcAsignadas.Name = "opcAsignadas"
    Me.opcAsignadas.Size = New System.Drawing.Size(74, 17)
    Me.opcAsignadas.TabIndex = 24
    Me.opcAsignadas.Text = "Asignadas"
    Me.opcAsignadas.UseVisualStyleBackColor = True
    '
    'opcRecibidas
    '
    Me.opcRecibidas.AutoSize = True
    Me.opcRecibidas.Location = New System.Drawing.Point(312, 4)
    Me.opcRecibidas.Name = "opcRecibidas"
    Me.opcRecibidas.Size = New System.Drawing.Size(72, 17)
    Me.opcRecibidas.TabIndex = 23
    Me.opcRecibidas.Text = "Recibidas"
    Me.opcRecibidas.UseVisualStyleBackColor = True
    '
    'fecFin
    '
    Me.fecFin.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.fecFin.Location = New System.Drawing.Point(90, 0)
    Me.fecFin.Name = "fecFin"
    Me.fecFin.Size = New System.Drawing.Size(87, 20)
    Me.fecFin.TabIndex = 21
    '
    'fecIni
    '
    Me.fecIni.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.fecIni.Location = New System.Drawing.Point(-3, 0)
    Me.fecIni.Name = "fecIni"
    Me.fecIni.Size = New System.Drawing.Size(87, 20)
    Me.fecIni.TabIndex = 20
    '
    'grd
    '
    Me.grd.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.grd.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.grd.codigoCol = 0
    Me.grd.descripcionCol = 0
    Me.grd.distinct = False
    Me.grd.Location = New System.Drawing.Point(-3, 73)
    Me.grd.Name = "grd"
    Me.grd.Size = New System.Drawing.Size(938, 387)
    Me.grd.TabIndex = 18
    '
    'prtDoc
    '
    '
    'opcAnuladas
    '
    Me.opcAnuladas.AutoSize = True
    Me.opcAnuladas.CausesValidation = False
    Me.opcAnuladas.Location = New System.Drawing.Point(709, 5)
    Me.opcAnuladas.Name = "opcAnuladas"
    Me.opcAnuladas.Size = New System.Drawing.Size(69, 17)
    Me.opcAnuladas.TabIndex = 30
    Me.opcAnuladas.Text = "Anuladas"
    Me.opcAnuladas.UseVisualStyleBackColor = True
    '
    'botAnular
    '
    Me.botAnular.Image = Global.melreVo.My.Resources.Resources.Cancelar
    Me.botAnular.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.botAnular.Location = New System.Drawing.Point(376, 28)
    Me.botAnular.Name = "botAnular"
    Me.botAnular.Size = New System.Drawing.Size(87, 40)
    Me.botAnular.TabIndex = 31
    Me.botAnular.Text = "Anular"
    Me.botAnular.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.botAnular.UseVisualStyleBackColor = True
    '
    'botCliente
    '
    Me.botCliente.Image = Global.melreVo.My.Resources.Resources.Clientes
    Me.botCliente.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.botCliente.Location = New System.Drawing.Point(90, 28)
    Me.botCliente.Name = "botCliente"
    Me.botCliente.Size = New System.Drawing.Size(87, 40)
    Me.botCliente.TabIndex = 29
    Me.botCliente.Text = "Cliente"
    Me.botCliente.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.botCliente.UseVisualStyleBackColor = True
    '
    'botFiltrar
    '
    Me.botFiltrar.Image = Global.melreVo.My.Resources.Resources.Filtro
    Me.botFiltrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.botFiltrar.Location = New System.Drawing.Point(185, 0)
    Me.botFiltrar.Name = "botFiltrar"
    Me.botFiltrar.Size = New System.Drawing.Size(62, 27)
    Me.botFiltrar.TabIndex = 22
    Me.botFiltrar.Text = "Filtrar"
    Me.botFiltrar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.botFiltrar.UseVisualStyleBackColor = True
    '
    'botProductos
    '
    Me.botProductos.Image = Global.melreVo.My.Resources.Resources.Add
    Me.botProductos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.botProductos.Location = New System.Drawing.Point(183, 28)
    Me.botProductos.Name = "botProductos"
    Me.botProductos.Size = New System.Drawing.Size(94, 40)
    Me.botProductos.TabIndex = 19
    Me.botProductos.Text = "Productos"
    Me.botProductos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.botProductos.UseVisualStyleBackColor = True
    '
    'botSalir
    '
    Me.botSalir.Image = Global.melreVo.My.Resources.Resources.Salir2
    Me.botSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.botSalir.Location = New System.Drawing.Point(469, 28)
    Me.botSalir.Name = "botSalir"
    Me.botSalir.Size = New System.Drawing.Size(71, 40)
    Me.botSalir.TabIndex = 17
    Me.botSalir.Text = "Salir"
    Me.botSalir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.botSalir.UseVisualStyleBackColor = True
    '
    'botImprimir
    '
    Me.botImprimir.Image = Global.melreVo.My.Resources.Resources.imprimir
    Me.botImprimir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.botImprimir.Location = New System.Drawing.Point(283, 28)
    Me.botImprimir.Name = "botImprimir"
    Me.botImprimir.Size = New System.Drawing.Size(87, 40)
    Me.botImprimir.TabIndex = 12
    Me.botImprimir.Text = "Imprimir"
    Me.botImprimir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.botImprimir.UseVisualStyleBackColor = True
    '
    'botNuevo
    '
    Me.botNuevo.Image = Global.melreVo.My.Resources.Resources.Nuevo
    Me.botNuevo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.botNuevo.Location = New System.Drawing.Point(-3, 26)
    Me.botNuevo.Name = "botNuevo"
    Me.botNuevo.Size = New System.Drawing.Size(87, 40)
    Me.botNuevo.TabIndex = 11
    Me.botNuevo.Text = "Nuevo"
    Me.botNuevo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.botNuevo.UseVisualStyleBackColor = True
    '
    'frmReparaciones
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(936, 461)
    Me.Controls.Add(Me.botAnular)
    Me.Controls.Add(Me.opcAnuladas)
    Me.Controls.Add(Me.botCliente)
    Me.Controls.Add(Me.botFiltrar)
    Me.Controls.Add(Me.opcTodas)
    Me.Controls.Add(Me.opcRecogidas)
    Me.Controls.Add(Me.opcAvisadas)
    Me.Controls.Add(Me.opcReparadas)
    Me.Controls.Add(Me.opcAsignadas)
    Me.Controls.Add(Me.opcRecibidas)
    Me.Controls.Add(Me.fecFin)
    Me.Controls.Add(Me.fecIni)
    Me.Controls.Add(Me.botProductos)
    Me.Controls.Add(Me.botSalir)
    Me.Controls.Add(Me.botImprimir)
    Me.Controls.Add(Me.botNuevo)
    Me.Controls.Add(Me.grd)
    Me.Name = "frmReparaciones"
    Me.Text = "frmReparacionesPlu"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents botSalir As System.Windows.Forms.Button
  Friend WithEvents botImprimir As System.Windows.Forms.Button
  Friend WithEvents botNuevo As System.Windows.Forms.Button
  Friend WithEvents grd As Libreria.mbGrid
  Friend WithEvents botProductos As System.Windows.Forms.Button
  Friend WithEvents botFiltrar As System.Windows.Forms.Button
  Friend WithEvents opcTodas As System.Windows.Forms.RadioButton
  Friend WithEvents opcRecogidas As System.Windows.Forms.RadioButton
  Friend WithEvents opcAvisadas As System.Windows.Forms.RadioButton
  Friend WithEvents opcReparadas As System.Windows.Forms.RadioButton
  Friend WithEvents opcAsignadas As System.Windows.Forms.RadioButton
  Friend WithEvents opcRecibidas As System.Windows.Forms.RadioButton
  Friend WithEvents fecFin As Libreria.mbDateTimePicker
  Friend WithEvents fecIni As Libreria.mbDateTimePicker
  Friend WithEvents botCliente As System.Windows.Forms.Button
  Friend WithEvents prtDoc As System.Drawing.Printing.PrintDocument
  Friend WithEvents opcAnuladas As System.Windows.Forms.RadioButton
  Friend WithEvents botAnular As System.Windows.Forms.Button
End Class
