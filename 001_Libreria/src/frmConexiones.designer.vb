Imports Libreria.TextBoxExtend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConexiones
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
        Me.cboDriver = New System.Windows.Forms.ComboBox()
        Me.cboDataBase = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbo = New System.Windows.Forms.ComboBox()
        Me.lbl = New System.Windows.Forms.Label()
        Me.tool = New System.Windows.Forms.ToolStrip()
        Me.txtPassword = New Libreria.TextBoxExtend.TextBoxText()
        Me.txtUsuario = New Libreria.TextBoxExtend.TextBoxText()
        Me.numPuerto = New Libreria.TextBoxExtend.TextBoxDecimal()
        Me.txtServer = New Libreria.TextBoxExtend.TextBoxText()
        Me.botConectar = New System.Windows.Forms.Button()
        Me.botNueva = New System.Windows.Forms.ToolStripButton()
        Me.botEditar = New System.Windows.Forms.ToolStripButton()
        Me.botRenombrar = New System.Windows.Forms.ToolStripButton()
        Me.botEliminar = New System.Windows.Forms.ToolStripButton()
        Me.botSalir = New System.Windows.Forms.ToolStripButton()
        Me.botGrabar = New System.Windows.Forms.Button()
        Me.botRefrescar = New System.Windows.Forms.Button()
        Me.tool.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboDriver
        '
        Me.cboDriver.FormattingEnabled = True
        Me.cboDriver.Location = New System.Drawing.Point(107, 56)
        Me.cboDriver.Name = "cboDriver"
        Me.cboDriver.Size = New System.Drawing.Size(214, 21)
        Me.cboDriver.TabIndex = 1
        '
        'cboDataBase
        '
        Me.cboDataBase.FormattingEnabled = True
        Me.cboDataBase.Location = New System.Drawing.Point(107, 160)
        Me.cboDataBase.Name = "cboDataBase"
        Me.cboDataBase.Size = New System.Drawing.Size(214, 21)
        Me.cboDataBase.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(0, 160)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(107, 21)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "Base:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(0, 139)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(107, 21)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "Clave:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(0, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 21)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Usuario:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(0, 97)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(107, 21)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "Puerto:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 21)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "Servidor:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 21)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Driver:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbo
        '
        Me.cbo.FormattingEnabled = True
        Me.cbo.Location = New System.Drawing.Point(107, 34)
        Me.cbo.Name = "cbo"
        Me.cbo.Size = New System.Drawing.Size(214, 21)
        Me.cbo.TabIndex = 0
        '
        'lbl
        '
        Me.lbl.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lbl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl.Location = New System.Drawing.Point(0, 34)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(107, 21)
        Me.lbl.TabIndex = 23
        Me.lbl.Text = "Conexión:"
        Me.lbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tool
        '
        Me.tool.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.botNueva, Me.botEditar, Me.botRenombrar, Me.botEliminar, Me.botSalir})
        Me.tool.Location = New System.Drawing.Point(0, 0)
        Me.tool.Name = "tool"
        Me.tool.Size = New System.Drawing.Size(403, 25)
        Me.tool.TabIndex = 37
        Me.tool.Text = "ToolStrip1"
        '
        'txtPassword
        '
        Me.txtPassword.BackColor = System.Drawing.Color.LightGray
        Me.txtPassword.Location = New System.Drawing.Point(107, 140)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.requerido = False
        Me.txtPassword.returnIgualTab = True
        Me.txtPassword.Size = New System.Drawing.Size(214, 20)
        Me.txtPassword.TabIndex = 5
        '
        'txtUsuario
        '
        Me.txtUsuario.BackColor = System.Drawing.Color.LightGray
        Me.txtUsuario.Location = New System.Drawing.Point(107, 119)
        Me.txtUsuario.Name = "txtUsuario"
        Me.txtUsuario.requerido = False
        Me.txtUsuario.returnIgualTab = True
        Me.txtUsuario.Size = New System.Drawing.Size(214, 20)
        Me.txtUsuario.TabIndex = 4
        '
        'numPuerto
        '
        Me.numPuerto.BackColor = System.Drawing.Color.LightGray
        Me.numPuerto.Location = New System.Drawing.Point(107, 97)
        Me.numPuerto.Name = "numPuerto"
        Me.numPuerto.requerido = False
        Me.numPuerto.returnIgualTab = True
        Me.numPuerto.Size = New System.Drawing.Size(214, 20)
        Me.numPuerto.TabIndex = 3
        '
        'txtServer
        '
        Me.txtServer.BackColor = System.Drawing.Color.LightGray
        Me.txtServer.Location = New System.Drawing.Point(107, 74)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.requerido = False
        Me.txtServer.returnIgualTab = True
        Me.txtServer.Size = New System.Drawing.Size(214, 20)
        Me.txtServer.TabIndex = 2
        '
        'botConectar
        '
        Me.botConectar.Image = My.Resources.Resources.aceptar
        Me.botConectar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botConectar.Location = New System.Drawing.Point(327, 34)
        Me.botConectar.Name = "botConectar"
        Me.botConectar.Size = New System.Drawing.Size(75, 23)
        Me.botConectar.TabIndex = 20
        Me.botConectar.TabStop = False
        Me.botConectar.Text = "Conectar"
        Me.botConectar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botConectar.UseVisualStyleBackColor = True
        '
        'botNueva
        '
        Me.botNueva.Image = My.Resources.Resources.Nuevo
        Me.botNueva.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botNueva.Name = "botNueva"
        Me.botNueva.Size = New System.Drawing.Size(58, 22)
        Me.botNueva.Text = "Nueva"
        '
        'botEditar
        '
        Me.botEditar.Image = My.Resources.Resources.Edit
        Me.botEditar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botEditar.Name = "botEditar"
        Me.botEditar.Size = New System.Drawing.Size(55, 22)
        Me.botEditar.Text = "Editar"
        '
        'botRenombrar
        '
        Me.botRenombrar.Image = My.Resources.Resources.Renombrar
        Me.botRenombrar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botRenombrar.Name = "botRenombrar"
        Me.botRenombrar.Size = New System.Drawing.Size(80, 22)
        Me.botRenombrar.Text = "Renombrar"
        '
        'botEliminar
        '
        Me.botEliminar.Image = My.Resources.Resources.Eliminar
        Me.botEliminar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botEliminar.Name = "botEliminar"
        Me.botEliminar.Size = New System.Drawing.Size(63, 22)
        Me.botEliminar.Text = "Eliminar"
        '
        'botSalir
        '
        Me.botSalir.Image = My.Resources.Resources.Salida
        Me.botSalir.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.botSalir.Name = "botSalir"
        Me.botSalir.Size = New System.Drawing.Size(47, 22)
        Me.botSalir.Text = "Salir"
        '
        'botGrabar
        '
        Me.botGrabar.Image = My.Resources.Resources.Grabar
        Me.botGrabar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botGrabar.Location = New System.Drawing.Point(327, 158)
        Me.botGrabar.Name = "botGrabar"
        Me.botGrabar.Size = New System.Drawing.Size(75, 23)
        Me.botGrabar.TabIndex = 22
        Me.botGrabar.TabStop = False
        Me.botGrabar.Text = "Grabar"
        Me.botGrabar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botGrabar.UseVisualStyleBackColor = True
        '
        'botRefrescar
        '
        Me.botRefrescar.Image = My.Resources.Resources.Refrescar
        Me.botRefrescar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.botRefrescar.Location = New System.Drawing.Point(327, 56)
        Me.botRefrescar.Name = "botRefrescar"
        Me.botRefrescar.Size = New System.Drawing.Size(75, 23)
        Me.botRefrescar.TabIndex = 21
        Me.botRefrescar.TabStop = False
        Me.botRefrescar.Text = "Refrescar"
        Me.botRefrescar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.botRefrescar.UseVisualStyleBackColor = True
        '
        'frmConexiones
        '
        Me.AcceptButton = Me.botConectar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(403, 184)
        Me.Controls.Add(Me.tool)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUsuario)
        Me.Controls.Add(Me.numPuerto)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.cboDriver)
        Me.Controls.Add(Me.cboDataBase)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbo)
        Me.Controls.Add(Me.lbl)
        Me.Controls.Add(Me.botGrabar)
        Me.Controls.Add(Me.botRefrescar)
        Me.Controls.Add(Me.botConectar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConexiones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Conexiones"
        Me.tool.ResumeLayout(False)
        Me.tool.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents botGrabar As System.Windows.Forms.Button
    Friend WithEvents botRefrescar As System.Windows.Forms.Button
    Friend WithEvents botConectar As System.Windows.Forms.Button
    Friend WithEvents txtPassword As Libreria.TextBoxExtend.TextBoxText
    Friend WithEvents txtUsuario As Libreria.TextBoxExtend.TextBoxText
    Friend WithEvents numPuerto As Libreria.TextBoxExtend.TextBoxDecimal
    Friend WithEvents txtServer As Libreria.TextBoxExtend.TextBoxText
    Friend WithEvents cboDriver As System.Windows.Forms.ComboBox
    Friend WithEvents cboDataBase As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbo As System.Windows.Forms.ComboBox
    Friend WithEvents lbl As System.Windows.Forms.Label
    Friend WithEvents tool As System.Windows.Forms.ToolStrip
    Friend WithEvents botNueva As System.Windows.Forms.ToolStripButton
    Friend WithEvents botRenombrar As System.Windows.Forms.ToolStripButton
    Friend WithEvents botEliminar As System.Windows.Forms.ToolStripButton
    Friend WithEvents botSalir As System.Windows.Forms.ToolStripButton
    Friend WithEvents botEditar As System.Windows.Forms.ToolStripButton
End Class
