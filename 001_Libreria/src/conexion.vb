Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
''' <summary>
''' Wraps one MySQL database for the rest of the program. The server settings live in the fields
''' below. Every query opens its own connection, either through the property c or through a data
''' adapter built from conexionTexto, and the execute helpers close that connection in their Finally
''' blocks. Around these helpers sit balance and cost lookups, the statement record written by
''' bitacora, and copying from the central server through bodega. Schema upkeep runs tablaCrear,
''' then tablaSincronizar and showCreateTable, then the key-parsing helpers. The instance is fully
''' usable only when the constructor found glb connected, since msg, caj and usr are built only
''' then.
''' </summary>
Public Class conexion
    ''' <summary>
    ''' Declared without a type, so it holds an Object. The driver property and makeODBC are its
    ''' only readers; conexionTexto does not use it.
    ''' </summary>
    Private sDriver = ""


    ''' <summary>
    ''' These defaults hold until the constructor reads the settings file. The constructor replaces
    ''' server, base, user and password but never the port, so sPuerto stays as set here unless
    ''' puerto is assigned, as bodega does.
    ''' </summary>
    Dim sServidor As String = "localhost"
    Dim sBase As String = "mbinv"
    Dim sUsuario As String = "root"
    Dim sClave As String = "YOUR_PASSWORD"
    Dim sPuerto As String = "3306"

    ''' <summary>
    ''' apl is ready as soon as the object exists. glb is built first in the constructor, and msg,
    ''' caj and usr only when glb reports a connection. Members that read usr.codigo or caj, such as
    ''' bitacora and hayFacturasVencidas, therefore need an instance whose conexionOk is True.
    ''' </summary>
    Public apl As New clsParametrosAplicacion
    Public glb As clsParametrosGlobales
    Public msg As clsMensajes
    Public usr As clsUsuario
    Public caj As clsParametrosCaja

    ''' <summary>
    ''' Copied from glb.conectado in the constructor and not updated afterwards.
    ''' </summary>
    Public conexionOk As Boolean
    ''' <summary>
    ''' Owner handed to clsProgreso.Progreso while detmovEliminar reports its progress.
    ''' </summary>
    Public frmMenu As System.Windows.Forms.Form
    ''' <summary>
    ''' Message of the last failure in bodegaCrearTabla; hayFacturasVencidas shows it when it asks
    ''' whether to retry.
    ''' </summary>
    Public conErr As String

    ''' <summary>
    ''' Each setter only stores the text. conexionTexto reads the fields every time it is called, so
    ''' a change reaches the next connection or adapter created, not one already open.
    ''' </summary>
    Property servidor() As String
        Get
            servidor = sServidor
        End Get
        Set(ByVal Value As String)
            sServidor = Value
        End Set
    End Property
    Property base() As String
        Get
            base = sBase
        End Get
        Set(ByVal Value As String)
            sBase = Value
        End Set
    End Property
    Property usuario() As String
        Get
            usuario = sUsuario
        End Get
        Set(ByVal Value As String)
            sUsuario = Value
        End Set
    End Property
    Property clave() As String
        Get
            clave = sClave
        End Get
        Set(ByVal Value As String)
            sClave = Value
        End Set
    End Property
    Property driver() As String
        Get
            driver = sDriver
        End Get
        Set(ByVal Value As String)
            sDriver = Value
        End Set
    End Property
    Property puerto() As String
        Get
            puerto = sPuerto
        End Get
        Set(ByVal Value As String)
            sPuerto = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds the MySQL connection string from the stored fields in the order server, user,
    ''' password, database, port. pooling=false means each open creates a new physical connection;
    ''' this matters because every query here opens and closes its own connection. With server
    ''' localhost and port 3306, the text starts with server=localhost and carries port=3306.
    ''' </summary>
    Function conexionTexto() As String
        Dim strcnx As String
        strcnx = "server={0};user id={1}; password={2}; database={3}; port={4}; pooling=false;Allow Zero Datetime=false;Convert Zero Datetime=True;"
        strcnx = String.Format(strcnx, sServidor, sUsuario, sClave, sBase, sPuerto)
        Return strcnx
    End Function
    ''' <summary>
    ''' Opens a brand-new connection on every read, and whoever reads c owns it and must close it;
    ''' this is why each execute helper closes Connection in Finally. On failure it shows the error
    ''' and returns Nothing. A command built on Nothing then throws when executed, inside the
    ''' caller's Try, and the caller's Finally checks for Nothing before closing.
    ''' </summary>
    ReadOnly Property c() As MySql.Data.MySqlClient.MySqlConnection

        Get
            Try
                Dim cn As New MySql.Data.MySqlClient.MySqlConnection(conexionTexto)
                cn.Open()
                c = cn
            Catch ex As Exception
                MessageBox.Show("Error al conectarse al servidor: " & ex.Message())
                c = Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Default property, so cn(sql) returns the rows of sql. The adapter is built from the
    ''' connection string and opens and closes its own connection around Fill. The SQL is kept in
    ''' t.source so getRegistro can later find the table through getTabla, and getTipoCampo can name
    ''' the query in its message. On error it shows the SQL and returns Nothing, which abrir hands
    ''' straight to its caller.
    ''' </summary>
    Default ReadOnly Property tabla(ByVal sSQL As String) As clsDataTable
        Get
            Try
                Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter(sSQL, conexionTexto)
                Dim t As New clsDataTable
                t.source = sSQL
                da.Fill(t)
                tabla = t
                da = Nothing
                t = Nothing
            Catch ex As Exception
                tabla = Nothing
                MsgBox("Error: " & ex.Message() & vbCrLf & sSQL, MsgBoxStyle.Critical)
            End Try
        End Get

    End Property
    ''' <summary>
    ''' Works out which table a statement acts on from its text alone. The name feeds bitacora's
    ''' record, getRegistro's blob reads and the schema helpers. A view name is taken when ' VIEW '
    ''' appears within the first 50 characters. Otherwise the text after the first matching keyword
    ''' is used. A result wrapped in backticks loses its first and last characters, so `maeplu` (8
    ''' characters) becomes Mid(s, 2, 6) = maeplu.
    ''' </summary>
    Public Function getTabla(ByVal sSQL As String) As String
        Dim sResultado As String, nPos As String, sPorVenir As String
        Dim nPos2 As String
        sResultado = ""

        If InStr(UCase(sSQL), " VIEW ") <> 0 And InStr(UCase(sSQL), " VIEW ") < 50 Then
            nPos = InStr(UCase(sSQL), " VIEW ")
            If nPos = 0 Then
                getTabla = ""
            Else
                ' Adding 6 skips the six characters of ' VIEW ' so the read starts at the view
                ' name.
                sPorVenir = Mid(sSQL, nPos + 6)
                sResultado = mb.getToken(sPorVenir, " ")
            End If
            ' Backticks are removed and a qualified name is split at the dot through mb.getToken.
            ' The non-empty one of the two results is returned, with what remains in sResultado
            ' preferred.
            sResultado = Replace(sResultado, "`", "")
            sPorVenir = mb.getToken(sResultado, ".")
            If sResultado = "" Then
                getTabla = sPorVenir
            Else
                getTabla = sResultado
            End If
        Else
            ' A statement that opens with INSERT INTO gets position 7. The shared branch below
            ' starts reading at nPos + 6 = 13, which lands right after the 12 characters of
            ' 'INSERT INTO '.
            If Left(UCase(sSQL), 12) = "INSERT INTO " Then
                nPos = 7
            Else
                ' For 'SELECT * FROM maeplu' the space before FROM is at position 9, so the read
                ' starts at 15, the first letter of maeplu. A FROM in a statement that has neither
                ' 'SELECT ' nor 'DELETE ' is discarded, and the keyword chain below decides
                ' instead.
                nPos = InStr(UCase(sSQL), " FROM ")
                If nPos <> 0 Then
                    If InStr(UCase(sSQL), "SELECT ") = 0 And InStr(UCase(sSQL), "DELETE ") = 0 Then
                        nPos = 0
                    End If
                End If
            End If

            If nPos = 0 Then
                ' The long CREATE TABLE IF NOT EXISTS form is tested before plain CREATE TABLE
                ' because the shorter keyword also matches it; reading after 'CREATE TABLE ' would
                ' return the word IF. INSERT INTO is searched again further down for statements
                ' where it does not open the text.
                nPos = InStr(UCase(sSQL), "CREATE TABLE IF NOT EXISTS ")
                If nPos = 0 Then
                    nPos = InStr(UCase(sSQL), "CREATE TABLE ")
                    If nPos = 0 Then
                        nPos = InStr(UCase(sSQL), "ALTER TABLE ")
                        If nPos = 0 Then
                            nPos = InStr(UCase(sSQL), "INSERT INTO ")
                            If nPos = 0 Then
                                nPos = InStr(UCase(sSQL), "REPLACE INTO ")
                                If nPos = 0 Then
                                    nPos = InStr(UCase(sSQL), "UPDATE ")
                                    If nPos = 0 Then
                                        nPos = InStr(UCase(sSQL), "TRUNCATE TABLE")
                                        If nPos = 0 Then
                                            ' With no known keyword, the first space-delimited
                                            ' word of the whole statement stands as the table
                                            ' name.
                                            sResultado = mb.getToken(sSQL, " ")
                                        Else
                                            sPorVenir = Mid(sSQL, nPos + Len("TRUNCATE TABLE "))
                                            sResultado = mb.getToken(sPorVenir, " ")
                                        End If
                                    Else
                                        sPorVenir = Mid(sSQL, nPos + Len("UPDATE "))
                                        sResultado = mb.getToken(sPorVenir, " ")
                                    End If
                                Else
                                    sPorVenir = Mid(sSQL, nPos + Len("REPLACE INTO "))
                                    sResultado = mb.getToken(sPorVenir, " ")
                                End If
                            Else
                                sPorVenir = Mid(sSQL, nPos + Len("INSERT INTO "))
                                sResultado = mb.getToken(sPorVenir, " ")
                                ' An INSERT written as name(col,...) has no space before the
                                ' parenthesis, so the column list is cut off at '('.
                                If InStr(sResultado, "(") Then
                                    sResultado = mb.getToken(sResultado, "(")
                                End If
                            End If
                        Else
                            sPorVenir = Mid(sSQL, nPos + Len("ALTER TABLE "))
                            sResultado = mb.getToken(sPorVenir, " ")
                        End If
                    Else
                        sPorVenir = Mid(sSQL, nPos + Len("CREATE TABLE "))
                        sResultado = mb.getToken(sPorVenir, " ")
                    End If
                Else
                    sPorVenir = Mid(sSQL, nPos + Len("CREATE TABLE IF NOT EXISTS "))
                    sResultado = mb.getToken(sPorVenir, " ")
                End If
            Else
                sPorVenir = Mid(sSQL, nPos + 6)
                ' The same cut serves the FROM and leading INSERT INTO forms when a parenthesis
                ' follows the name.
                If InStr(sPorVenir, "(") Then
                    sPorVenir = mb.getToken(sPorVenir, "(")
                End If
                sResultado = mb.getToken(sPorVenir, " ")
            End If
            If Left(sResultado, 1) = "`" Then
                getTabla = Mid(sResultado, 2, Len(sResultado) - 2)
            Else
                getTabla = sResultado
            End If

        End If
    End Function
    ''' <summary>
    ''' Returns the server clock as text, not the PC clock; bitacora uses it for its fecha column.
    ''' If the query fails, executeDate gives 1900-01-01 and this returns '1900-01-01 00:00:00'.
    ''' </summary>
    Function now() As String
        Return Format(executeDate("SELECT NOW() AS AHORA"), "yyyy-MM-dd HH:mm:ss")
    End Function
    Function ahora() As Date
        Return executeDate("SELECT NOW() AS AHORA")
    End Function
    ''' <summary>
    ''' Server date without time. getExistenciaPLU compares its date argument with this to decide
    ''' whether existencias_tienda can stand in for a sum over detmov.
    ''' </summary>
    Function fecha() As Date
        Return executeDate("SELECT CURRENT_DATE() AS FECHA")
    End Function
    ''' <summary>
    ''' Records a statement that changed rows. A zero count returns False with nothing written, and
    ''' statements containing 'INSERT into tiendas' (compared case-sensitively) are not recorded.
    ''' The row is written through exe rather than executeNonQuery. executeNonQuery calls bitacora
    ''' for every positive count, so writing through it would record the record insert again,
    ''' without end.
    ''' </summary>
    Function bitacora(ByVal sSQL As String, ByVal lReg As Long, ByVal sTabla As String, ByVal sForma As String) As Boolean
        Dim r As New clsRegistro
        If lReg = 0 Then
            Return False
        End If
        If InStr(sSQL, "INSERT into tiendas") = 0 Then
            r.limpiar()
            r.Add("id", 0)
            r.Add("usuario", usr.codigo)
            r.Add("fecha", now)
            r.Add("sql", sSQL)
            r.Add("registros", lReg)
            ' PadRight fills shorter names with spaces up to 20 characters and leaves longer names
            ' whole.
            r.Add("tabla", sTabla.PadRight(20))
            r.Add("computadora", apl.pcHostName)
            If exe("insert into " & glb.bitacora & " " & r.getString) Then
            End If
            ' Statements touching detuni are also copied to prebit through executeNonQuery, and
            ' that insert comes back here once more. It is recorded in glb.bitacora, but its own
            ' text contains 'prebit', so it is not copied again and the chain stops after one
            ' extra level.
            If InStr(LCase(sSQL), "detuni") <> 0 And InStr(LCase(sSQL), "bitacora") = 0 And InStr(LCase(sSQL), "prebit") = 0 Then
                If executeNonQuery("INSERT into prebit set USUARIO=" & usr.codigo & ",FECHA=" & mb.texto(now()) & ",`SQL`=" & mb.texto(sSQL) & ",FORMA=" & mb.texto(sForma)) Then
                End If
            End If
        End If
        ' True means the statement was handled here, recorded or skipped; it does not report
        ' whether the insert into glb.bitacora succeeded.
        Return True
    End Function
    ''' <summary>
    ''' Runs a statement quietly and returns only True or False: no message box and no call to
    ''' bitacora. bitacora relies on this to write its rows without recursion.
    ''' </summary>
    ReadOnly Property exe(ByVal sSQL As String) As Boolean
        Get
            Dim c As MySql.Data.MySqlClient.MySqlCommand
            ' Me.c reaches the property because the local c hides it. Each call opens a fresh
            ' connection, which Finally closes.
            c = New MySql.Data.MySqlClient.MySqlCommand(sSQL, Me.c)
            Try

                c.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                Return False
            Finally
                If c.Connection IsNot Nothing Then c.Connection.Close()
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Main write helper. A positive affected-row count is passed to bitacora along with the table
    ''' name from getTabla and the active form's name, which is Nothing when no form is active.
    ''' Errors show a box and return False. True does not mean a row changed, since a statement
    ''' matching nothing still returns True.
    ''' </summary>
    ReadOnly Property executeNonQuery(ByVal sSQL As String) As Boolean
        Get
            Dim c As MySql.Data.MySqlClient.MySqlCommand
            c = New MySql.Data.MySqlClient.MySqlCommand(sSQL, Me.c)
            Try
                Dim n As Integer
                n = c.ExecuteNonQuery()
                If n > 0 Then
                    ' bitacora opens its own connections, so this command's connection is still
                    ' open while the record is written; it is closed only in Finally.
                    bitacora(sSQL, n, Me.getTabla(sSQL), mb.getActiveForm?.Name)
                End If
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Conexion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                If c.Connection IsNot Nothing Then c.Connection.Close()
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns the first column of the first row as a Double through mb.Valor. A failing query
    ''' shows the error and returns 0. Callers such as esSucursalRemota, consignacionEsBodega and
    ''' getExplosionSalida therefore see a failure as a count or id of zero.
    ''' </summary>
    ReadOnly Property executeScalar(ByVal sSQL As String) As Double
        Get
            Dim c As MySql.Data.MySqlClient.MySqlCommand
            c = New MySql.Data.MySqlClient.MySqlCommand(sSQL, Me.c)
            Try
                Return mb.Valor(c.ExecuteScalar())
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Conexion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return 0
            Finally
                If c.Connection IsNot Nothing Then c.Connection.Close()
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Expects a byte array in the first column and passes it to mb.ArrayToString. A value that
    ''' cannot be converted to Byte() throws inside the Try, so the result is an empty string after
    ''' the error box.
    ''' </summary>
    ReadOnly Property executeByte(ByVal sSQL As String) As String
        Get
            Dim c As MySql.Data.MySqlClient.MySqlCommand
            Dim lRet As Byte()
            c = New MySql.Data.MySqlClient.MySqlCommand(sSQL, Me.c)
            Try
                lRet = c.ExecuteScalar()
                Return mb.ArrayToString(lRet)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Conexion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return ""
            Finally
                If c.Connection IsNot Nothing Then c.Connection.Close()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The scalar is converted implicitly to String. No row gives Nothing. A NULL value (DBNull)
    ''' cannot be converted, so it ends in the Catch with an error box and an empty string.
    ''' </summary>
    ReadOnly Property executeString(ByVal sSQL As String) As String
        Get
            Dim c As MySql.Data.MySqlClient.MySqlCommand
            c = New MySql.Data.MySqlClient.MySqlCommand(sSQL, Me.c)
            Try
                Return c.ExecuteScalar()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Conexion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return ""
            Finally
                If c.Connection IsNot Nothing Then c.Connection.Close()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads this server's server_id variable on every call. getRegistro puts it into a SERVER_ID
    ''' column so copied rows carry this server's id.
    ''' </summary>
    ReadOnly Property serverId() As Integer
        Get
            serverId = tabla("show variables like 'server_id'").valor("value")
        End Get
    End Property

    ''' <summary>
    ''' A failure returns 1900-01-01, the same date getUltimoFisico, ultimoFisicoPLU and
    ''' getUltimoCierre return when they find no date.
    ''' </summary>
    ReadOnly Property executeDate(ByVal sSQL As String) As Date
        Get
            Dim c As MySql.Data.MySqlClient.MySqlCommand
            c = New MySql.Data.MySqlClient.MySqlCommand(sSQL, Me.c)
            Try
                Return c.ExecuteScalar()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Conexion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return DateSerial(1900, 1, 1)
            Finally
                If c.Connection IsNot Nothing Then c.Connection.Close()
            End Try
        End Get
    End Property
    Public Sub New()
        ' The settings file sits in the start-up folder, named after the product with 'odbc.txt'
        ' appended without a separator; a product named P reads Podbc.txt. glb comes first because
        ' the branch below reads glb.conectado and glb.ODBC. The server settings are loaded before
        ' msg, caj and usr are built, so anything those constructors open through Me reaches the
        ' configured server.
        glb = New clsParametrosGlobales(Me, Application.StartupPath & "\" & Application.ProductName & "odbc.txt")
        If glb.conectado = False Then
            conexionOk = False
        Else
            conexionOk = True
            sServidor = mb.getODBC("server", glb.ODBC)
            sDriver = mb.getODBC("driver", glb.ODBC)
            sBase = mb.getODBC("base", glb.ODBC)
            sUsuario = mb.getODBC("uid", glb.ODBC)
            sClave = mb.getODBC("pwd", glb.ODBC)
            msg = New clsMensajes(Me)
            caj = New clsParametrosCaja(Me)
            usr = New clsUsuario(Me)
        End If
    End Sub

    ''' <summary>
    ''' True only when exactly one parametros_sincronizacion row has esmaestro='S' and
    ''' sincroniza='S'. Zero rows, several rows or a failed query (which gives 0) all return False.
    ''' </summary>
    Function esSucursalRemota() As Boolean
        If executeScalar("select count(*) from parametros_sincronizacion where esmaestro='S' and sincroniza='S'") = 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Makes sure usuario nUsuario has a detgrd row for every maegrd row of sFuncion. Missing rows
    ''' are inserted; existing rows are left untouched. Rows lacking base or tabla, and also lacking
    ''' formula, only hit Debug.Assert, which stops in debug builds, and are skipped.
    ''' </summary>
    Sub GRDPorUsuario(ByVal nUsuario As Double, ByVal sFuncion As String)
        Dim t As New clsDataTable
        Dim ttmp As New clsDataTable

        abrir(t, "SELECT * from maegrd WHERE FUNCION = " & mb.texto(sFuncion) & " ORDER BY FUNCION,ORDEN")

        With t
            Do While Not .eof
                ' Prefixing with "" turns DBNull values into empty text before comparing.
                If ("" & .Item("base") = "" Or "" & .Item("tabla") = "") And "" & t("formula") = "" Then
                    Debug.Assert(False)
                Else
                    ' With an empty Campo, the row is identified by its Titulo, which fills both
                    ' LLAVE and CAMPO in the lookup and in the insert. Only that insert also
                    ' stores maegrdid.
                    If t.Item("Campo") = "" Then
                        abrir(ttmp, "SELECT * from detgrd WHERE USUARIO = " & nUsuario & " AND FUNCION = " & mb.texto(.Item("Funcion")) & " AND BASE = " & mb.texto(.Item("base")) & " AND TABLA = " & mb.texto(.Item("tabla")) & " AND LLAVE = " & mb.texto(.Item("Titulo")) & " AND CAMPO = " & mb.texto(.Item("Titulo")), True)
                    Else
                        abrir(ttmp, "SELECT * from detgrd WHERE USUARIO = " & nUsuario & " AND FUNCION = " & mb.texto(.Item("Funcion")) & " AND BASE = " & mb.texto(.Item("base")) & " AND TABLA = " & mb.texto(.Item("tabla")) & " AND LLAVE = " & mb.texto(.Item("Llave")) & " AND CAMPO = " & mb.texto(.Item("Campo")), True)
                    End If
                    If ttmp.eof Then
                        If .Item("campo") = "" Then
                            If executeNonQuery("insert into detgrd set" & _
                            " usuario=" & nUsuario & _
                            ",funcion=" & mb.texto(.Item("funcion")) & _
                            ",base=" & mb.texto(.Item("base")) & _
                            ",tabla=" & mb.texto(.Item("tabla")) & _
                            ",orden=" & mb.texto(.Item("orden")) & _
                            ",visible=" & mb.texto(.Item("visible")) & _
                            ",llave=" & mb.texto(.Item("titulo")) & _
                            ",campo=" & mb.texto(.Item("titulo")) & _
                            ",maegrdid=" & .Item("id")) Then
                            End If

                        Else
                            If executeNonQuery("insert into detgrd set" & _
                            " usuario=" & nUsuario & _
                            ",funcion=" & mb.texto(.Item("funcion")) & _
                            ",base=" & mb.texto(.Item("base")) & _
                            ",tabla=" & mb.texto(.Item("tabla")) & _
                            ",orden=" & mb.texto(.Item("orden")) & _
                            ",visible=" & mb.texto(.Item("visible")) & _
                            ",llave=" & mb.texto(.Item("llave")) & _
                            ",campo=" & mb.texto(.Item("campo"))) Then
                            End If
                        End If
                    End If
                End If
                .moveNext()
            Loop
        End With
    End Sub
    ''' <summary>
    ''' Returns the iva column of a PLU; an unknown PLU or a failed query gives 0.
    ''' </summary>
    Function getPLUIVA(ByVal sPLU As String) As Double
        Return executeScalar("select iva from maeplu where plu=" & mb.texto(sPLU))
    End Function

    ''' <summary>
    ''' Returns server time as HH:mm:ss text; a NULL or a failure ends as an empty string through
    ''' executeString.
    ''' </summary>
    Function hora() As String
        hora = executeString("SELECT DATE_FORMAT(NOW(),'%H:%i:%s') AS HORA")
    End Function

    ReadOnly Property direccionIP() As String
        Get
            direccionIP = ""
        End Get
    End Property
    ''' <summary>
    ''' Returns True when the given codgrupo and coddirectorio have POS rows in transacciones, in
    ''' the database glb.getContaBase names, still pending past dias_cr_cxc plus cxc_dias_gracia. It
    ''' shows them when bMostrar is set. Rows are built in a table named tmpfacturasvencidas
    ''' followed by usr.codigo, so each user works on a separate table. The check runs only when
    ''' glb.activarcontabilidad is set and caj.cxc_revisa is 'S'; otherwise the answer is False.
    ''' </summary>
    Function hayFacturasVencidas(ByVal sCodGrupo As String, ByVal sCodDirectorio As String, ByVal bMostrar As Boolean, ByVal nLimite As Double) As Boolean
        Dim sSQL As String
        Dim tmp As conexion
        Dim nDiasGracia As Double
        If glb.activarcontabilidad And caj.cxc_revisa = "S" Then
            ' Extra days added to each row's dias_cr_cxc; 0 when the parameter is missing or the
            ' query fails.
            nDiasGracia = executeScalar("select cxc_dias_gracia from parametros_globales limit 1")
            If executeNonQuery("drop table if exists tmpfacturasvencidas" & usr.codigo) Then
            End If
            ' On a branch where esSucursalRemota is True, a zero nLimite ends the check at once
            ' with False. The local branch does not consult nLimite.
            If esSucursalRemota() Then
                If nLimite = 0 Then
                    Return False
                End If
                sSQL = ""
                ' pendiente is valor minus the sum of montodocml, with NULL counting as 0. HAVING
                ' keeps rows with more than 0.01 pending and dias above dias_cr_cxc. estado reads
                ' 'PERIODO DE GRACIA' while dias is within dias_cr_cxc plus the extra days, and
                ' 'VENCIDA' beyond that.
                sSQL = sSQL & "select idtransac as id,codgrupo,coddirectorio,transacciones.fecha,codsistema,keytra,grudirectorio.dias_cr_cxc,valor,"
                sSQL = sSQL & "sum(if(montodocml is null,0,montodocml)) as pagado,"
                sSQL = sSQL & "valor-sum(if(montodocml is null,0,montodocml)) as pendiente,"
                sSQL = sSQL & "datediff(current_date,transacciones.fecha) as dias,transacciones.numero,transacciones.serie,transacciones.fecmov,if(datediff(current_date,transacciones.fecha)<=(dias_cr_cxc+" & nDiasGracia & "),'PERIODO DE GRACIA','VENCIDA') as estado "
                sSQL = sSQL & "from " & glb.getContaBase & ".transacciones "
                sSQL = sSQL & "left join " & glb.getContaBase & ".grudirectorio using(codgrupo,coddirectorio) "
                sSQL = sSQL & "left join " & glb.getContaBase & ".transacciones_aplica using(keytra) "
                sSQL = sSQL & "where (codsistema='POS') and (usactacorriente is null or usactacorriente='C') and filectacorriente='CXCMOVDE' and transacciones.codgrupo=" & mb.texto(sCodGrupo) & " and transacciones.coddirectorio=" & mb.texto(sCodDirectorio) & " "
                sSQL = sSQL & "group by codgrupo,coddirectorio,transacciones.fecha,keytra,grudirectorio.dias_cr_cxc "
                sSQL = sSQL & "having (valor-sum(if(montodocml is null,0,montodocml)))>0.01 and dias > dias_cr_cxc"

                ' bodegaCrearTabla runs the query on the central server, and on failure the user
                ' may retry. Refusing returns True, so a branch that cannot reach the central
                ' server ends the check with True.
                Do While Not bodegaCrearTabla(sSQL, "tmpfacturasvencidas" & usr.codigo)
                    If MsgBox("Error en la conexión a la central." & vbCrLf & conErr & vbCrLf & "¿Desea reintentar?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Return True
                    End If
                Loop
                ' The copied table arrives without a key of its own, so crearID gives it a unique
                ' auto-increment ID.
                crearID("tmpfacturasvencidas" & usr.codigo)
            Else
                ' Locally, the table is created straight from the query with id as primary key.
                sSQL = "create table tmpfacturasvencidas" & usr.codigo & " (primary key `id`(`id`)) "
                sSQL = sSQL & "select idtransac as id,codgrupo,coddirectorio,transacciones.fecha,codsistema,keytra,grudirectorio.dias_cr_cxc,valor,"
                sSQL = sSQL & "sum(if(montodocml is null,0,montodocml)) as pagado,"
                sSQL = sSQL & "valor-sum(if(montodocml is null,0,montodocml)) as pendiente,"
                sSQL = sSQL & "datediff(current_date,transacciones.fecha) as dias,transacciones.numero,transacciones.serie,transacciones.fecmov,if(datediff(current_date,transacciones.fecha)<=(dias_cr_cxc+" & nDiasGracia & "),'PERIODO DE GRACIA','VENCIDA') as estado "
                sSQL = sSQL & "from " & glb.getContaBase & ".transacciones "
                sSQL = sSQL & "left join " & glb.getContaBase & ".grudirectorio using(codgrupo,coddirectorio) "
                sSQL = sSQL & "left join " & glb.getContaBase & ".transacciones_aplica using(keytra) "
                sSQL = sSQL & "where (codsistema='POS') and (usactacorriente is null or usactacorriente='C') and filectacorriente='CXCMOVDE' and transacciones.codgrupo=" & mb.texto(sCodGrupo) & " and transacciones.coddirectorio=" & mb.texto(sCodDirectorio) & " "
                sSQL = sSQL & "group by codgrupo,coddirectorio,transacciones.fecha,keytra,grudirectorio.dias_cr_cxc "
                sSQL = sSQL & "having (valor-sum(if(montodocml is null,0,montodocml)))>0.01 and dias > dias_cr_cxc"
                If executeNonQuery(sSQL) Then
                End If
            End If
            ' Only rows past dias_cr_cxc plus the extra days are counted. With dias_cr_cxc 30 and
            ' 5 extra days, a 33-day row is in the table but not counted; a 36-day row makes the
            ' result True.
            If executeScalar("select count(*) from tmpfacturasvencidas" & usr.codigo & " where dias>dias_cr_cxc+" & nDiasGracia) = 0 Then
                hayFacturasVencidas = False
            Else
                hayFacturasVencidas = True
                ' The grid shows every row of the table, including those still marked 'PERIODO DE
                ' GRACIA'.
                If bMostrar Then
                    Dim f As New frmVencidas
                    f.grd.grid.AllowUserToAddRows = False
                    f.grd.grid.DataSource = tabla("select * from tmpfacturasvencidas" & usr.codigo)
                    f.ShowDialog()
                End If
            End If
        Else
            hayFacturasVencidas = False
        End If
    End Function
    ''' <summary>
    ''' Returns the unit of a PLU whose maeuni contenido is 1. With none, it warns and falls back to
    ''' the first column of the first maeuni row with contenido 1. With several, the first one whose
    ''' Caja is not 'S' wins. If all of them are Caja, it warns and returns 0. A single match
    ''' returns its unidad.
    ''' </summary>
    Function getUnidadBase(ByVal sPLU As String) As Integer
        Dim t As New clsDataTable
        Dim N As Integer = 0

        t = tabla("SELECT detuni.*,maeuni.caja from detuni INNER join maeuni USING(UNIDAD) WHERE PLU = " & mb.texto(sPLU) & " AND maeuni.CONTENIDO = 1")
        If t.eof Then
            MsgBox("Ese producto(" & sPLU & ") no tiene unidad de base con contenido 1", MsgBoxStyle.Critical)
            N = executeScalar("select * from maeuni where contenido=1 limit 1")
        Else
            If t.recordCount > 1 Then
                Do While Not t.eof
                    If "" & t.Item("Caja") <> "S" Then
                        N = t.valor("unidad")
                        t = Nothing
                        Return N
                    End If
                    t.moveNext()
                Loop
                MsgBox("Existe mas de una presentación con contenido 1 en el producto(" & sPLU & "). Deje solo una", MsgBoxStyle.Critical)
            Else
                N = t.valor("unidad")
                t = Nothing
            End If
        End If
        Return N
    End Function
    ''' <summary>
    ''' Returns the contenido of a unit. A 0, which also comes from an unknown unit or a failed
    ''' query, becomes 1 so callers can multiply or divide by it.
    ''' </summary>
    Function getUnidadContenido(ByVal iUnidad As Integer) As Double
        getUnidadContenido = executeScalar("SELECT contenido from maeuni WHERE unidad=" & iUnidad)
        If getUnidadContenido = 0 Then
            getUnidadContenido = 1
        End If
    End Function
    ''' <summary>
    ''' True for a PLU with detfor rows or one marked es_servicio='S'; such PLUs take the component
    ''' path in getExistencia. A service PLU with no detfor rows therefore gets 0 from
    ''' getExistenciaCombo.
    ''' </summary>
    Function esFormula(ByVal sPLU As String) As Boolean
        If executeScalar("SELECT count(*) from detfor WHERE PLU=" & mb.texto(sPLU)) = 0 Then
            If executeScalar("select count(*) from maeplu where es_servicio='S' and plu=" & mb.texto(sPLU)) = 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns cantidad from maefor for the PLU, or 1 when the PLU has no maefor row.
    ''' </summary>
    Function factorFormula(ByVal sPLU As String) As Double
        Dim t As New clsDataTable

        t = tabla("select * from maefor where plu=" & mb.texto(sPLU))
        If t.eof Then
            factorFormula = 1
        Else
            factorFormula = t("cantidad")
        End If
        t = Nothing
    End Function
    ''' <summary>
    ''' PLUs that esFormula accepts are measured through their components; all others are measured
    ''' through their own movements.
    ''' </summary>
    Function getExistencia(ByVal nTienda As Double, ByVal sPLU As String, ByVal dFecha As Date, Optional ByVal bUsaConsignacion As Boolean = False) As Double
        If esFormula(sPLU) Then
            Return getExistenciaCombo(nTienda, sPLU, dFecha, bUsaConsignacion)
        Else
            Return getExistenciaPLU(nTienda, sPLU, dFecha, bUsaConsignacion)
        End If
    End Function
    ''' <summary>
    ''' Returns the balance of one PLU in one tienda on a date. Quantities found in every table
    ''' whose name starts with adettra or ldettra, converted through maeuni.contenido, are summed
    ''' and subtracted from the tienda's balance. For today's date without glb.existencias_enlinea,
    ''' that balance comes from existencias_tienda. Otherwise it is entries minus exits in detmov up
    ''' to dFecha. Example: a balance of 10 and 4 units in those tables gives 6.
    ''' </summary>
    Function getExistenciaPLU(ByVal nTienda As Double, ByVal sPLU As String, ByVal dFecha As Date, ByVal bUsaConsignacion As Boolean) As Double
        Dim t As New clsDataTable
        Dim nExis As Double
        Dim nBodegaConsignacion As Double
        Dim dUltFisico As Date
        Dim dUltCierre As Date

        nExis = 0
        abrir(t, "show tables like 'adettra%'")
        Do While Not t.eof
            ' SHOW TABLES returns one column holding the table name, which becomes the FROM target
            ' here.
            nExis = nExis + executeScalar("select sum(cantidad*maeuni.contenido) from " & t.fields(0).ToString & " inner join maeuni using(unidad) where tienda=" & nTienda & " and plu=" & mb.texto(sPLU))
            t.moveNext()
        Loop
        abrir(t, "show tables like 'ldettra%'")
        Do While Not t.eof
            nExis = nExis + executeScalar("select sum(cantidad*maeuni.contenido) from " & t.fields(0).ToString & " inner join maeuni using(unidad) where tienda=" & nTienda & " and plu=" & mb.texto(sPLU))
            t.moveNext()
        Loop

        If dFecha = fecha() Then
            If Not glb.existencias_enlinea Then
                ' The alias carries the tienda number: for tienda 3 it is SALDO3, and the read
                ' below builds the same name.
                abrir(t, "select existencia as saldo" & nTienda & " from existencias_tienda where tienda=" & nTienda & " and plu=" & mb.texto(sPLU))
            Else
                abrir(t, "SELECT SUM(IF(MOVIMIENTO='E',CANTIDAD,-CANTIDAD)) AS SALDO" & nTienda & " from detmov WHERE TIENDA = " & nTienda & " AND PLU = " & mb.texto(sPLU) & " AND FECHA <= " & mb.fecha(dFecha))
            End If
        Else
            abrir(t, "SELECT SUM(IF(MOVIMIENTO='E',CANTIDAD,-CANTIDAD)) AS SALDO" & nTienda & " from detmov WHERE TIENDA = " & nTienda & " AND PLU = " & mb.texto(sPLU) & " AND FECHA <= " & mb.fecha(dFecha))
        End If
        ' Only the existencias_tienda query can come back with no row, since SUM always yields
        ' one. The missing row is created with 0, and the result is the quantity found above with
        ' its sign reversed.
        If t.eof Then
            If executeNonQuery("INSERT into existencias_tienda (tienda,PLU,existencia) VALUES(" & nTienda & "," & mb.texto(sPLU) & ",0)") Then
            End If
            nExis = -nExis
        Else
            nExis = Math.Round(mb.Valor(t.fields("SALDO" & nTienda).ToString) - nExis, 6)
        End If
        ' With bUsaConsignacion, the balance of the tienda's bodega_consignacion from maetie is
        ' added when that value is above 0. A missing existencias_tienda row for it is created
        ' with 0 and adds nothing.
        If bUsaConsignacion Then
            nBodegaConsignacion = consignacionBodega(nTienda)
            If nBodegaConsignacion > 0 Then
                If dFecha = fecha() Then
                    If Not glb.existencias_enlinea Then
                        abrir(t, "select existencia as saldo from existencias_tienda where tienda=" & nBodegaConsignacion & " and plu=" & mb.texto(sPLU))
                    Else
                        abrir(t, "SELECT SUM(IF(MOVIMIENTO='E',CANTIDAD,-CANTIDAD)) as saldo from detmov WHERE TIENDA = " & nBodegaConsignacion & " AND PLU = " & mb.texto(sPLU) & " AND FECHA <= " & mb.fecha(dFecha))
                    End If
                Else
                    abrir(t, "SELECT SUM(IF(MOVIMIENTO='E',CANTIDAD,-CANTIDAD)) AS SALDO from detmov WHERE TIENDA = " & nBodegaConsignacion & " AND PLU = " & mb.texto(sPLU) & " AND FECHA <= " & mb.fecha(dFecha))
                End If
                If t.eof Then
                    If executeNonQuery("INSERT into existencias_tienda (tienda,PLU,existencia) VALUES(" & nBodegaConsignacion & "," & mb.texto(sPLU) & ",0)") Then
                    End If
                Else
                    nExis = nExis + mb.Valor(t.Item("saldo"))
                End If
            End If
        End If
        ' Rounded to 6 decimals to drop floating-point residue left by the cantidad times
        ' contenido products.
        getExistenciaPLU = Math.Round(nExis, 6)
        t = Nothing
    End Function
    ''' <summary>
    ''' Returns how many units of a formula PLU its components allow: the smallest of each
    ''' component's balance divided by the quantity it needs. Component A with 10 in balance needing
    ''' 2, and B with 9 needing 3, give min(5, 3) = 3. A component with cantidad 0 counts as 0 and
    ''' pulls the result to 0. No detfor rows leaves 0.
    ''' </summary>
    Function getExistenciaCombo(ByVal nTienda As Double, ByVal sPLU As String, ByVal dFecha As Date, ByVal bUsaConsignacion As Boolean) As Double
        Dim t As New clsDataTable
        Dim nExis As Double
        Dim nExisTmp As Double

        abrir(t, "select * from detfor where plu=" & mb.texto(sPLU), , True)
        If Not t.eof Then
            ' The first component seeds the minimum so the comparison in the loop has a starting
            ' value.
            nExis = getExistenciaPLU(nTienda, t.Item("ENVPLU"), dFecha, bUsaConsignacion) / t.Item("cantidad")
        End If
        Do While Not t.eof
            If t.Item("cantidad") = 0 Then
                nExisTmp = 0
            Else
                nExisTmp = getExistenciaPLU(nTienda, t.Item("ENVPLU"), dFecha, bUsaConsignacion) / t.Item("cantidad")
            End If
            If nExis > nExisTmp Then
                nExis = nExisTmp
            End If
            t.moveNext()
        Loop
        getExistenciaCombo = nExis
        t = Nothing
    End Function
    ''' <summary>
    ''' One-entry cache for getUltimoFisico holding the last tienda and date asked and the answer.
    ''' It is reused only when both match exactly.
    ''' </summary>
    Dim nUltimoFisicoTienda As Integer
    Dim dUltimoFisicoFecha As Date
    Dim dUltimoFisico As Date
    ''' <summary>
    ''' Returns the latest date, on or after dFecha, of a maedoc for the tienda with FISICOTOTAL='S'
    ''' whose movement has ESFISICO='S'. MAX yields a NULL row when none exists, which maps to
    ''' 1900-01-01. The answer is saved in the cache fields before returning.
    ''' </summary>
    Function getUltimoFisico(ByVal nTienda As Double, ByVal dFecha As Date) As Date
        Dim t As New clsDataTable

        If nUltimoFisicoTienda = nTienda And dUltimoFisicoFecha = dFecha Then
            Return dUltimoFisico
        End If
        abrir(t, "SELECT MAX(FECHA) AS FECHA from maedoc INNER join maetdc USING(TIPODOC) INNER join maemov ON maetdc.MOVIMIENTO=maemov.MOVIMIENTO WHERE maedoc.FISICOTOTAL='S' AND maemov.ESFISICO = 'S' AND maedoc.TIENDA = " & nTienda & " AND FECHA>=" & mb.fecha(dFecha))
        If t.eof Then
            getUltimoFisico = DateSerial(1900, 1, 1)
        Else
            If IsDBNull(t.Item("fecha")) Or "" & t.Item("fecha") = "" Then
                getUltimoFisico = DateSerial(1900, 1, 1)
            Else
                getUltimoFisico = t.Item("fecha")
            End If
        End If
        t = Nothing
        nUltimoFisicoTienda = nTienda
        dUltimoFisicoFecha = dFecha
        dUltimoFisico = getUltimoFisico
    End Function


    ''' <summary>
    ''' Returns the latest detmov date for the PLU in the tienda among document types whose movement
    ''' has esfisico='S'. When getTipoDocFisico finds no such type, tipodoc 1 is used. No movement
    ''' gives 1900-01-01.
    ''' </summary>
    Function ultimoFisicoPLU(ByVal nTienda As Double, ByVal sPLU As String) As Date
        Dim t As New clsDataTable
        Dim sdoc As String, sPeriodo As String

        sdoc = getTipoDocFisico()
        If sdoc = "" Then
            sdoc = " tipodoc=1"
        End If
        abrir(t, "SELECT MAX(FECHA) AS FECHA from detmov WHERE detmov.PLU=" & mb.texto(sPLU) & " and " & sdoc & " and detmov.TIENDA=" & nTienda)
        If t.eof Then
            ultimoFisicoPLU = DateSerial(1900, 1, 1)
        Else
            If IsDBNull(t.Item("fecha")) Or "" & t.Item("fecha") = "" Then
                ultimoFisicoPLU = DateSerial(1900, 1, 1)
            Else
                ultimoFisicoPLU = t.Item("fecha")
            End If
        End If
        t = Nothing
    End Function

    ''' <summary>
    ''' Replaces the caller's variable with the new table from tabla, which is why t is ByRef. The
    ''' earlier table is discarded, and t becomes Nothing when the query fails.
    ''' </summary>
    Sub abrir(ByRef t As clsDataTable, ByVal sSQL As String, Optional ByVal bDummy1 As Boolean = False, Optional ByVal bDummy2 As Boolean = False)
        t = tabla(sSQL)
    End Sub
    ''' <summary>
    ''' Runs sSQL at the central and leaves its rows here in sTabla, made anew with the columns the
    ''' same query gives on this server's copy of the tables. False, with the error in conErr, when
    ''' either side fails.
    ''' </summary>
    Function bodegaCrearTabla(ByVal sSQL As String, ByVal sTabla As String) As Boolean
        Try
            ' The central query runs first, so a failure there leaves the local table as it was.
            ' AcceptChangesDuringFill = False keeps every filled row in the Added state, which is
            ' what makes da.Update below insert them all.
            Dim t As New DataTable, da As New MySqlDataAdapter(sSQL, bodega().conexionTexto)
            da.AcceptChangesDuringFill = False
            da.Fill(t)
            ' Both statements run as one command on a connection from c. LIMIT 0 creates the table
            ' with the query's columns and no rows.
            Dim cmd As New MySqlCommand("drop table if exists " & sTabla & "; create table " & sTabla & " " & sSQL & " limit 0", c)
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            da = New MySqlDataAdapter("select * from " & sTabla, conexionTexto)
            ' The command builder derives the INSERT that Update needs from the 'select * from'
            ' query on the new table.
            Dim cb As New MySqlCommandBuilder(da)
            da.Update(t)
            Return True
        Catch ex As Exception
            conErr = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Works like tabla, but fills the table the caller passes instead of creating one. Rows are
    ''' added to any the table already holds, and a failure returns False with no message. t must
    ''' already exist.
    ''' </summary>
    Function abr(ByRef t As clsDataTable, ByVal sSQL As String) As Boolean
        Dim da As MySql.Data.MySqlClient.MySqlDataAdapter
        Try
            da = New MySql.Data.MySqlClient.MySqlDataAdapter(sSQL, conexionTexto)
            t.source = sSQL
            da.Fill(t)
            da = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the document type flagged EXPSAL. When none exists and the user agrees, a new one is
    ''' created with the next number after the highest, using the first maemov movement of tipo 'S';
    ''' proximaLlave gives 0 past 999. Declining, or a failed insert, returns 0.
    ''' </summary>
    Function getExplosionSalida() As Integer
        Dim t As clsDataTable
        Dim n As Integer
        Dim nDoc As Integer
        Dim r As New clsRegistro

        n = 0
        nDoc = executeScalar("SELECT tipodoc from maetdc WHERE EXPSAL = 'S' limit 1")
        If nDoc = 0 Then
            If MsgBox("No se ha definido el documento de explosión de materiales (salida). ¿Desea Crearlo?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                nDoc = proximaLlave("maetdc", "tipodoc", True, 0, 999, "")
                n = executeScalar("select movimiento from maemov where tipo='S' limit 1")
                If n = 0 Then
                    MsgBox("No se encontró movimiento de salida en maemov. Repórtelo.", MsgBoxStyle.Critical)
                Else
                    r.limpiar()
                    r.Add("tipodoc", nDoc)
                    r.Add("descripcion", "EXPLOSION DE MATERIALES")
                    r.Add("expsal", "S")
                    r.Add("desccorta", "EMT")
                    r.Add("movimiento", n)
                    If Not executeNonQuery("insert into maetdc " & r.getString) Then
                        Exit Function
                    End If
                End If
            End If
        End If
        getExplosionSalida = nDoc
    End Function
    ''' <summary>
    ''' Entry counterpart of getExplosionSalida, using flag EXPENT and the first maemov movement of
    ''' tipo 'E'.
    ''' </summary>
    Function getExplosionEntrada() As Integer
        Dim t As clsDataTable
        Dim n As Integer
        Dim nDoc As Integer
        Dim r As New clsRegistro

        n = 0
        nDoc = executeScalar("SELECT tipodoc from maetdc WHERE EXPENT = 'S' limit 1")
        If nDoc = 0 Then
            If MsgBox("No se ha definido el documento de explosión de materiales (entrada). ¿Desea Crearlo?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                nDoc = proximaLlave("maetdc", "tipodoc", True, 0, 999, "")
                n = executeScalar("select movimiento from maemov where tipo='E' limit 1")
                If n = 0 Then
                    MsgBox("No se encontró movimiento de entrada en maemov. Repórtelo.", MsgBoxStyle.Critical)
                Else
                    r.limpiar()
                    r.Add("tipodoc", nDoc)
                    r.Add("descripcion", "IMPLOSION DE MATERIALES")
                    r.Add("expent", "S")
                    r.Add("desccorta", "IMT")
                    r.Add("movimiento", n)
                    If Not executeNonQuery("insert into maetdc " & r.getString) Then
                        Exit Function
                    End If
                End If
            End If
        End If
        getExplosionEntrada = nDoc
    End Function
    ''' <summary>
    ''' Deletes the detmov rows a SELECT returns, together with their detser rows. By calling
    ''' itself, it also deletes the rows generated from each one through explosion. Text containing
    ''' 'DELETE ' in any case is refused with a message and returns False. Each level of recursion
    ''' opens its own progress window. The result is True once the loop ends, whatever the
    ''' individual deletes returned.
    ''' </summary>
    Function detmovEliminar(ByVal sSQL As String) As Boolean
        Dim t As New clsDataTable
        Dim tm As New clsDataTable
        Dim bOK As Boolean
        Dim pro As clsProgreso
        Dim r As New clsRegistro
        Dim series As clsSeries

        bOK = False
        If InStr(UCase(sSQL), "DELETE ") Then
            MsgBox("El query no debe tener delete en detmovEliminar", MsgBoxStyle.Critical)
            Exit Function
        End If
        abrir(tm, sSQL, , True)
        pro = New clsProgreso
        Do While Not tm.eof
            pro.Progreso("Eliminando Tienda(" & tm("Tienda") & ") Tipo(" & tm("TipoDoc") & ") Documento(" & tm("Documento") & ")...", tm.absoluteposition, tm.recordCount, frmMenu)
            r = getRegistro(tm, False)
            If r("MOVIMIENTO").text = "E" Then
                r("MOVIMIENTO").text = "S"
            Else
                r("MOVIMIENTO").text = "E"
            End If
            ' Every key column plus ID is matched, so only this exact row is deleted.
            If executeNonQuery("DELETE FROM detmov WHERE tienda=" & tm("Tienda") & " and tipodoc=" & tm("TipoDoc") & " and documento=" & mb.texto(tm("Documento")) & " and plu=" & mb.texto(tm("PLU")) & " and ID = " & tm("id")) Then
            End If
            series = New clsSeries(Me)
            If series.usaSerie(tm("PLU")) Then
                ' detser rows are matched by movement sign: 1 for an 'E' row, -1 otherwise.
                If executeNonQuery("DELETE from detser WHERE TIENDA = " & tm("Tienda") & " AND TIPODOC = " & tm("TipoDoc") & " AND DOCUMENTO = " & mb.texto(tm("Documento")) & " AND PLU = " & mb.texto(tm("PLU")) & " AND MOVIMIENTO = " & IIf(tm("movimiento") = "E", 1, -1)) Then
                End If
            End If
            ' Rows whose explosion_tipodoc, explosion_documento and explosion_correl point at this
            ' row were generated from it. The recursive call removes them and their own
            ' descendants.
            detmovEliminar("select * from detmov where tienda=" & tm("Tienda") & " and explosion_tipodoc=" & tm("TipoDoc") & " and explosion_documento=" & mb.texto(tm("Documento")) & " and explosion_correl=" & tm("correl"))
            tm.moveNext()
        Loop
        t = Nothing
        tm = Nothing
        bOK = True
        pro.clear()
        detmovEliminar = bOK
    End Function
    ''' <summary>
    ''' True whenever the DELETE ran, even if no maedoc row matched.
    ''' </summary>
    Function maeDocEliminar(ByVal Tienda As Integer, ByVal TipoDoc As Integer, ByVal Documento As String) As Boolean
        Dim bOK As Boolean = False
        If executeNonQuery("DELETE from maedoc WHERE TIENDA = " & Tienda & " AND TIPODOC = " & TipoDoc & " AND DOCUMENTO = " & mb.texto(Documento)) Then
            bOK = True
        End If
        maeDocEliminar = bOK
    End Function
    Function autorizarBloqueo() As Boolean
        Return usr.login(clsUsuario.sistema.bloqueo)
    End Function
    ''' <summary>
    ''' Returns the latest cierre_maestro date with cerrado='S' for the tienda, on or after dFecha,
    ''' or 1900-01-01 when there is none. Unlike getUltimoFisico, the answer is not cached.
    ''' </summary>
    Function getUltimoCierre(ByVal nTienda As Double, ByVal dFecha As Date) As Date
        Dim t As New clsDataTable

        abrir(t, "SELECT MAX(FECHA) AS FECHA from cierre_maestro where cerrado='S' AND tienda=" & nTienda & " and fecha>=" & mb.fecha(dFecha))
        If t.eof Then
            getUltimoCierre = DateSerial(1900, 1, 1)
        Else
            If IsDBNull(t.Item("fecha")) Or "" & t.Item("fecha") = "" Then
                getUltimoCierre = DateSerial(1900, 1, 1)
            Else
                getUltimoCierre = t.Item("fecha")
            End If
        End If
        t = Nothing
    End Function
    ''' <summary>
    ''' 0 means the tienda has no bodega_consignacion; a failed query also gives 0.
    ''' </summary>
    Function consignacionBodega(ByVal nTienda As Double) As Double
        Return executeScalar("select bodega_consignacion from maetie where tienda=" & nTienda)
    End Function

    ''' <summary>
    ''' Writes a cost into PROMEDIO for every PLU of one document. glb.costopromedio is set to
    ''' bUsaCostoPromedio for the duration, so getCostoPromedio takes the matching branch, and is
    ''' restored afterwards. The old value is kept in an Integer: True converts to -1 and False to
    ''' 0, so (bValor &lt;&gt; 0) restores the Boolean exactly.
    ''' </summary>
    Sub setCostoPromedio(ByVal nTienda As Double, ByVal iTipoDoc As Integer, ByVal sDocumento As String, ByVal bUsaCostoPromedio As Boolean)
        Dim t As New clsDataTable
        Dim bValor As Integer, nPromedio As Double, sPeriodo As String
        bValor = glb.costopromedio
        If bUsaCostoPromedio Then
            glb.costopromedio = True
        Else
            glb.costopromedio = False
        End If

        abrir(t, "SELECT fecha,plu from detmov WHERE tienda=" & nTienda & " and tipodoc=" & iTipoDoc & " and documento=" & mb.texto(sDocumento) & " group by fecha,plu", True, True)
        sPeriodo = ""
        Do While Not t.eof
            ' The period comes from each row's date, so a document spanning months uses each
            ' month's cost.
            nPromedio = getCostoPromedio(t("PLU"), mb.getPeriodo(t("fecha")))
            If executeNonQuery("update detmov SET PROMEDIO = " & nPromedio & " WHERE tienda=" & nTienda & " and tipodoc=" & iTipoDoc & " and documento=" & mb.texto(sDocumento) & " and plu=" & mb.texto(t("PLU"))) Then
            End If
            t.moveNext()
        Loop
        glb.costopromedio = (bValor <> 0)
        t = Nothing
    End Sub

    ''' <summary>
    ''' Builds a WHERE fragment listing every document type whose maemov row has esfisico='S'; types
    ''' 3 and 7 give '(tipodoc=3 or tipodoc=7)'. With no such type, it returns an empty string.
    ''' </summary>
    Function getTipoDocFisico() As String
        Dim t As New clsDataTable
        Dim sdoc As String = ""

        abrir(t, "select tipodoc from maetdc inner join maemov using(movimiento) where maemov.esfisico='S'", , True)
        Do While Not t.eof
            If sdoc = "" Then
                sdoc = "(tipodoc=" & t("TipoDoc")
            Else
                sdoc = sdoc & " or tipodoc=" & t("TipoDoc")
            End If
            t.moveNext()
        Loop
        If sdoc <> "" Then
            sdoc = sdoc & ")"
        End If
        getTipoDocFisico = sdoc

        t = Nothing
    End Function
    ''' <summary>
    ''' Finds the next free number in a numeric column. With bUltimo, the answer is the highest
    ''' absolute value plus 1, or 1 when the maximum comes back empty. A result above nMax becomes
    ''' 0, so with nMax 999 a maximum of 999 gives 0. Without bUltimo, it returns the first gap in
    ''' the sequence after nActual. When nActual already reaches the end, the search starts from 1
    ''' instead.
    ''' </summary>
    Function proximaLlave(ByVal sTabla As String, ByVal sCampo As String, ByVal bUltimo As Boolean, ByVal nActual As Double, ByVal nMax As Double, ByVal sWhere As String) As Double
        Dim t As New clsDataTable
        Dim nUltimo As Double

        If sWhere = "" Then
            abrir(t, "SELECT Max(ABS(" & sCampo & ")) AS Ultimo from " & sTabla)
        Else
            abrir(t, "SELECT Max(ABS(" & sCampo & ")) AS Ultimo from " & sTabla & " where " & sWhere)
        End If
        If t.Item("Ultimo") = "" Then
            nUltimo = 1
        Else
            nUltimo = t.Item("Ultimo") + 1
        End If
        If bUltimo Then
        Else
            If nActual >= nUltimo Then
                If sWhere = "" Then
                    abrir(t, "SELECT ABS(" & sCampo & ") AS " & sCampo & " from " & sTabla & " ORDER BY " & sCampo)
                Else
                    abrir(t, "SELECT ABS(" & sCampo & ") AS " & sCampo & " from " & sTabla & " WHERE " & sWhere & " ORDER BY " & sCampo)
                End If
                nActual = 0
            Else
                If sWhere = "" Then
                    abrir(t, "SELECT ABS(" & sCampo & ") AS " & sCampo & " from " & sTabla & " WHERE " & sCampo & " > " & nActual & " ORDER BY " & sCampo)
                Else
                    abrir(t, "SELECT ABS(" & sCampo & ") AS " & sCampo & " from " & sTabla & " WHERE " & sWhere & " And " & sCampo & " > " & nActual & " ORDER BY " & sCampo)
                End If
            End If
            ' The counter starts one past nActual and walks the sorted values, and the first value
            ' that differs from it marks a gap. For values 1, 2, 4 and nActual 0, the counter
            ' passes 1 and 2, meets 4 while holding 3, and returns 3. A gap is returned before the
            ' nMax test. With no gap, the counter ends one past the last value.
            With t
                nUltimo = nActual + 1
                Do While Not .eof
                    If nUltimo <> .fields(sCampo) Then
                        Return nUltimo
                    End If
                    nUltimo = nUltimo + 1
                    .moveNext()
                Loop
            End With
        End If

        If nUltimo > nMax Then
            nUltimo = 0
        End If
        proximaLlave = nUltimo
        t = Nothing

    End Function
    ''' <summary>
    ''' Copies the current row of ado into a clsRegistro ready for an insert. With bUsaID False, the
    ''' ID column is left out and SERVER_ID takes this server's id. Blob columns are copied only
    ''' when the row has a non-zero id and a second connection tmp is given. They are re-read as hex
    ''' from the table getTabla finds in ado.source, with 0x in front so the text reads as a hex
    ''' literal.
    ''' </summary>
    Function getRegistro(ByVal ado As clsDataTable, ByVal bUsaID As Boolean, Optional ByVal tmp As conexion = Nothing) As clsRegistro
        getRegistro = New clsRegistro
        getRegistro.limpiar()
        Dim nID As Long
        nID = 0

        For i As Integer = 0 To ado.Columns.Count - 1
            ' nID is set only when the loop reaches the ID column, so a blob column placed before
            ' ID still sees 0 and is skipped.
            If UCase(ado.Columns(i).ColumnName) = "ID" Then
                nID = ado.valor("id")
            End If
            If UCase(ado.Columns(i).ColumnName) = "ID" And bUsaID = False Then
            ElseIf UCase(ado.Columns(i).ColumnName) = "SERVER_ID" And bUsaID = False Then
                getRegistro.Add(ado.Columns(i).ColumnName, serverId)

            ElseIf getTipo(ado.Columns(i).DataType) = "Blob" Then
                If nID <> 0 And Not tmp Is Nothing Then
                    getRegistro.Add(ado.Columns(i).ColumnName, "0x" & tmp.executeString("select hex(" & ado.Columns(i).ColumnName & ") from " & getTabla(ado.source) & " where id=" & nID))

                End If
            ElseIf getTipo(ado.Columns(i).DataType) = "Numérico" Then
                getRegistro.Add(ado.Columns(i).ColumnName, ado.valor(ado.Columns(i).ColumnName))
            ElseIf getTipo(ado.Columns(i).DataType) = "Fecha" Then
                ' A value whose text is longer than 10 characters is written with its time;
                ' otherwise it is written as a date only.
                If Len(ado.fields(ado.Columns(i).ColumnName).ToString) > 10 Then
                    getRegistro.Add(ado.Columns(i).ColumnName, Format(ado.fields(ado.Columns(i).ColumnName), "yyyy-MM-dd HH:mm:ss"))
                Else
                    getRegistro.Add(ado.Columns(i).ColumnName, Format(ado.fields(ado.Columns(i).ColumnName), "yyyy-MM-dd"))
                End If
            Else
                getRegistro.Add(ado.Columns(i).ColumnName, ado.valor(ado.Columns(i).ColumnName))
            End If
        Next

    End Function
    Function getFldType(ByVal fld) As String
        MsgBox("rutina con error", MsgBoxStyle.Critical)
        getFldType = ""
    End Function
    ''' <summary>
    ''' Returns the unit cost of a PLU for a 'yyyy-MM' period. With glb.costopromedio off, it is
    ''' getUltimoCosto at the period's month end. Formula PLUs add up their components' costs.
    ''' Otherwise the period's own inventario_final cost is used if present. If not, the previous
    ''' period's closing cost, or failing that oldCostoPromedio and detmov up to that month end, is
    ''' carried through this period's movements as a weighted average.
    ''' </summary>
    Function getCostoPromedio(ByVal sPLU As String, ByVal sPeriodo As String) As Double
        Dim t As New clsDataTable
        Dim tPadre As New clsDataTable
        Dim tF As New clsDataTable
        Dim nValor As Double
        Dim nCostoComponente As Double
        Dim nCostoMateriaPrima As Double
        Dim nPadre As Double
        Dim nCosto As Double
        Dim nCantidad As Double
        Dim nCostoInventario As Double
        Dim nCantidadInventario As Double
        Dim sPeriodoInventario As String
        Dim aMonto() As Double
        Dim aCantidad() As Double
        Dim i As Integer
        Dim nMes As Integer
        Dim nAnio As Integer
        Dim nAnterior As Double
        Dim dFecha As Date
        Dim nImporteAnt As Double, nImportetmp As Double
        Dim nCostoPromedioAnterior As Double
        Dim nCantidadAnterior As Double
        Dim nImporteAnterior As Double
        Dim nCantAnterior As Double
        Dim nSaldoImporte As Double
        Dim nSaldoCantidad As Double
        Dim nCostoTMP As Double
        Dim sp As String
        Dim nFinal As Integer
        Dim nValorTMP As Integer
        Dim nSuma As Double


        If Not glb.costopromedio Then
            ' The period text supplies the year (first 4 characters) and the month (characters 6
            ' and 7) for the month-end date.
            dFecha = mb.getFinalMes(DateSerial(mb.Valor(Left(sPeriodo, 4)), mb.Valor(Mid(sPeriodo, 6, 2)), 1))
            getCostoPromedio = getUltimoCosto(sPLU, dFecha, 0, nValor, nCosto, nCostoInventario)
            Exit Function
        End If

        nSuma = 0
        nCostoMateriaPrima = 0
        nCostoInventario = 0
        abrir(tF, "SELECT * from detfor WHERE PLU = " & mb.texto(sPLU), , True)

        If Not tF.eof Then
            Do While Not tF.eof
                ' A component is weighed either by percentage (Porcentaje / 100 times its cost) or
                ' by quantity (cantidad times its cost). Each component's cost comes from calling
                ' this function again.
                If mb.Valor(tF("Porcentaje")) <> 0 Then
                    nCostoComponente = getCostoPromedio(tF.Item("ENVPLU"), sPeriodo)
                    nCostoMateriaPrima = nCostoMateriaPrima + (tF("Porcentaje") * nCostoComponente) / 100
                Else
                    nCostoMateriaPrima = nCostoMateriaPrima + tF("cantidad") * getCostoPromedio(tF.Item("ENVPLU"), sPeriodo)
                End If
                tF.moveNext()
            Loop
            getCostoPromedio = nCostoMateriaPrima
            tF = Nothing
            Exit Function
        End If

        abrir(t, "select plu,sum(final_cantidad) as cantidad,max(final_costo) as promedio from inventario_final where periodo=" & mb.texto(sPeriodo) & " and inventario_final.plu=" & mb.texto(sPLU) & " group by inventario_final.plu")
        If Not t.eof Then
            nCostoInventario = t("promedio")
        Else
            ' Finds the previous period: January rolls back to December of the year before, so
            ' '2024-01' gives '2023-12' and '2024-05' gives '2024-04'.
            If Mid(sPeriodo, 6, 2) = "01" Then
                sp = mb.Valor(Left(sPeriodo, 4)) - 1 & "-12"
            Else
                sp = Left(sPeriodo, 4) & "-" & Format(mb.Valor(Mid(sPeriodo, 6, 2)) - 1, "00")
            End If
            abrir(t, "select plu,sum(final_cantidad) as cantidad,max(final_costo) as promedio from inventario_final where periodo=" & mb.texto(sp) & " and inventario_final.plu=" & mb.texto(sPLU) & " group by inventario_final.plu")
            If t.eof Then
                nAnio = mb.Valor(Left(sp, 4))
                nMes = mb.Valor(Mid(sp, 6, 2))
                dFecha = mb.getFinalMes(DateSerial(nAnio, nMes, 1))

                ' No closing exists for the previous period either. The cost then comes from the
                ' whole movement history up to that month end, and the quantity from detmov. A
                ' zero quantity also zeroes the cost.
                nCostoInventario = oldCostoPromedio(sPLU, dFecha, 0, 1, False)
                nCantidadInventario = executeScalar("select sum(if(movimiento='E',cantidad,-cantidad)) from detmov where plu=" & mb.texto(sPLU) & " and fecha<=" & mb.fecha(dFecha))
                nImporteAnt = nCostoInventario * nCantidadInventario
                If nCantidadInventario = 0 Then
                    nCostoInventario = 0
                End If
            Else
                nCostoInventario = t("promedio")
                nCantidadInventario = t("cantidad")
                nImporteAnt = nCantidadInventario * nCostoInventario
            End If
            ' A negative opening value starts the period at zero value and zero quantity.
            If nImporteAnt < 0 Then
                nImporteAnt = 0
                nCantidadInventario = 0
            End If
            ' Movements of the period are grouped by document type. Groups with ESCOMPRA='S' come
            ' first, then those whose maemov.PROMEDIO is 'S' ahead of the rest, so the average is
            ' updated before the other groups are valued at it.
            abrir(tPadre, "SELECT detmov.TIPODOC,maemov.PROMEDIO AS PROMEDIO,SUM(IF(detmov.MOVIMIENTO='E',detmov.CANTIDAD,-detmov.CANTIDAD)) AS CANTIDAD,SUM(IF(detmov.MOVIMIENTO='E',detmov.CANTIDAD,-detmov.CANTIDAD)*SICOSTO) AS MONTO from detmov INNER join maetdc USING(TIPODOC) INNER join maemov ON maetdc.MOVIMIENTO=maemov.MOVIMIENTO WHERE PLU = " & mb.texto(sPLU) & " AND left(FECHA,7) = " & mb.texto(sPeriodo) & " GROUP BY TIPODOC,maemov.PROMEDIO HAVING CANTIDAD<>0 ORDER BY IF(maemov.ESCOMPRA='S',0,1),maemov.PROMEDIO DESC", , True)

            nSaldoImporte = 0
            With tPadre
                Do While Not .eof
                    If "" & .Item("promedio") = "S" Then
                        nCantidad = mb.Valor(.Item("cantidad"))
                        nImportetmp = mb.Valor(.Item("Monto") / .Item("cantidad"))
                        nSaldoImporte = nImportetmp
                        If nCantidadInventario + nCantidad <> 0 Then
                            If nCantidad = 0 Then
                                nCostoInventario = ((nCostoInventario * nCantidadInventario) + IIf(.Item("movimiento") = "E", nImportetmp, -nImportetmp)) / nCantidadInventario
                            Else
                                ' Weighted average example: 10 units at 5, followed by a group of
                                ' 10 units with Monto 80 (80 / 10 = 8 each), gives (50 + 80) / 20
                                ' = 6.5.
                                nCostoInventario = ((nCostoInventario * nCantidadInventario) + (nImportetmp * nCantidad)) / (nCantidadInventario + nCantidad)
                            End If
                        Else
                            If nCantidad = 0 And nImportetmp <> 0 Then
                                nCostoInventario = IIf(.Item("movimiento") = "E", nImportetmp, -nImportetmp)
                            Else
                                nCostoInventario = 0
                            End If
                        End If
                    End If
                    ' Every group moves the running quantity and value, whether it averages or
                    ' not. The value is never allowed below zero.
                    nCantidadInventario = nCantidadInventario + mb.Valor(.Item("cantidad"))
                    nImporteAnt = nImporteAnt + (mb.Valor(.Item("cantidad")) * nCostoInventario)
                    If nImporteAnt < 0 Then
                        nImporteAnt = 0
                    End If
                    .moveNext()
                Loop
            End With
        End If
        ' Settles the result. A zero cost falls back to the sicosto of the PLU's contenido-1 unit
        ' in detuni, or to costo divided by 1 + glb.iva / 100, so costo 112 with iva 12 gives 100.
        ' Without such a unit, a detuni row for unit 1 is inserted and the loop tries again. This
        ' happens only when unit 1 is the lowest maeuni unit with contenido 1; otherwise a message
        ' is shown and 0 stays.
        Do
            getCostoPromedio = nCostoInventario
            If nCostoInventario = 0 Then
                ' Units with contenido 0 or NULL are set to 1 first, so the contenido = 1 lookup
                ' finds them.
                If executeNonQuery("update maeuni set contenido=1 where contenido=0 or contenido is null") Then
                End If
                abrir(t, "SELECT SICOSTO,COSTO from detuni INNER join maeuni USING(UNIDAD) WHERE maeuni.CONTENIDO = 1 AND PLU = " & mb.texto(sPLU), , True)
                If Not t.eof Then
                    nImporteAnt = mb.Valor(t("sicosto"))
                    If nImporteAnt = 0 Then
                        nImporteAnt = (mb.Valor(t("costo")) / (1.0 + glb.iva / 100))
                    End If
                    getCostoPromedio = nImporteAnt
                    Exit Do
                End If
                abrir(t, "select unidad from maeuni where contenido=1 order by unidad", , True)
                If t.eof OrElse t("unidad") <> 1 Then
                    MsgBox("El plu (" & sPLU & "), no existe en el DETUNI con contenido 1. Repórtelo inmediatamante", MsgBoxStyle.Critical)
                    Exit Do
                End If
                If Not executeNonQuery("insert into detuni set plu=" & mb.texto(sPLU) & ",unidad=1") Then
                    Exit Do
                End If
            Else
                ' A negative average is replaced by the unit cost of the last averaging group
                ' read. If that is negative too, a message is shown and the negative value is
                ' still returned.
                If nCostoInventario < 0 Then
                    nCostoInventario = nSaldoImporte
                    getCostoPromedio = nCostoInventario
                    If nCostoInventario < 0 Then
                        MsgBox("El plu (" & sPLU & "), ha generado un costo promedio negativo. Repórtelo inmediatamante", MsgBoxStyle.Critical)
                    End If
                End If
                Exit Do
            End If
        Loop
        tPadre = Nothing
        t = Nothing
        tF = Nothing
    End Function
    ''' <summary>
    ''' Returns the cost of the latest movement of a PLU whose maemov.PROMEDIO is 'S', on or before
    ''' dFecha; gross cost and discount come back through the ByRef arguments. Formula PLUs sum
    ''' their components, by cantidad when it is set and by Porcentaje otherwise; the ByRef values
    ''' are then those left by the last component. When no movement gives a cost, the PLU's
    ''' contenido-1 unit in detuni is used instead.
    ''' </summary>
    Function getUltimoCosto(ByVal sPLU As String, ByVal dFecha As Date, ByVal nTienda As Double, ByRef nBruto As Double, ByRef nDescuento As Double, ByRef nCosto As Double) As Double
        Dim tF As New clsDataTable
        Dim t As New clsDataTable
        Dim nValor As Double

        abrir(tF, "SELECT * from detfor WHERE PLU = " & mb.texto(sPLU))
        Dim nImporteTmp As Double
        Dim nCostoCompra As Double
        Dim nCostoTMP As Double = 0
        If Not tF.eof Then
            Do While Not tF.eof
                If mb.Valor(tF("cantidad")) <> 0 Then
                    nCostoTMP = nCostoTMP + (tF("cantidad") * getUltimoCosto(tF.Item("ENVPLU"), dFecha, nTienda, nBruto, nDescuento, nCosto))
                Else
                    nImporteTmp = getUltimoCosto(tF.Item("ENVPLU"), dFecha, nTienda, nBruto, nDescuento, nCosto)
                    nCostoTMP = nCostoTMP + ((tF("Porcentaje") * nImporteTmp) / 100)
                End If
                tF.moveNext()
            Loop
            getUltimoCosto = nCostoTMP
            tF = Nothing
            Exit Function
        End If
        abrir(t, "SELECT detmov.ID,detmov.FECHA,detmov.TIPODOC,detmov.DOCUMENTO,maemov.PROMEDIO AS PROMEDIO,IF(detmov.MOVIMIENTO='E',detmov.CANTIDAD,-detmov.CANTIDAD) AS CANTIDAD,detmov.COSTO,detmov.SICOSTO,detmov.SICOSTOUE,detmov.COSTOBRUTO,detmov.COSTODESC from detmov INNER join maetdc USING(TIPODOC) INNER join maemov ON maetdc.MOVIMIENTO=maemov.MOVIMIENTO WHERE detmov.CANTIDAD <> 0 AND maemov.PROMEDIO = 'S' AND PLU = " & mb.texto(sPLU) & " AND FECHA <= " & mb.fecha(dFecha) & " ORDER BY detmov.FECHA DESC LIMIT 1", , True)
        nBruto = 0
        nDescuento = 0
        With t
            If Not .eof Then
                nCosto = mb.Valor(.Item("costo"))
                ' sicosto is used only when both sicosto and sicostoue are non-zero. Otherwise
                ' costo is divided by 1 + glb.iva / 100.
                If .Item("sicostoue") = 0 Or .Item("sicosto") = 0 Then
                    nImporteTmp = (mb.Valor(.Item("costo")) / (1.0 + glb.iva / 100))
                Else
                    nImporteTmp = mb.Valor(.Item("sicosto"))
                End If
                nBruto = mb.Valor(.Item("costobruto"))
                nDescuento = mb.Valor(.Item("costodesc"))
                ' costodesc is applied as a fraction of the gross cost: costobruto 100 with
                ' costodesc 0.1 gives 90.
                If nDescuento <> 0 Then
                    nImporteTmp = nBruto * (1 - nDescuento)
                End If
                ' Gross falls back to the net cost. Without a discount, it is set to costo
                ' whenever the two differ.
                If nBruto = 0 Then
                    nBruto = nImporteTmp
                End If
                If nDescuento = 0 And nBruto <> nCosto Then
                    nBruto = nCosto
                End If
            End If
        End With
        getUltimoCosto = nImporteTmp
        ' The fallback chain on the detuni row is sicosto, then costo over 1 + iva/100, then
        ' costobruto likewise. When glb.costopromedio is set, getCostoPromedio for the date's
        ' period follows, with the same costo and costobruto fallbacks after it. getCostoPromedio
        ' reaches this function only when glb.costopromedio is off, so the two do not cycle
        ' through these branches. No detuni row leaves 0.
        If nImporteTmp = 0 Then
            abrir(t, "SELECT * from detuni INNER join maeuni USING(UNIDAD) WHERE maeuni.CONTENIDO = 1 AND PLU = " & mb.texto(sPLU))


            If Not t.eof Then
                nCosto = mb.Valor(t("costo"))
                nImporteTmp = mb.Valor(t("sicosto"))
                If nImporteTmp = 0 Then
                    nImporteTmp = (mb.Valor(t("costo")) / (1.0 + glb.iva / 100))
                End If
                If nImporteTmp = 0 Then
                    nCosto = mb.Valor(t("costobruto"))
                    nImporteTmp = mb.Valor(t("costobruto")) / (1.0 + glb.iva / 100)
                End If
                If nImporteTmp = 0 And glb.costopromedio Then
                    nImporteTmp = getCostoPromedio(sPLU, mb.getPeriodo(dFecha))
                    nCosto = nImporteTmp * (1.0 + glb.iva / 100)
                    If nImporteTmp = 0 Then
                        nImporteTmp = (mb.Valor(t("costo")) / (1.0 + glb.iva / 100))
                    End If

                    If nImporteTmp = 0 Then
                        nCosto = mb.Valor(t("costobruto"))
                        nImporteTmp = (mb.Valor(t("costobruto")) / (1.0 + glb.iva / 100))
                    End If

                End If

                getUltimoCosto = nImporteTmp
            Else

            End If
        Else
            If nImporteTmp < 0 Then
                MsgBox("El plu (" & sPLU & "), ha generado un ultimo costo negativo. Repórtelo inmediatamante", MsgBoxStyle.Critical)
            End If
        End If
        t = Nothing
        tF = Nothing
    End Function
    ''' <summary>
    ''' Computes a weighted average over the whole detmov history of a PLU up to dFecha. It also
    ''' keeps running quantity and value per tienda in detmov.SALDO and SALDO_VALOR. With
    ''' iCalculaCosto 0 or glb.costopromedio off, it returns getUltimoCosto instead. Formula PLUs
    ''' use their components' getCostoPromedio for dFecha's period. With bActualiza, each row's
    ''' PROMEDIO is rewritten with the average in force after that row.
    ''' </summary>
    Function oldCostoPromedio(ByVal sPLU As String, ByVal dFecha As Date, ByVal nTienda As Double, ByVal iCalculaCosto As Integer, ByVal bActualiza As Boolean) As Double

        Dim t As New clsDataTable
        Dim tPadre As New clsDataTable
        Dim tF As New clsDataTable
        Dim nValor As Double
        Dim nCostoComponente As Double
        Dim nCostoMateriaPrima As Double, nFechaAnt As Date
        Dim nTienTMP As Integer, nExisTMP As Double, nExisAcumulado As Double
        Dim nPadre As Double, nCantidadPadre As Double, nImportePadre As Double
        Dim nCosto As Double, nCantidad As Double, nCostoInventario As Double, nCantidadInventario As Double
        Dim sPeriodo As String
        Dim aSaldo() As Double
        Dim aSaldoValor() As Double
        Dim i As Integer
        Dim nMes As Integer
        Dim nAnio As Integer
        Dim nAnterior As Double
        Dim dFecha2 As Date
        Dim nImporteAnt As Double, nImportetmp As Double
        Dim nCostoPromedioAnterior As Double
        Dim nCantidadAnterior As Double
        Dim nImporteAnterior As Double
        Dim nCantAnterior As Double
        Dim nSaldoImporte As Double
        Dim nSaldoCantidad As Double
        Dim nFinal As Integer
        Dim nValorTMP As Integer
        Dim nSuma As Double

        If iCalculaCosto = 0 Or Not glb.costopromedio Then
            oldCostoPromedio = getUltimoCosto(sPLU, dFecha, nTienda, nValor, nCosto, nCostoInventario)

            Exit Function
        End If


        nSuma = 0
        nCostoMateriaPrima = 0
        nCostoInventario = 0
        abrir(tF, "SELECT * from detfor WHERE PLU = " & mb.texto(sPLU))

        If Not tF.eof Then
            Do While Not tF.eof
                If mb.Valor(tF("Porcentaje")) <> 0 Then
                    nCostoComponente = getCostoPromedio(tF.Item("ENVPLU"), mb.getPeriodo(dFecha))
                    nCostoMateriaPrima = nCostoMateriaPrima + (tF("Porcentaje") * nCostoComponente) / 100
                Else
                    nCostoMateriaPrima = nCostoMateriaPrima + tF("cantidad") * getCostoPromedio(tF.Item("ENVPLU"), mb.getPeriodo(dFecha))
                End If
                tF.moveNext()
            Loop
            oldCostoPromedio = nCostoMateriaPrima
            Exit Function
        End If
        dFecha2 = DateSerial(1900, 1, 1)
        ' Rows come in date order, then by movement within a date, with ESCOMPRA='S' first. The
        ' average at each row therefore includes every earlier movement.
        abrir(t, "SELECT detmov.PROMEDIO AS CPROMEDIO,detmov.SALDO_VALOR,detmov.TIENDA,detmov.SALDO,detmov.ID,detmov.FECHA,detmov.TIPODOC,detmov.DOCUMENTO,maemov.PROMEDIO AS PROMEDIO,IF(detmov.MOVIMIENTO='E',detmov.CANTIDAD,-detmov.CANTIDAD) AS CANTIDAD,IF(detmov.MOVIMIENTO='E',detmov.CANTIDADUE,-detmov.CANTIDADUE) AS CANTIDADUE,detmov.COSTO,detmov.SICOSTO,detmov.SICOSTOUE,detmov.MOVIMIENTO from detmov INNER join maetdc USING(TIPODOC) INNER join maemov ON maetdc.MOVIMIENTO=maemov.MOVIMIENTO WHERE PLU = " & mb.texto(sPLU) & " AND FECHA>= " & mb.fecha(dFecha2) & " AND FECHA <= " & mb.fecha(dFecha) & " ORDER BY detmov.FECHA,detmov.MOVIMIENTO,IF(maemov.ESCOMPRA='S',0,1),maemov.PROMEDIO DESC", , True)

        nSaldoImporte = 0
        ' The arrays are indexed by tienda number. ReDim(n) gives indexes 0 to n, so the highest
        ' maetie tienda fits.
        nFinal = executeScalar("select max(tienda) from maetie")
        ReDim aSaldo(nFinal)
        ReDim aSaldoValor(nFinal)
        For i = 1 To nFinal
            aSaldo(i) = 0
            aSaldoValor(i) = 0
        Next
        With t
            Do While Not t.eof
                ' A tipodoc 1 row with non-zero sicosto, whose movement has PROMEDIO 'S', sets the
                ' cost to that sicosto outright instead of blending it in.
                If t.Item("TipoDoc") = 1 And Not t.Item("sicosto") = 0 And "" & t.Item("promedio") = "S" Then
                    nCostoInventario = t.Item("sicosto")
                    nCantidadInventario = nCantidadInventario + mb.Valor(t("cantidad"))
                    nImporteAnt = nCantidadInventario * nCostoInventario
                Else
                    If "" & t.Item("promedio") = "S" Then
                        nCantidad = mb.Valor(t.Item("cantidad"))
                        If t.Item("sicostoue") = 0 Or t.Item("sicosto") = 0 Then
                            nImportetmp = (mb.Valor(t("costo")) / (1.0 + glb.iva / 100))
                        Else
                            nImportetmp = mb.Valor(t.Item("sicosto"))
                        End If
                        If nCantidadInventario + nCantidad <> 0 Then
                            If nCantidad = 0 Then
                                nCostoInventario = ((nCostoInventario * nCantidadInventario) + IIf(t("movimiento") = "E", nImportetmp, -nImportetmp)) / nCantidadInventario
                            Else
                                ' Blending only happens while the resulting quantity stays
                                ' positive. Otherwise a positive line cost replaces the average.
                                If nCantidadInventario + nCantidad > 0 Then
                                    nCostoInventario = ((nCostoInventario * nCantidadInventario) + (nImportetmp * nCantidad)) / (nCantidadInventario + nCantidad)
                                Else
                                    If nImportetmp > 0 Then
                                        nCostoInventario = nImportetmp
                                    End If
                                End If
                            End If
                        Else
                            If nCantidad = 0 And nImportetmp <> 0 Then
                                nCostoInventario = nImportetmp
                            End If
                        End If
                    End If
                    nCantidadInventario = nCantidadInventario + mb.Valor(t("cantidad"))
                    ' When the running quantity drops to zero or below, quantity and value restart
                    ' from zero.
                    If nCantidadInventario > 0 Then
                        nImporteAnt = nImporteAnt + (mb.Valor(t("cantidad")) * nCostoInventario)
                    Else
                        nImporteAnt = 0
                        nCantidadInventario = 0
                    End If
                End If
                aSaldo(t.Item("Tienda")) = aSaldo(t.Item("Tienda")) + t.Item("cantidad")
                nImportetmp = Math.Round(aSaldoValor(t.Item("Tienda")) + (t("cantidad") * nCostoInventario), 4)
                If aSaldo(t.Item("Tienda")) = 0 And nImportetmp <> 0 Then
                    nValor = -(aSaldoValor(t.Item("Tienda")) / mb.Valor(t("cantidad")))
                    nImportetmp = Math.Round(aSaldoValor(t.Item("Tienda")) + (mb.Valor(t("cantidad")) * nValor), 2)
                    If nImportetmp < 0 Then
                        nImportetmp = 0
                    End If
                    If nImportetmp <> 0 Then
                        System.Diagnostics.Debug.Assert(False)
                    End If
                End If
                If bActualiza Then
                    If executeNonQuery("update detmov SET PROMEDIO = " & nCostoInventario & " WHERE ID = " & t("id")) Then
                    End If
                    aSaldoValor(t.Item("Tienda")) = 0
                Else
                    aSaldoValor(t.Item("Tienda")) = aSaldo(t.Item("Tienda")) * nCostoInventario
                    If aSaldoValor(t.Item("Tienda")) < 0 Then
                        aSaldoValor(t.Item("Tienda")) = 0
                    End If
                End If
                ' SALDO and SALDO_VALOR are written only when they differ from the stored values,
                ' with the value compared at 8 decimals.
                If t("saldo") <> aSaldo(t.Item("Tienda")) Or Math.Round(mb.Valor(t.Item("saldo_valor")), 8) <> Math.Round(aSaldoValor(t.Item("Tienda")), 8) Then
                    If executeNonQuery("update detmov SET SALDO=" & aSaldo(t.Item("Tienda")) & ",SALDO_VALOR=" & aSaldoValor(t.Item("Tienda")) & " WHERE ID=" & t("id")) Then
                    End If
                End If
                If bActualiza Then
                    If executeNonQuery("update detmov SET PROMEDIO = " & nCostoInventario & " WHERE ID = " & t("id")) Then
                    End If
                End If

                nAnterior = nCostoInventario
                t.moveNext()
            Loop
        End With

        If nCostoInventario < 0 Then
            Debug.Assert(False)
        End If
        oldCostoPromedio = nCostoInventario
        ' A zero average falls back to the contenido-1 unit's sicosto, or to costo over 1 +
        ' iva/100. Without such a unit, a message is shown instead.
        If nCostoInventario = 0 Then
            abrir(t, "SELECT SICOSTO,COSTO from detuni INNER join maeuni USING(UNIDAD) WHERE maeuni.CONTENIDO = 1 AND PLU = " & mb.texto(sPLU), , True)
            If Not t.eof Then
                nImportetmp = mb.Valor(t("sicosto"))
                If nImportetmp = 0 Then
                    nImportetmp = (mb.Valor(t("costo")) / (1.0 + glb.iva / 100))
                End If
                oldCostoPromedio = nImportetmp
            Else
                MsgBox("El plu (" & sPLU & "), no existe en el DETUNI con contenido 1. Repórtelo inmediatamante", MsgBoxStyle.Critical)
            End If
        Else
            If nCostoInventario < 0 Then
                Debug.Assert(False)
            End If
        End If
        If nTienda = 0 Then
            abrir(t, "SELECT * from maetie ORDER BY TIENDA")
        Else
            abrir(t, "SELECT * from maetie WHERE TIENDA = " & nTienda & " ORDER BY TIENDA")
        End If
        t = Nothing
        tF = Nothing
        tPadre = Nothing
    End Function
    ''' <summary>
    ''' Looks a table up in its database's SHOW TABLES list, comparing names without regard to case.
    ''' 'conta.transacciones' searches database conta for transacciones. A name without a dot
    ''' searches the connection's own base.
    ''' </summary>
    Function tablaExiste(ByVal sTabla As String) As Boolean
        Dim t As New clsDataTable
        Dim db As String

        t = New clsDataTable
        If InStr(sTabla, ".") = 0 Then
            db = base
        Else
            db = Left(sTabla, InStr(sTabla, ".") - 1)
            sTabla = Mid(sTabla, InStr(sTabla, ".") + 1)

        End If
        t = tabla("SHOW TABLES from `" & db & "`")

        Do While Not t.eof
            If UCase(t.fields(0).ToString) = UCase(sTabla) Then
                Exit Do
            End If
            t.moveNext()
        Loop
        If t.eof Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Inserts or updates one row from pairs passed as field, value, field, value. An empty sWhere
    ''' reads no rows, so it always inserts. The SELECT also supplies each field's type. When a row
    ''' matches and bUnico is set, sMsgError is shown and False returned with nothing written;
    ''' otherwise the matching rows are updated. True means a write was attempted.
    ''' </summary>
    Function ReplaceRegistro(ByVal sTabla As String, ByVal sWhere As String, ByVal bUnico As Boolean, ByVal sMsgError As String, ByVal ParamArray aCampos() As String) As Boolean
        Dim ado As New clsDataTable
        Dim dFecha As Date
        Dim i As Integer

        ReplaceRegistro = False
        If sWhere = "" Then
            abrir(ado, "SELECT * from " & sTabla & " LIMIT 0")

        Else
            abrir(ado, "SELECT * from " & sTabla & " WHERE " & sWhere)
        End If
        Dim sCampo As String
        Dim sValor As String, sCampos As String
        sCampos = ""
        sValor = ""
        Dim oValor As Object
        For i = 0 To UBound(aCampos) Step 2
            sCampo = aCampos(i)
            oValor = aCampos(i + 1)
            If ado.eof Then
                If getTipoCampo(ado, sCampo) = "Numérico" Then
                    mb.SetVariable(sCampo, oValor, "N", sCampos, sValor)
                ElseIf getTipoCampo(ado, sCampo) = "Fecha" Then
                    mb.SetVariable(sCampo, oValor, "F", sCampos, sValor)
                Else
                    mb.SetVariable(sCampo, oValor, "C", sCampos, sValor)
                End If
            Else
                If bUnico Then
                    MsgBox(sMsgError)
                    Exit Function
                End If
                ' In the update list, the first numeric or date field is written unqualified and
                ' later ones as table.field; character fields always carry the table. With
                ' precio=5 followed by nombre on table maeplu, this builds
                ' 'precio=5,maeplu.nombre=' followed by the quoted text.
                If getTipoCampo(ado, sCampo) = "Numérico" Then
                    If sCampos = "" Then
                        sCampos = sCampo & "=" & oValor
                    Else
                        sCampos = sCampos & "," & sTabla & "." & sCampo & "=" & oValor
                    End If
                ElseIf getTipoCampo(ado, sCampo) = "Fecha" Then
                    ' A NULL date is left out of the update.
                    If IsDBNull(oValor) Then
                    Else
                        dFecha = CDate(oValor)
                        If sCampos = "" Then
                            sCampos = sCampo & "=" & mb.fecha(dFecha)
                        Else
                            sCampos = sCampos & "," & sTabla & "." & sCampo & "=" & mb.fecha(dFecha)
                        End If
                    End If
                Else
                    If sCampos = "" Then
                        sCampos = sTabla & "." & sCampo & "=" & mb.SQLTexto(oValor)
                    Else
                        sCampos = sCampos & "," & sTabla & "." & sCampo & "=" & mb.SQLTexto(oValor)
                    End If
                End If
            End If
        Next
        If ado.eof Then
            If executeNonQuery("INSERT into " & sTabla & " (" & sCampos & ") VALUES(" & sValor & ")") Then
            End If
        Else
            If executeNonQuery("update " & sTabla & " SET " & sCampos & " WHERE " & sWhere) Then
            End If
        End If
        ado = Nothing
        ReplaceRegistro = True
    End Function
    ''' <summary>
    ''' Makes sure a table has a unique AUTO_INCREMENT BIGINT column named ID. The column is first
    ''' added as a plain NOT NULL column with an ordinary index, because MySQL accepts
    ''' AUTO_INCREMENT only on an indexed column. The index is then swapped for a unique one. Names
    ''' containing a dot are not wrapped in backticks in the SHOW statements, since a backtick pair
    ''' would make db.table a single name.
    ''' </summary>
    Function crearID(ByVal sTabla As String) As Boolean

        Dim t As New clsDataTable
        Dim pro As clsProgreso

        Do
            pro = New clsProgreso
            If InStr(sTabla, ".") = 0 Then
                abrir(t, "SHOW FIELDS from `" & sTabla & "` LIKE 'ID'")
            Else
                abrir(t, "SHOW FIELDS from " & sTabla & " LIKE 'ID'")
            End If
            If t.eof Then
                If executeNonQuery("ALTER TABLE `" & sTabla & "` ADD `ID` BIGINT UNSIGNED NOT NULL FIRST") Then
                End If
                If executeNonQuery("ALTER TABLE `" & sTabla & "` ADD INDEX ID (ID)") Then
                End If
                If executeNonQuery("ALTER TABLE `" & sTabla & "` CHANGE `ID` `ID` BIGINT(20) UNSIGNED NOT NULL AUTO_INCREMENT") Then
                End If
                If executeNonQuery("ALTER TABLE `" & sTabla & "` DROP INDEX ID, ADD UNIQUE ID (ID)") Then
                End If
            End If
            If InStr(sTabla, ".") = 0 Then
                abrir(t, "SHOW KEYS from `" & sTabla & "` WHERE Column_name='ID'")
            Else
                abrir(t, "SHOW KEYS from " & sTabla & " WHERE Column_name='ID'")
            End If


            If t.eof Then
                If executeNonQuery("ALTER TABLE " & sTabla & " ADD INDEX ID (ID)") Then
                End If
                If executeNonQuery("ALTER TABLE " & sTabla & " CHANGE `ID` `ID` BIGINT(20) UNSIGNED NOT NULL AUTO_INCREMENT") Then
                End If
                If executeNonQuery("ALTER TABLE " & sTabla & " DROP INDEX ID, ADD UNIQUE ID (ID)") Then
                End If
                Exit Do
            Else
                ' An ID that is only a non-unique key is dropped when the user agrees, and the
                ' loop then builds it again as a unique auto-increment column. Declining leaves it
                ' as it is.
                If t.Item("Non_unique") = 1 Then
                    If MsgBox("La tabla (" & sTabla & "), tiene un campo ID que no es llave única. ¿Desea volverla única (esto puede tomar algunos minutos dependiendo del número de registros)?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                        If executeNonQuery("ALTER TABLE " & sTabla & " DROP `ID`") Then

                        End If
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            End If
        Loop
        ' Final check: an ID lacking the auto_increment extra is changed to have it. A missing ID
        ' only produces a message. The result is True either way.
        abrir(t, "SHOW FIELDS from " & sTabla & " LIKE 'ID'")
        If t.eof Then
            MsgBox("No se pudo crear ID en la tabla " & sTabla, MsgBoxStyle.Critical)
        Else
            If UCase(t.Item("extra")) <> "AUTO_INCREMENT" Then
                If executeNonQuery("ALTER TABLE " & sTabla & " CHANGE `ID` `ID` BIGINT(20) UNSIGNED NOT NULL AUTO_INCREMENT") Then

                End If
            End If
        End If
        t = Nothing
        Return True

    End Function
    ''' <summary>
    ''' Returns the type label of a column from getTipo. A column the table lacks shows a message
    ''' naming ado.source and returns an empty string.
    ''' </summary>
    Function getTipoCampo(ByVal ado As clsDataTable, ByVal sCampo As String) As String
        If ado.Columns.Contains(sCampo) Then
            Return getTipo(ado.Columns(sCampo).DataType)
        End If
        MsgBox("Campo (" & sCampo & "), no existe en " & ado.source, MsgBoxStyle.Critical)
        getTipoCampo = ""
    End Function
    ''' <summary>
    ''' True only for a host name with a parametros_tienda row where usa_impresora_windows='N'. For
    ''' such a host, it is True when no printer is installed at all, or when imprime_slip is 'S'.
    ''' </summary>
    Function slip() As Boolean
        Dim t As New clsDataTable
        slip = False
        abrir(t, "select imprime_slip from parametros_tienda where usa_impresora_windows='N' and computadora=" & mb.texto(apl.pcHostName), , True)
        If Not t.eof Then
            If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
                slip = True
            Else
                If t("imprime_slip") = "S" Then
                    slip = True
                End If
            End If
        End If
        t = Nothing
    End Function
    Function slipLxP() As Integer
        Return 60
    End Function

    ''' <summary>
    ''' The central server's database, named by glb.odbccentral, on a copy of this connection.
    ''' </summary>
    Function bodega() As conexion
        ' MemberwiseClone makes a shallow copy, so the copy shares glb, apl, usr and the other
        ' objects with this instance. Only its own server, base, port, user and password are
        ' replaced. Each call builds a new copy and reads glb.odbccentral again.
        bodega = MemberwiseClone()
        bodega.servidor = mb.getODBC("SERVER", glb.odbccentral) : bodega.base = mb.getODBC("DATABASE", glb.odbccentral) : bodega.puerto = mb.getODBC("PORT", glb.odbccentral)
        bodega.usuario = mb.getODBC("UID", glb.odbccentral) : bodega.clave = mb.getODBC("PWD", glb.odbccentral)
    End Function
    ''' <summary>
    ''' Runs a scalar query on the central server under the same rules as executeScalar: an error
    ''' box and 0 on failure.
    ''' </summary>
    Function bodegaExecuteScalar(ByVal sSQL As String) As Double
        Return bodega().executeScalar(sSQL)
    End Function
    Function bodegaExisteTabla(ByVal sTabla As String) As Boolean
        Return bodega().tablaExiste(sTabla)
    End Function
    ''' <summary>
    ''' Picks a value from a query's rows. LIMIT 2 is enough to tell none, one or several rows
    ''' apart, so sSQL must not end with its own LIMIT. No row gives '' for tipo 'C' and 0
    ''' otherwise. One row returns its first column with no dialog. Several rows open frmInputCombo
    ''' on the full query, and the chosen code comes back as text for 'C' and 'F', or through
    ''' mb.Valor otherwise.
    ''' </summary>
    Function getCombo(ByVal sPrompt As String, ByVal sTitulo As String, ByVal sSQL As String, ByVal sDescripcion As String, Optional ByVal sTipo As String = "N") As String
        Dim t As clsDataTable
        Dim s As String
        Dim f As frmInputCombo

        t = New clsDataTable
        abrir(t, sSQL & " LIMIT 2", , True)
        If t.recordCount = 0 Then
            If sTipo = "C" Then
                getCombo = ""
            Else
                getCombo = 0
            End If
        ElseIf t.recordCount = 1 Then
            getCombo = t.fields(0).ToString
        Else
            getCombo = 0
            f = New frmInputCombo
            With f
                .lblPrompt.Text = sPrompt
                .Text = sTitulo
                .cbo.sql = sSQL
                .cbo.conexion = Me
                .cbo.lblCodigo.Text = "Codigo"
                .cbo.lblDescripcion.Text = sDescripcion
                .StartPosition = FormStartPosition.CenterScreen
                .ShowDialog()
                If sTipo = "C" Then
                    getCombo = .getCodigo
                ElseIf sTipo = "F" Then
                    getCombo = .getCodigo
                Else
                    getCombo = mb.Valor(.getCodigo)
                End If
                .Close()
            End With
            f = Nothing
        End If
        t = Nothing
    End Function
    ''' <summary>
    ''' With glb.consignacion_validar off, every combination passes. Otherwise a PLU for which
    ''' esConsignacion is True is accepted only in a tienda for which consignacionEsBodega is True,
    ''' and any other PLU only in a tienda for which it is False. sError holds the reason when the
    ''' result is False.
    ''' </summary>
    Function consignacionValidar(ByVal nTienda As Double, ByVal sPLU As String, ByRef sError As String) As Boolean
        sError = ""
        consignacionValidar = False
        If Not glb.consignacion_validar Then
            consignacionValidar = True
            Exit Function
        End If
        If esConsignacion(sPLU) Then
            If consignacionEsBodega(nTienda) Then
                Return True
            Else
                sError = "Un producto a consignación solo puede ingresarse en una bodega de consignación"
                Return False
            End If
        Else
            If consignacionEsBodega(nTienda) Then
                sError = "Un producto sin consignación no se puede ingresar en una bodega de consignación"
                Return False
            Else
                Return True
            End If
        End If
    End Function
    Function esConsignacion(ByVal sPLU As String) As Boolean
        ' True only when maeplu.consigna is exactly 'S'.
        If executeString("SELECT consigna from maeplu WHERE PLU=" & mb.texto(sPLU)) = "S" Then
            Return True
        End If
        Return False
    End Function
    Function consignacionEsBodega(ByVal nTienda As Double) As Boolean
        ' A tienda counts when some maetie row names it in bodega_consignacion.
        If executeScalar("select count(*) from maetie where bodega_consignacion=" & nTienda) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Maps a column's .NET type name to the labels the rest of the class compares against. The
    ''' names listed are double, int64, int32, string, date, datetime, blob and boolean. Any other,
    ''' such as Decimal or Int16, shows a message and returns an empty string. getRegistro then
    ''' treats such a column like text, and gridCatalogoAdd gives it no formato or tipo.
    ''' </summary>
    Function getTipo(ByVal sTipo As Type) As String
        Select Case sTipo.Name.ToLower
            Case "double", "int64", "int32"
                getTipo = "Numérico"
            Case "string"
                getTipo = "Caracter"
            Case "date", "datetime"
                getTipo = "Fecha"
            Case "blob"
                getTipo = "Blob"
            Case "boolean"
                getTipo = "Binario"
            Case Else
                getTipo = ""
                MsgBox("Tipo " & sTipo.Name & ", inesperado")
        End Select
    End Function
    ''' <summary>
    ''' Builds ODBC connection text from the same fields, with the driver inside braces. A missing
    ''' server, base or user shows a message and returns an empty string. With driver D and port
    ''' 3306, the text begins 'DRIVER={D};PORT=3306;SERVER='.
    ''' </summary>
    Function makeODBC() As String
        makeODBC = ""
        If sServidor = "" Then
            MsgBox("Servidor no definido", MsgBoxStyle.Critical)
            Exit Function
        End If
        If sBase = "" Then
            MsgBox("Base no definida", MsgBoxStyle.Critical)
            Exit Function
        End If
        If sUsuario = "" Then
            MsgBox("Usuario no definido", MsgBoxStyle.Critical)
            Exit Function
        End If
        If sPuerto = 0 Then
            sPuerto = 3306
        End If

        makeODBC = "DRIVER={" & sDriver & "};PORT=" & sPuerto & ";SERVER=" & sServidor & ";DATABASE=" & sBase & ";UID=" & sUsuario & ";PWD=" & sClave & "; OPTION=3"
    End Function
    ''' <summary>
    ''' Fills a combo with the first column of each row and returns the longest text length in
    ''' lMaxLen. With sCampo and sDefault, it selects the item whose row holds sDefault in sCampo.
    ''' With sDefault alone, it selects the item equal to it, ignoring case. With neither, it
    ''' selects the first item. When a requested default is not found, nothing is selected.
    ''' </summary>
    Sub llenarCbo(ByVal cbo As System.Windows.Forms.ComboBox, ByVal sSQL As String, Optional ByVal sCampo As String = "", Optional ByVal sDefault As String = "", Optional ByRef lMaxLen As Integer = 0)
        Dim t As New clsDataTable
        Dim n As Integer
        Dim sSeleccionado As String
        Dim i As Integer
        sSeleccionado = ""
        abrir(t, sSQL, , True)
        If sDefault = "" Then
            n = 0
        Else
            n = -1
        End If
        lMaxLen = 0
        With t
            cbo.Items.Clear()
            Do While Not .eof
                If sCampo <> "" And sDefault <> "" Then
                    If .fields(sCampo) = sDefault Then
                        sSeleccionado = .fields(0)
                    End If
                End If
                If .fields(0).ToString.Length > lMaxLen Then
                    lMaxLen = .fields(0).ToString.Length
                End If
                cbo.Items.Add("" & .fields(0).ToString)
                .moveNext()
            Loop
            If sCampo <> "" Then
                For i = 0 To cbo.Items.Count - 1
                    If UCase(sSeleccionado) = UCase(cbo.Items(i)) Then
                        cbo.SelectedIndex = i
                        Exit For
                    End If
                Next
            Else
                If sDefault <> "" And cbo.Items.Count > 0 Then
                    For i = 0 To cbo.Items.Count - 1
                        If UCase(sDefault) = UCase(cbo.Items(i)) Then
                            cbo.SelectedIndex = i
                            Exit For
                        End If
                    Next
                ElseIf cbo.Items.Count > 0 Then
                    cbo.SelectedIndex = 0
                End If
            End If
        End With
        t = Nothing
    End Sub
    ''' <summary>
    ''' Opens frmConexiones for a settings file and table. With exactly one connection and
    ''' bAdministrar False, the form's Ok is returned without showing the form; otherwise the dialog
    ''' is shown first.
    ''' </summary>
    Function getConexion(ByVal sArchivoODBC As String, ByVal sTabla As String, ByVal bAdministrar As Boolean) As Boolean

        Dim f As New frmConexiones(Me)
        With f
            .Text = "Parámetros de Conexión..." & apl.exeName
            .tabla = sTabla
            .ODBCFile = sArchivoODBC
            If .cuenta = 1 And Not bAdministrar Then
                getConexion = .Ok
            Else
                .ShowDialog()
                getConexion = .Ok
            End If
            .Close()
        End With
        f = Nothing
    End Function
    ''' <summary>
    ''' Brings a table or view in line with a CREATE statement. For a view, CREATE becomes CREATE OR
    ''' REPLACE (matched without regard to case), so running the statement again replaces the view
    ''' rather than failing. An existing table is altered by tablaSincronizar against its current
    ''' shape from showCreateTable; a missing one is created. A statement with no recognisable table
    ''' name does nothing and returns True.
    ''' </summary>
    Function tablaCrear(ByVal sSQL As String) As Boolean
        Dim sTabla As String
        If InStr(UCase(sSQL), " VIEW ") <> 0 Then
            sTabla = getTabla(sSQL)
            If InStr(UCase(sSQL), "OR REPLACE") = 0 Then
                sSQL = Replace(sSQL, "CREATE ", "CREATE OR REPLACE ", , , CompareMethod.Text)
            End If
            If Not executeNonQuery(sSQL) Then
                Return False
            End If
        Else
            sTabla = getTabla(sSQL)
            If sTabla <> "" Then
                If tablaExiste(sTabla) Then
                    tablaSincronizar(sSQL, showCreateTable(sTabla))
                Else
                    If Not executeNonQuery(sSQL) Then
                        Return False
                    End If
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Alters the table described by sSQLDestino so it matches sSQLFuente. Each source column is
    ''' compared, without regard to case, with its definition in the destination. Missing columns
    ''' are added and differing ones changed, all in one ALTER; columns found only in the
    ''' destination are kept. sincronizarLlaves then compares keys on the refreshed definition. A
    ''' source with neither PRIMARY KEY nor UNIQUE KEY changes nothing and returns False.
    ''' </summary>
    Function tablaSincronizar(ByVal sSQLFuente As String, ByVal sSQLDestino As String) As Boolean
        Dim sFields As String, sIndices As String, sTmp As String
        Dim sCampo As String, sCampoFuente As String, sCampoDestino As String
        Dim sSQL As String, sTabla As String
        Dim sOutKey As String, sInKey As String
        sFields = ""
        sOutKey = ""
        sInKey = ""
        tablaSincronizar = False
        sTabla = getTabla(sSQLDestino)
        If tablaError(sTabla) Then
            Exit Function
        End If
        sSQL = ""
        If Not getCamposIndices(sSQLFuente, sFields, sOutKey, True) Then
            Exit Function
        End If
        sCampo = getNextField(sFields)
        Do While sCampo <> ""
            sCampoFuente = getCreateField(sSQLFuente, sCampo, True)
            sCampoDestino = getCreateField(sSQLDestino, sCampo, False)

            If UCase(sCampoFuente) <> UCase(sCampoDestino) Then
                Debug.Print(sTabla & "->" & sCampoFuente & "->" & sCampoDestino)
                If sSQL = "" Then
                    If sCampoDestino = "" Then
                        ' A new auto-increment column must be a key. It is added together with a
                        ' primary key, or with a unique key when the destination already has a
                        ' primary key.
                        If InStr(UCase(sCampoFuente), "AUTO_INCREMENT") Then
                            If InStr(UCase(sSQLDestino), "PRIMARY KEY") = 0 Then
                                sSQL = "alter table " & sTabla & " add " & sCampoFuente & ",add primary key (`" & sCampo & "` )"
                            Else
                                sSQL = "alter table " & sTabla & " add " & sCampoFuente & ",add unique key (`" & sCampo & "` )"
                            End If
                        Else
                            sSQL = "alter table " & sTabla & " add " & sCampoFuente
                        End If
                    Else
                        sSQL = "alter table " & sTabla & " change `" & sCampo & "` " & sCampoFuente

                    End If
                Else
                    If sCampoDestino = "" Then
                        If InStr(UCase(sCampoFuente), "AUTO_INCREMENT") <> 0 And InStr(UCase(sCampoFuente), "AUTO_INCREMENT_INCREMENT") = 0 And InStr(UCase(sCampoFuente), "AUTO_INCREMENT_OFFSET") = 0 Then
                            sSQL = sSQL & ",add " & sCampoFuente & ",add primary key (`" & sCampo & "` )"
                        Else
                            sSQL = sSQL & ",add " & sCampoFuente
                        End If
                    Else
                        sSQL = sSQL & ",change `" & sCampo & "` " & sCampoFuente

                    End If
                End If
            End If
            sCampo = getNextField(sFields)
        Loop
        If sSQL <> "" Then
            If Not executeNonQuery(sSQL) Then
                tablaSincronizar = False
                Exit Function
            End If
            ' The definition is read again so the key comparison sees the columns just added.
            sSQLDestino = showCreateTable(sTabla)

        End If
        getCamposIndices(sSQLDestino, sFields, sInKey, False)
        sincronizarLlaves(sTabla, sOutKey, sInKey)
        tablaSincronizar = True
    End Function
    Function tablaError(ByVal sTabla As String) As Boolean
        Dim sMsg As String
        tablaError = False
        On Error Resume Next
        ' True when a probe SELECT with LIMIT 0 fails; executeNonQuery has already shown the
        ' server's message by then.
        If Not executeNonQuery("select * from " & sTabla & " limit 0") Then
            Return True
        End If
        If 0 <> Err.Number Then
            tablaError = True
            sMsg = Err.Description
            If InStr(sMsg, "Can't find file") Then
                MsgBox("Existe un error de datos en la tabla " & sTabla & ". Repórtelo inmediatamente", MsgBoxStyle.Critical)
            Else
                MsgBox(Err.Description)
            End If
            Exit Function
        End If
        On Error GoTo 0
    End Function
    ''' <summary>
    ''' Rebuilds CREATE TABLE text from SHOW COLUMNS, SHOW INDEX and SHOW TABLE STATUS, in the shape
    ''' that tablaSincronizar and its parsers read. A table that doesn't exist gives only 'create
    ''' table' and its name. LF puts line breaks between entries, and getCreateField uses those
    ''' breaks as separators.
    ''' </summary>
    Function showCreateTable(ByVal sTable As String, Optional ByVal LF As Boolean = False) As String
        Dim t As New clsDataTable
        Dim i As Integer, c As New clsString, N As Integer
        Dim dbName As String, tableName As String

        tableName = sTable
        If InStr(tableName, ".") = 0 Then
            dbName = ""
        Else
            dbName = mb.getToken(tableName, ".")
        End If
        If Not tablaExiste(sTable) Then
            showCreateTable = "create table " & tableName
            Exit Function
        End If
        abrir(t, "show columns from " & sTable)
        If dbName = "" Then
            c.Texto = "CREATE TABLE " & tableName & " ("
        Else
            c.Texto = "CREATE TABLE " & dbName & "." & tableName & " ("
        End If
        If LF Then
            c.Add(vbCrLf)
        End If
        Do While Not t.eof
            ' Timestamp columns are written with an explicit null. Defaults are quoted unless they
            ' contain CURRENT, so CURRENT_TIMESTAMP stays an expression. A nullable column without
            ' a default gets 'default NULL'.
            If LCase(t.fields(1).ToString) = "timestamp" Then
                c.Add("`" & t.fields(0).ToString & "` " & t.fields(1) & " null")
            Else
                c.Add("`" & t.fields(0).ToString & "` " & t.fields(1).ToString)
            End If
            If UCase(t.fields(2).ToString) = "NO" Then
                c.Add(" NOT NULL")
                If Not IsDBNull(t.fields("default")) Then
                    If InStr(UCase(t.fields("default").ToString), "CURRENT") = 0 And t.fields("default").ToString <> "" Then
                        c.Add(" default " & mb.texto(t.fields("default").ToString))
                    ElseIf t.fields("default").ToString <> "" Then
                        c.Add(" default " & t.fields("default").ToString)
                    End If
                End If
            Else
                If IsDBNull(t.fields("default")) Then
                    c.Add(" default NULL")
                ElseIf InStr(UCase(t.fields("default").ToString), "CURRENT") = 0 Then
                    c.Add(" default " & mb.texto(t.fields("default").ToString))
                ElseIf t.fields("default").ToString <> "" Then
                    c.Add(" default " & t.fields("default").ToString)
                End If
            End If
            If "" & t("extra") <> "" Then
                c.Add(" " & t("extra"))
            End If
            t.moveNext()
            If Not t.eof Then
                c.Add(",")
                If LF Then
                    c.Add(vbCrLf)
                End If
            End If
        Loop
        abrir(t, "show index from " & sTable)
        If Not t.eof Then
            c.Add(",")
            If LF Then
                c.Add(vbCrLf)
            End If
        End If
        N = 0
        Do While Not t.eof
            ' Column 3 of SHOW INDEX is the column's position within the key: 1 opens a new key,
            ' and any other value adds a column to the key already open. For PRIMARY on id and KEY
            ' plu on plu, this writes ' PRIMARY KEY (`id`), KEY `plu` (`plu`)'. A ')' follows the
            ' last row, another ')' closes the table, and then comes ' ENGINE=', the marker
            ' getCamposIndices stops at.
            If t.fields(3).ToString = 1 Then
                N = N + 1
                If t.Item("key_name") = "PRIMARY" Then
                    c.Add(" PRIMARY KEY (`" & t.Item("Column_name") & "`")
                Else
                    If N > 1 Then
                        c.Add("),")
                        If LF Then
                            c.Add(vbCrLf)
                        End If
                    End If
                    If t.Item("Non_unique") = 1 Then
                        c.Add(" KEY `" & t.Item("key_name") & "` (`" & t.Item("Column_name") & "`")
                    Else
                        c.Add(" UNIQUE KEY `" & t.Item("key_name") & "` (`" & t.Item("Column_name") & "`")
                    End If
                End If
            Else
                c.Add(",`" & t.Item("Column_name") & "`")
            End If
            t.moveNext()
            If t.eof Then
                c.Add(")")
            End If
        Loop
        If LF Then
            c.Add(vbCrLf)
        End If
        c.Add(")")

        If dbName = "" Then
            abrir(t, "show table status like " & mb.texto(tableName))
        Else
            abrir(t, "show table status from " & dbName & " like " & mb.texto(tableName))
        End If

        ' Column 1 of SHOW TABLE STATUS is the engine. The charset is always written as latin1.
        c.Add(" ENGINE=" & t.fields(1).ToString & " DEFAULT CHARSET=latin1")
        showCreateTable = c.Texto

        t = Nothing
    End Function
    ''' <summary>
    ''' Splits CREATE TABLE text at the first 'PRIMARY KEY', or at the first 'UNIQUE KEY' when there
    ''' is none. The part before the marker goes to sCampos, passed through mb.getToken at the first
    ''' '(' and trimmed. The part from the marker up to ') ENGINE' goes to sIndices. Without either
    ''' marker, it returns False, with a message when bMostrar is set.
    ''' </summary>
    Function getCamposIndices(ByVal sSQL As String, ByRef sCampos As String, ByRef sIndices As String, ByVal bMostrar As Boolean) As Boolean
        Dim N As Integer, sTmp As String

        getCamposIndices = False
        N = InStr(UCase(sSQL), "PRIMARY KEY")
        If N = 0 Then
            N = InStr(UCase(sSQL), "UNIQUE KEY")
            If N = 0 Then
                If bMostrar Then
                    MsgBox("No se encontro la llave primaria ni única en " & getTabla(sSQL), MsgBoxStyle.Critical)
                End If
                Exit Function
            End If
        End If
        sCampos = Left(sSQL, N - 1)
        sTmp = mb.getToken(sCampos, "(")
        sCampos = Trim(sCampos)
        sIndices = Mid(sSQL, N)
        sIndices = mb.getToken(sIndices, ") ENGINE")
        getCamposIndices = True
    End Function
    ''' <summary>
    ''' Takes the next column name off the field list in sSQL, which is ByRef and shrinks with each
    ''' call. Commas inside a type are handled: in '`precio` decimal(10,2) NOT NULL, `nombre` ...',
    ''' the piece after 'decimal(10' begins with '2' rather than a space or backtick, so it is
    ''' joined back on.
    ''' </summary>
    Function getNextField(ByRef sSQL As String) As String
        Dim sCampo As String, sTmp As String
        Dim dbName As String, tableName As String

        If InStr(UCase(sSQL), "CREATE TABLE") <> 0 Then
            sCampo = mb.getToken(sSQL, "(")
        End If
        sCampo = mb.getToken(sSQL, ",")
        If sSQL <> "" Then
            If Left(sSQL, 1) = " " Or Left(sSQL, 1) = "`" Then
            Else
                sCampo = sCampo & "," & mb.getToken(sSQL, ",")
            End If

        End If
        ' A backticked name ends at '` ' and loses its backticks; a plain name ends at the first
        ' space.
        If InStr(sCampo, "`") = 0 Then
            getNextField = mb.getToken(sCampo, " ")
        Else
            getNextField = mb.getToken(sCampo, "` ")
            getNextField = Replace(getNextField, "`", "")

        End If
        getNextField = Trim(getNextField)
    End Function
    ''' <summary>
    ''' Returns a column's definition as written in CREATE TABLE text, or an empty string when
    ''' absent, with a message when bRequerido is set. The name is searched after the first '(',
    ''' first as `name` and then as 'name '. The definition ends at the line break or comma, with
    ''' the same rejoin for commas inside a type, and at ') ENGINE' for the last column. A leading
    ''' backtick lost in the cut is put back.
    ''' </summary>
    Function getCreateField(ByVal sSQL As String, ByVal sCampo As String, ByVal bRequerido As Boolean) As String
        Dim N As Integer, sTmp As String
        Dim x As String
        x = sSQL
        sTmp = mb.getToken(x, "(")
        N = InStr(UCase(x), "`" & UCase(sCampo) & "`")
        If N = 0 Then
            N = InStr(UCase(x), UCase(sCampo) & " ")
            If N = 0 Then
                If bRequerido Then
                    MsgBox("El campo(" & sCampo & "), no se encontró en:" & vbCrLf & sSQL)
                    Return ""
                Else
                    Return ""
                End If
            End If
        End If
        x = Mid(x, N)
        sTmp = mb.getToken(x, vbLf)
        getCreateField = mb.getToken(sTmp, ",")
        If Left(sTmp, 1) = "`" Or Left(sTmp, 1) = " " Then

        Else
            getCreateField = getCreateField & "," & mb.getToken(sTmp, ",")
        End If
        sTmp = mb.getToken(getCreateField, ") ENGINE")
        If InStr(sTmp, "`") <> 0 And Left(sTmp, 1) <> "`" Then
            sTmp = "`" & sTmp
        End If
        getCreateField = sTmp
    End Function
    ''' <summary>
    ''' Adds and drops keys so the table's keys match those of sSQLFuente. An ID key is always
    ''' turned into the primary key, added when no PRIMARY is present, and the separate ID key is
    ''' dropped. When the two key lists differ in length, destination keys whose text differs from
    ''' the source key of the same name are dropped first. Then, on freshly read keys, every source
    ''' key that is missing or different is added.
    ''' </summary>
    Sub sincronizarLlaves(ByVal sTabla As String, ByVal sSQLFuente As String, ByVal sSQLDestino As String)
        Dim sSQL As String
        Dim sIndice As String
        Dim sDestino As String
        Dim sKey As String
        sSQL = ""
        sDestino = ""
        ' A key written without a name is named by the server after its first column, as showCreateTable reads it back.
        sSQLFuente = System.Text.RegularExpressions.Regex.Replace(sSQLFuente, "(?<!PRIMARY )KEY \(`([^`]*)`", "KEY `$1` (`$1`", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' Identical key texts need no change.
        If sSQLFuente = sSQLDestino Then
            Exit Sub
        End If
        If sSQLDestino = "" Then
            sSQL = sSQLFuente
            sIndice = getNextIndex(sSQL)
            Do While sIndice <> ""
                sKey = getKey(sIndice)
                If UCase(sKey) = "ID" Then
                    If InStr(UCase(sSQLDestino), "PRIMARY") = 0 Then
                        If Not executeNonQuery("ALTER TABLE " & sTabla & " add primary key (`id`)") Then
                        End If
                    End If
                    If executeNonQuery("ALTER TABLE " & sTabla & " DROP KEY " & sKey) Then
                    End If
                Else
                    If executeNonQuery("ALTER TABLE " & sTabla & " add " & sIndice) Then
                    End If
                End If
                sIndice = getNextIndex(sSQL)
            Loop
        Else
            If Len(sSQLFuente) <> Len(sSQLDestino) Then
                sDestino = sSQLDestino
                sIndice = getNextIndex(sDestino)
                Do While sIndice <> ""
                    sSQL = sSQLFuente
                    sKey = getKey(sIndice)
                    If UCase(sIndice) <> UCase(getIndiceStr(sSQL, sKey)) Then
                        If UCase(sKey) = "ID" Then
                            If InStr(UCase(sSQLDestino), "PRIMARY") = 0 Then
                                If Not executeNonQuery("ALTER TABLE " & sTabla & " add primary key (`id`)") Then
                                End If
                            End If
                            If Not executeNonQuery("ALTER TABLE " & sTabla & " DROP KEY " & sKey) Then
                            End If
                        ElseIf sKey = "PRIMARY" Then
                            If Not executeNonQuery("ALTER TABLE " & sTabla & " DROP PRIMARY KEY") Then
                            End If
                        Else
                            If Not executeNonQuery("ALTER TABLE " & sTabla & " DROP KEY " & sKey) Then
                            End If
                        End If
                    End If
                    sIndice = getNextIndex(sDestino)
                Loop
            End If
            sDestino = showCreateTable(sTabla)
            getCamposIndices(sDestino, sSQL, sSQLDestino, False)

            sSQL = sSQLFuente
            sIndice = getNextIndex(sSQL)
            Do While sIndice <> ""
                sKey = getKey(sIndice)
                If UCase(sIndice) <> UCase(getIndiceStr(sSQLDestino, sKey)) Then
                    If UCase(sKey) = "ID" Then
                        If InStr(UCase(sSQLDestino), "PRIMARY") = 0 Then
                            If Not executeNonQuery("ALTER TABLE " & sTabla & " add primary key (`id`)") Then
                            End If
                        End If

                        If Not executeNonQuery("ALTER TABLE " & sTabla & " DROP KEY " & sKey) Then
                        End If
                    Else
                        If Not executeNonQuery("ALTER TABLE " & sTabla & " add " & sIndice) Then
                        End If
                    End If
                End If
                sIndice = getNextIndex(sSQL)
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Finds one key by name in a key list: for 'PRIMARY KEY (`id`), KEY `plu` (`plu`)' and 'plu',
    ''' it returns 'KEY `plu` (`plu`)'. An empty list or no match gives an empty string.
    ''' </summary>
    Function getIndiceStr(ByVal sIndices As String, ByVal sIndice As String) As String
        Dim sst As String, st As String
        sst = sIndices
        If sst = "" Then
            getIndiceStr = ""
            Exit Function
        End If
        st = mb.getToken(sst, ")") & ")"
        Do While st <> ""
            If UCase(getKey(st)) = UCase(sIndice) Then
                Return st
            End If
            If sst = "" Then
                st = ""
            Else
                st = mb.getToken(sst, ")") & ")"
                If Left(st, 1) = "," Then
                    st = Trim(Mid(st, 2))
                End If
                st = Trim(st)
            End If
        Loop
        Return st
    End Function
    ''' <summary>
    ''' Removes and returns the next key from the list, up to and including its ')', and drops the
    ''' comma that separates it from the following key.
    ''' </summary>
    Function getNextIndex(ByRef sSQL As String) As String
        Dim N As Integer
        If sSQL = "" Then
            getNextIndex = ""
        Else
            getNextIndex = Trim(mb.getToken(sSQL, ")") & ")")
            If Left(sSQL, 1) = "," Then
                sSQL = Mid(sSQL, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the name of a key entry: 'PRIMARY' for the primary key, otherwise the text between
    ''' the first two backticks, so 'UNIQUE KEY `id` (`id`)' gives 'id'.
    ''' </summary>
    Function getKey(ByVal sIndice As String) As String
        Dim N As Integer, sKey As String, sTmp As String

        sKey = sIndice
        N = InStr(UCase(sKey), "PRIMARY KEY")
        If N <> 0 Then
            Return "PRIMARY"
        End If
        sTmp = mb.getToken(sKey, "`")
        sTmp = mb.getToken(sKey, "`")
        Return sTmp
    End Function
    ''' <summary>
    ''' Registers a grid catalogue. grd_maestro gets a new row or an updated one. Then every field
    ''' of each table listed in sFrom that grd_detalle does not hold yet is added. Each new row gets
    ''' the field name as titulo, a formato and tipo chosen from the field's .NET type, its position
    ''' as orden, and visible 'S'. Existing detail rows are left untouched.
    ''' </summary>
    Private Sub gridCatalogoAdd(ByVal sCatalogo As String, ByVal sDescripcion As String, ByVal sFrom As String)
        Dim sTable As String
        Dim t As clsDataTable, tt As clsDataTable
        Dim r As clsRegistro
        Dim sTipo As String
        If executeScalar("select count(*) from grd_maestro where catalogo=" & mb.texto(sCatalogo)) = 0 Then
            If executeNonQuery("insert into grd_maestro set catalogo=" & mb.texto(sCatalogo) & ",descripcion=" & mb.texto(sDescripcion) & ",`from`=" & mb.texto(sFrom)) Then
            End If
        Else
            If executeNonQuery("update grd_maestro set catalogo=" & mb.texto(sCatalogo) & ",descripcion=" & mb.texto(sDescripcion) & ",`from`=" & mb.texto(sFrom) & " where catalogo=" & mb.texto(sCatalogo)) Then
            End If
        End If

        t = New clsDataTable
        tt = New clsDataTable
        r = New clsRegistro
        sTable = mb.getNextTabla(sFrom)
        Do While sTable <> ""
            t = tabla("show fields from " & sTable)
            ' A LIMIT 0 select gives the column types without reading any rows.
            tt = tabla("select * from " & sTable & " limit 0")
            Do While Not t.eof
                If executeScalar("select count(*) from grd_detalle where catalogo=" & mb.texto(sCatalogo) & " and base=" & mb.texto(base) & " and tabla=" & mb.texto(sTable) & " and campo=" & mb.texto(t("field"))) = 0 Then
                    r.limpiar()
                    r.Add("catalogo", sCatalogo)
                    r.Add("base", base)
                    r.Add("tabla", sTable)
                    r.Add("campo", t("field"))
                    r.Add("titulo", t("field"))
                    sTipo = getTipo(tt.Columns(t("field")).DataType)
                    If sTipo = "Numérico" Then
                        r.Add("formato", "N0")
                        r.Add("sololectura", "N")
                        r.Add("tipo", "N")
                    ElseIf sTipo = "Caracter" Then
                        r.Add("formato", "")
                        r.Add("sololectura", "N")
                        r.Add("tipo", "C")
                    ElseIf sTipo = "Fecha" Then
                        r.Add("formato", "yyyy-MM-dd")
                        r.Add("sololectura", "N")
                        r.Add("tipo", "F")
                    End If
                    r.Add("orden", t.absoluteposition)
                    r.Add("visible", "S")
                    If Not executeNonQuery("insert into grd_detalle " & r.getString) Then
                    End If
                End If
                t.moveNext()
            Loop
            sTable = mb.getNextTabla(sFrom)
        Loop
    End Sub
    ''' <summary>
    ''' Public entry point for gridCatalogoAdd; it returns True whatever the individual writes did.
    ''' </summary>
    Function gridCrear(ByVal sCatalogo As String, ByVal sDescripcion As String, ByVal sFrom As String) As Boolean
        gridCatalogoAdd(sCatalogo, sDescripcion, sFrom)
        Return True
    End Function
End Class
