''' <summary>
''' A dialog that keeps a list of saved MySQL ODBC connection profiles, one per line in the file
''' named by ODBCFile, and copies the chosen one into the conexion object cnx. The caller builds it
''' with New, may set tabla, and then sets ODBCFile, which loads the file into two parallel stores
''' kept index for index: the names shown in cbo and the full profile lines in aConexion. Choosing a
''' profile shows its fields locked. Editar or Nueva unlocks them, Refrescar lists the server's
''' databases, and Grabar rewrites the whole file and reloads it. Conectar, or a file holding a
''' single profile, writes the selection into cnx, and the caller reads Ok to learn whether a
''' connection was chosen.
''' </summary>
Public Class frmConexiones
    ''' <summary>
    ''' The ODBCFile setter reads cnx.apl.exeName, so cnx must be set before that setter runs;
    ''' conectar and botRefrescar both overwrite its fields.
    ''' </summary>
    Public cnx As conexion
    ''' <summary>
    ''' When not empty, depurar drops from the database list every database for which
    ''' cnx.tablaExiste reports no table of this name.
    ''' </summary>
    Public tabla As String
    Dim sArchivoODBC As String
    ''' <summary>
    ''' Holds the full profile lines in step with cbo.Items: entry i belongs to the item at index i,
    ''' so every add, delete or sort has to keep the two aligned.
    ''' </summary>
    Dim aConexion() As String
    ''' <summary>
    ''' Set while botRefrescar runs so that cbo_Enter does not reload and lock the fields when focus
    ''' returns to cbo.
    ''' </summary>
    Dim bRefrescando As Boolean
    ''' <summary>
    ''' Both exit buttons return DialogResult.OK, so callers must check this flag to tell a chosen
    ''' connection from a cancel.
    ''' </summary>
    Public Ok As Boolean

    ''' <summary>
    ''' Gives the number of stored profile lines, or 0 while aConexion has never been filled.
    ''' </summary>
    ReadOnly Property cuenta() As Integer
        Get
            If aConexion Is Nothing Then
                Return 0
            Else
                Return aConexion.Length
            End If
        End Get
    End Property
    Private Sub llenar()
        Dim i As Integer
        Dim sTexto As String = ""
        Dim sConexion As String
        If Not mb.File(sArchivoODBC, False) Then
        Else
            sTexto = mb.file2String(sArchivoODBC)
        End If
        ' Text that contains no DRIVER anywhere is run through mb.deCrypt. Readable text that does
        ' contain DRIVER is written back through mb.crypt, so the next load finds it in the other
        ' form.
        If InStr(UCase(sTexto), "DRIVER") = 0 And Len(Trim(sTexto)) Then
            sTexto = mb.deCrypt(sTexto)
        ElseIf Len(Trim(sTexto)) Then
            mb.string2File(sArchivoODBC, mb.crypt(sTexto))
        End If
        cbo.Items.Clear()
        ' The loop ends only once getToken has consumed sTexto; each line becomes one profile.
        Do While sTexto <> ""
            sConexion = mb.getToken(sTexto, vbCrLf, True)
            ' The combo shows only the conexion value of each line, while aConexion keeps the
            ' whole line at the same index.
            cbo.Items.Add(mb.getODBC("conexion", sConexion))
            ReDim Preserve aConexion(i)
            aConexion(i) = sConexion
            i += 1
            Ok = True
        Loop
    End Sub
    Property ODBCFile() As String
        Get
            Return sArchivoODBC
        End Get
        Set(ByVal value As String)
            sArchivoODBC = value
            llenar()

            ' The last name saved by cboClick is restored only when there is a real choice to
            ' make; On Error Resume Next keeps a failed restore from stopping the setter.
            If cbo.Items.Count > 1 Then
                On Error Resume Next
                cbo.Text = GetSetting(cnx.apl.exeName, Me.Name, "conexion", "")
            End If

            If aConexion Is Nothing Then
                Exit Property
            ElseIf aConexion.Length = 1 Then
                cbo.SelectedIndex = 0
                conectar()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Loads the selected profile into the edit fields. With bCambiarFoco it also unlocks them and
    ''' moves focus to the driver list, which is what botEditar and botNueva use.
    ''' </summary>
    Private Sub cboClick(ByVal bCambiarFoco As Boolean)
        ' botNueva hides cbo while it adds an item, so the events raised at that moment return
        ' here before reading an aConexion slot that does not exist yet.
        If Not cbo.Visible Then
            Exit Sub
        End If
        Dim sConexion As String
        If cbo.Items.Count = 0 Then
            sConexion = ""
        Else
            ' With no selection the first profile is selected, which raises SelectedIndexChanged
            ' and so enters this method once more.
            If cbo.SelectedIndex = -1 Then
                cbo.SelectedIndex = 0
            End If
            sConexion = aConexion(cbo.SelectedIndex)
        End If
        cboDataBase.Items.Clear()
        ' An empty line, as when there are no profiles, shows default local values instead of
        ' parsed ones.
        If sConexion = "" Then
            txtServer.Text = "localhost"
            numPuerto.Text = "3306"
            txtUsuario.Text = "root"
            txtPassword.Text = "admin"
            cboDataBase.Items.Add("mbinv")
            On Error Resume Next
            cboDataBase.Text = "mbinv"
        Else
            txtServer.Text = mb.getODBC("server", sConexion)
            numPuerto.Text = mb.getODBC("port", sConexion)
            If numPuerto.Text = "" Then
                numPuerto.Text = "3306"
            End If
            txtUsuario.Text = mb.getODBC("uid", sConexion)
            txtPassword.Text = mb.getODBC("pwd", sConexion)
            cboDataBase.Items.Add(mb.getODBC("database", sConexion))
            On Error Resume Next
            cboDataBase.Text = mb.getODBC("database", sConexion)
            ' If setting the database text fails, the list is cleared so that no stale entry
            ' remains.
            If Err.Number Then
                cboDataBase.Items.Clear()
            End If
            On Error Resume Next
            cboDriver.Text = mb.getODBC("driver", sConexion)
            If Err.Number Then
                cboDataBase.SelectedIndex = -1
            End If
        End If
        ' The shown name is stored per form so that the next ODBCFile load can preselect it.
        SaveSetting(cnx.apl.exeName, Me.Name, "conexion", cbo.Text)
        If bCambiarFoco Then
            cboDriver.Enabled = True
            txtPassword.ReadOnly = False
            txtServer.ReadOnly = False
            txtUsuario.ReadOnly = False
            numPuerto.ReadOnly = False
            cboDataBase.Enabled = True
            botRefrescar.Enabled = True
            botGrabar.Enabled = False
            cboDriver.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Entering the profile list switches to browse mode: the fields show the selection but stay
    ''' locked, and Conectar is enabled only when there is a profile.
    ''' </summary>
    Private Sub cbo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbo.Enter
        If bRefrescando Then
            Exit Sub
        End If
        cboClick(False)
        cboDriver.Enabled = False
        txtPassword.ReadOnly = True
        txtServer.ReadOnly = True
        txtUsuario.ReadOnly = True
        numPuerto.ReadOnly = True
        cboDataBase.Enabled = False
        botRefrescar.Enabled = False
        botGrabar.Enabled = False
        If cbo.Items.Count = 0 Then
            botConectar.Enabled = False
        Else
            botConectar.Enabled = True
        End If
    End Sub
    
    ''' <summary>
    ''' Pressing Enter in the database box is the step that enables Grabar and moves focus to it.
    ''' </summary>
    Private Sub cboDataBase_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboDataBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            botGrabar.Enabled = True
            botGrabar.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Needs a valid cbo.SelectedIndex, because the index is used on aConexion directly.
    ''' </summary>
    Private Sub conectar()
        Dim sConexion As String = aConexion(cbo.SelectedIndex)
        With cnx
            .driver = mb.getODBC("DRIVER", sConexion)
            .servidor = mb.getODBC("SERVER", sConexion)
            .base = mb.getODBC("BASE", sConexion)
            .usuario = mb.getODBC("UID", sConexion)
            .clave = mb.getODBC("PWD", sConexion)
            ' A line with no PORT text at all gets 3306 instead of an empty port.
            If InStr(UCase(sConexion), "PORT") = 0 Then
                .puerto = 3306
            Else
                .puerto = mb.getODBC("PORT", sConexion)
            End If
        End With
    End Sub
    Private Sub botConectar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles botConectar.Click
        conectar()
        Ok = True
        ' DialogResult ends the dialog without disposing it (Hide left the owner disabled under Mono), so the caller can still read Ok and cnx.
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Later entries shift down one slot and the array is then shrunk, so it stays aligned with
    ''' cbo.Items. For example, with three profiles and index 0 deleted, slots 1 and 2 move to 0 and
    ''' 1 and the array is cut to two.
    ''' </summary>
    Private Sub botEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botEliminar.Click
        Dim i As Integer
        If MsgBox("¿Desea eliminar la conexión [" + cbo.Text + "]?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = vbNo Then
            Exit Sub
        End If
        If cbo.SelectedIndex = (cbo.Items.Count - 1) Then
        Else
            For i = (cbo.SelectedIndex + 1) To (cbo.Items.Count - 1)
                aConexion(i - 1) = aConexion(i)
            Next
        End If
        cbo.Items.RemoveAt(cbo.SelectedIndex)
        ' When the last profile is removed, ReDim to -1 leaves an empty array rather than Nothing.
        ReDim Preserve aConexion(cbo.Items.Count - 1)
        If cbo.Items.Count > 0 Then
            cbo.SelectedIndex = 0
        End If
        botGrabar.PerformClick()
        cbo.Focus()
    End Sub
    ''' <summary>
    ''' Builds one profile line from the fields, with CONEXION first. For the name local, driver
    ''' MySQL ODBC 5.1 Driver and port 3306, it begins CONEXION=local;DRIVER={MySQL ODBC 5.1
    ''' Driver};PORT=3306 and ends with OPTION=3.
    ''' </summary>
    Function getODBC() As String
        Return "CONEXION=" + cbo.Text + _
                ";DRIVER={" + cboDriver.Text + "};PORT=" + numPuerto.Text + _
               ";SERVER=" + txtServer.Text + ";DATABASE=" + cboDataBase.Text + _
               ";UID=" + txtUsuario.Text + ";PWD=" + txtPassword.Text + ";OPTION=3"
    End Function
    ''' <summary>
    ''' Puts the edited profile into its slot, makes sure every line has a name, sorts, writes all
    ''' lines to the file through mb.crypt, and reloads.
    ''' </summary>
    Private Sub botGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles botGrabar.Click
        Dim s As New clsString
        Dim i As Integer
        s.Clear()
        If cbo.Items.Count > 0 Then
            aConexion(cbo.SelectedIndex) = getODBC()
        End If
        For i = 0 To cbo.Items.Count - 1
            ' A line without CONEXION gets a name built from its server and database joined by a
            ' dash. With server db1 and database inv, the line gains the prefix CONEXION=db1-inv;.
            If InStr(UCase(aConexion(i)), "CONEXION") = 0 Then
                aConexion(i) = "CONEXION=" + mb.getODBC("server", aConexion(i)) + "-" + mb.getODBC("database", aConexion(i)) + ";" + aConexion(i)
            End If
        Next
        ' Once QuickSort has reordered aConexion, cbo.Items no longer match it, which is why
        ' llenar rebuilds the combo from the written file below.
        mb.QuickSort(aConexion, -1, -1)
        For i = 0 To cbo.Items.Count - 1
            If InStr(UCase(aConexion(i)), "CONEXION") = 0 Then
                aConexion(i) = "CONEXION=" + mb.getODBC("server", aConexion(i)) + "-" + mb.getODBC("database", aConexion(i)) + ";" + aConexion(i)
            End If
            s.Add(aConexion(i) + vbCrLf)
        Next
        If Trim(s.Texto) = "" Then
            Debug.Assert(False)
        End If
        mb.string2File(sArchivoODBC, mb.crypt(s.Texto))
        Ok = True

        ' llenar clears the combo, so the shown name is kept across the reload to select the same
        ' profile again.
        Dim sTxt As String = cbo.Text
        llenar()
        If cbo.Items.Count > 0 Then
            cbo.Text = sTxt
        End If
        cbo.Focus()
    End Sub
    ''' <summary>
    ''' The pair i += -1 then i += 1 leaves the index unchanged after a removal, so the item that
    ''' slides into slot i is checked next rather than skipped.
    ''' </summary>
    Private Function depurar()
        Dim i As Integer
        Dim s As String
        s = cboDataBase.Text
        Do While i < cboDataBase.Items.Count
            If tabla = "" Then
            ElseIf Not cnx.tablaExiste(cboDataBase.Items(i).ToString + "." + tabla) Then
                cboDataBase.Items.RemoveAt(i)
                i += -1
            End If
            i += 1
        Loop
        ' Hiding the box makes cboDataBase_SelectedIndexChanged return early while the earlier
        ' text is put back.
        cboDataBase.Visible = False
        On Error Resume Next
        cboDataBase.Text = s
        cboDataBase.Visible = True
    End Function
    ''' <summary>
    ''' The driver list is rebuilt with two fixed entries on every load, and the first is
    ''' preselected until a profile sets its own driver.
    ''' </summary>
    Private Sub frmConexiones_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.StartPosition = FormStartPosition.CenterScreen
        cboDriver.Items.Clear()
        cboDriver.Items.Add("MySQL ODBC 3.51 Driver")
        cboDriver.Items.Add("MySQL ODBC 5.1 Driver")
        cboDriver.SelectedIndex = 0
        If cbo.Items.Count = 0 Then
            botConectar.Enabled = False
        Else
            botConectar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Lists the server's databases using the typed credentials. cnx is pointed at the mysql
    ''' database, cboDataBase is filled by SHOW DATABASES and filtered by depurar, and the earlier
    ''' database name is then put back. cnx keeps these typed values afterwards.
    ''' </summary>
    Private Sub botRefrescar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botRefrescar.Click
        bRefrescando = True
        Dim sDB As String = cboDataBase.Text
        ' Controls stay disabled during the query so the profile cannot be switched or saved
        ' halfway; each one is enabled again at the end.
        cbo.Enabled = False
        botRefrescar.Enabled = False
        cboDataBase.Enabled = False
        botGrabar.Enabled = False
        Dim sArchivoTMP As String 'archivo temporal para verificar la conexion
        'creo un archivo temporal y lo borro, con esto garantizo que esta carpeta 
        'tiene permiso de escritura
        Dim sConexion As String = "DRIVER={" + cboDriver.Text + "};PORT=" + numPuerto.Text + _
               ";SERVER=" + txtServer.Text + ";DATABASE=" + cboDataBase.Text + _
               ";UID=" + txtUsuario.Text + ";PWD=" + txtPassword.Text + "; OPTION=3"
        sArchivoTMP = Application.StartupPath + "\tmpodb.txt"
        mb.string2File(sArchivoTMP, sConexion)
        mb.borrarArchivo(sArchivoTMP)

        cnx.servidor = txtServer.Text
        cnx.base = "mysql"
        cnx.usuario = txtUsuario.Text
        cnx.clave = txtPassword.Text
        cnx.puerto = numPuerto.Text
        cnx.driver = cboDriver.Text
        sConexion = cnx.makeODBC

        cboDataBase.Items.Clear()
        cnx.llenarCbo(cboDataBase, "SHOW DATABASES", , mb.getODBC("DATABASE", sConexion), 0)
        depurar()
        On Error Resume Next
        cboDataBase.Text = sDB
        If cboDataBase.Text = "" Then
            botGrabar.Enabled = False
        Else
            botGrabar.Enabled = True
        End If
        botRefrescar.Enabled = True
        cboDataBase.Enabled = True
        cboDataBase.Focus()
        cbo.Enabled = True
        bRefrescando = False
    End Sub

    ''' <summary>
    ''' Renames only the combo item. The stored line keeps its old CONEXION value until Grabar
    ''' rebuilds it through getODBC, which reads cbo.Text; an empty result leaves the name as it
    ''' was.
    ''' </summary>
    Private Sub botRenombrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botRenombrar.Click
        Dim sTxt As String
        sTxt = mb.InputBox("Renombrar Conexión", "Conexión", cbo.Text, "C", "", 50, True, 0, 0)
        If sTxt = "" Then
            Exit Sub
        End If
        cbo.Items(cbo.SelectedIndex) = sTxt
        cbo.Text = sTxt

    End Sub

    ''' <summary>
    ''' A port for which mb.Valor gives 0 is replaced with 3306 when the field is entered.
    ''' </summary>
    Private Sub numPuerto_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles numPuerto.Enter
        If mb.Valor(numPuerto.Text) = 0 Then
            numPuerto.Text = "3306"
        End If
    End Sub
    ''' <summary>
    ''' A change to the password, server or user makes the listed databases stale, so choosing a
    ''' database and saving stay off until Refrescar runs again.
    ''' </summary>
    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        cboDataBase.Enabled = False
        botGrabar.Enabled = False
        botRefrescar.Enabled = True
    End Sub
    Private Sub txtServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtServer.TextChanged
        cboDataBase.Enabled = False
        botGrabar.Enabled = False
        botRefrescar.Enabled = True
    End Sub
    Private Sub txtUsuario_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUsuario.TextChanged
        cboDataBase.Enabled = False
        botGrabar.Enabled = False
        botRefrescar.Enabled = True
    End Sub
    Private Sub botSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botSalir.Click
        Ok = False
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Appends a named profile, grows aConexion to match, fills default values, stores them through
    ''' getODBC in the new slot, and then unlocks the fields.
    ''' </summary>
    Private Sub botNueva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botNueva.Click
        Dim sConexion As String
        sConexion = mb.InputBox("Ingrese el nombre de la conexión", "Conexión", "nueva", "C", "", 50, True, 0, 0)
        If sConexion = "" Then
            Exit Sub
        End If
        cbo.Visible = False
        cbo.Items.Add(sConexion)
        cbo.Text = sConexion
        ReDim Preserve aConexion(cbo.Items.Count - 1)
        cbo.Visible = True

        txtPassword.Text = "admin"
        txtServer.Text = "localhost"
        txtUsuario.Text = "root"
        numPuerto.Text = "3306"
        ' The slot is filled before cboClick runs, so cboClick reads a real line instead of the
        ' empty one that ReDim left.
        aConexion(cbo.Items.Count - 1) = getODBC()
        cboClick(True)
    End Sub

    Private Sub cbo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbo.SelectedIndexChanged
        cboClick(False)
    End Sub
    ''' <summary>
    ''' Stores con as cnx, which the ODBCFile setter needs.
    ''' </summary>
    Sub New(ByVal con As conexion)
        Me.InitializeComponent()
        cnx = con
    End Sub
    
    ''' <summary>
    ''' While depurar hides the box, restoring its text is ignored here; otherwise Grabar follows
    ''' whether a database name is present.
    ''' </summary>
    Private Sub cboDataBase_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDataBase.SelectedIndexChanged
        If cboDataBase.Visible = False Then
            Exit Sub
        ElseIf cboDataBase.Text = "" Then
            botGrabar.Enabled = False
        Else
            botGrabar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Picking a driver moves focus on to the server field, but only when that field can take
    ''' focus.
    ''' </summary>
    Private Sub cboDriver_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDriver.SelectedIndexChanged
        If txtServer.Visible And txtServer.Enabled Then
            txtServer.Focus()
        End If
    End Sub

    Private Sub botEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botEditar.Click
        cboClick(True)
    End Sub
End Class
