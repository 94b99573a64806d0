' Loads the single row of parametros_globales into public fields that the rest of the program
' reads as configuration, and answers a few lookups through the same connection. The constructor
' first gives every field a fallback value through inicializar and then opens the connection
' through the caller's conexion. Only when that succeeds does it record the ODBC string and call
' llenar to overwrite the fallbacks with the stored values. If the connection fails, conectado
' stays False and the fallbacks remain. The properties near the top read per-store names from
' maetie and build monthly log table names from the connection's date.
Imports System
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public Class clsParametrosGlobales
    ''' <summary>
    ''' Connection supplied by the caller. The class keeps this reference instead of opening its
    ''' own, and every query and table check below goes through it.
    ''' </summary>
    Private cnx As conexion
    ''' <summary>
    ''' Holds the result of the llenar query; only its first row is ever read.
    ''' </summary>
    Private dt As DataTable
    ''' <summary>
    ''' Set from cnx.makeODBC only after a successful connection. It stays Nothing when the
    ''' constructor exits early, and ODBC then returns Nothing.
    ''' </summary>
    Private sODBC As String

    ''esDistribuidora = Permite saber si se debe utilizar los programas de distribuidora o no
    ''				  Distribuidora tiene rdv (registro de ventas)
    Public esDistribuidora As Boolean

    ''' <summary>
    ''' True only after getConexion succeeded in the constructor. It does not tell whether llenar
    ''' managed to read the row.
    ''' </summary>
    Public conectado As Boolean
    ''' <summary>
    ''' Each public field from here on mirrors the column of the same name in parametros_globales:
    ''' inicializar gives the fallback and llenar the stored value.
    ''' </summary>
    Public id As Integer
    Public activarmbpos As Boolean
    Public activardescripcion As Boolean
    Public activarcxc As Boolean
    Public activarpreciominimo As Boolean
    Public margensobreprecio As Double
    Public activarexistencias As Boolean
    Public activarrebajarpedidos As Boolean
    Public activarcalculos As Boolean
    Public digitosredondeo As Integer
    Public directoriolog As String
    Public directoriobkp As String
    Public empresa As String
    Public actualizarmbpos As Boolean
    Public pedido As Boolean
    Public catalogo As Boolean
    Public costopromedio As Boolean
    Public invdesc As String
    Public mascaracantidad As String
    Public salidamateriaprima As Integer
    Public entradaproductoterminado As Integer
    Public despacho As Integer
    Public odbcinternet As String
    Public odbcconta As String
    Public contacodempresa As String
    Public contacodgrupo As String
    Public contacodctachq As String
    Public contacodtipodoctos As String
    Public contacodtipo As String
    Public invversion As String
    Public internet As String
    Public dsninv As String
    Public dsninternet As String
    Public dsnconta As String
    Public dirrep As String
    Public activarinternet As Boolean
    Public activarcontabilidad As Boolean
    Public activarproduccion As Boolean
    Public bodegaproceso As Integer
    Public dirinv As String
    Public dirtmp As String
    Public entradaproductoproceso As Integer
    Public maxtiendas As Integer
    Public docdigitos As Integer
    Public usamaeplu As Boolean
    Public activarcxcpedidos As Boolean
    Public correlativopor As String
    Public usausuarioxterminal As String
    Public USAEXISTENCIASAUTOMATICAS As Boolean
    Public USAVENTASAUTOMATICAS As Boolean
    Public DIRPOS As String
    Public usadigitoverificador As Boolean
    Public caja_version As String
    Public replica_version As String
    Public codgrupo As String
    Public cod_codgrupo As String
    Public cod_coddirectorio As String
    Public verificardisponible As Boolean
    Public verificarvencimiento As Boolean
    Public usacajasyunidades As Boolean
    Public pedidos_rebajar_inventario As Boolean
    Public actualizapoliza As Boolean
    Public correlativo_automatico As Boolean
    Public existencias_enlinea As Boolean
    Public usa_flush As Boolean
    Public usa_caja_unica As Boolean
    Public server_id As Integer
    Public auto_increment_increment As Integer
    Public auto_increment_offset As Integer
    Public porcentaje_gastos As Double
    Public centraliza_cxp As Boolean
    Public odbccentral As String
    Public fecha_automatica As Boolean
    Public USA_SOLO_CXC As Boolean
    Public USA_CIERRE_SELECTIVO As Boolean
    Public orden_version As String
    Public imprimir_formulas As Boolean
    Public usa_vendedor_control As Boolean
    Public cobros_version As String
    Public engine As String
    Public iva As Double
    Public mbclases_version As String
    Public cxc_dias_gracia As Integer
    Public usa_solo_cxp As Boolean
    Public consignacion_validar As Boolean
    Public i_v As String
    Public mbgridfont As String
    Public mbgridfontsize As Integer

    ''' <summary>
    ''' Default indexed property. Calling an instance with a store number, for example params(2),
    ''' returns the empresa column of the maetie row whose tienda is 2. The integer is concatenated
    ''' straight into the SQL text.
    ''' </summary>
    Default Public ReadOnly Property tiquete_empresa(ByVal iTienda As Integer) As String
        Get
            Return cnx.executeString("select empresa from maetie where tienda=" & iTienda)
        End Get
    End Property

    ''' <summary>
    ''' Same maetie lookup as the default property, but it returns the nombre column.
    ''' </summary>
    Public ReadOnly Property tiquete_comercial(ByVal iTienda As Integer) As String
        Get
            Return cnx.executeString("select nombre from maetie where tienda=" & iTienda)
        End Get
    End Property

    Public ReadOnly Property versionInv() As String
        Get
            Return invversion
        End Get
    End Property
    Public ReadOnly Property versionCaja() As String
        Get
            Return caja_version
        End Get
    End Property
    Public ReadOnly Property bitacora() As String
        Get
            ' The yyyyMM format gives a six-digit suffix of four-digit year and two-digit month.
            ' Each calendar month of cnx.fecha therefore maps to its own bitacorasql table in the
            ' _temporales schema.
            Return "_temporales.bitacorasql" & Format(cnx.fecha, "yyyyMM")
        End Get
    End Property
    Public ReadOnly Property bitErr() As String
        Get
            ' Same monthly naming as bitacora, applied to the error log table.
            Return "_temporales.bitacoraerror" & Format(cnx.fecha, "yyyyMM")
        End Get
    End Property

    ''NUEVO constructor para no utilizar archivos .odbc
    Sub New(ByRef con As conexion, ByVal sArchivoODBC As String)
        cnx = con
        ' Fallbacks are set before connecting, so the object carries usable values even when the
        ' connection attempt fails.
        inicializar()

        ' On failure the constructor stops here. sODBC, conectado and every field keep their
        ' initial values, and llenar is not run.
        If Not cnx.getConexion(sArchivoODBC, "maeplu", False) Then
            conectado = False
            Exit Sub
        End If

        sODBC = cnx.makeODBC

        conectado = True
        ' Runs after conectado is set True, so a read failure inside llenar still leaves conectado
        ' True.
        llenar()

    End Sub


    ''' <summary>
    ''' Sets the values used when parametros_globales is missing or unreadable. Most are False or
    ''' empty. Among the exceptions are activarexistencias, activarcalculos and consignacion_validar
    ''' (True), maxtiendas 3, docdigitos 10, iva 12, porcentaje_gastos 100, engine MyISAM and the
    ''' grid font.
    ''' </summary>
    Private Sub inicializar()
        id = 0
        activarmbpos = False
        activardescripcion = False
        activarcxc = False
        activarpreciominimo = False
        margensobreprecio = 0
        activarexistencias = True
        activarrebajarpedidos = False
        activarcalculos = True
        digitosredondeo = 1
        directoriolog = ""
        directoriobkp = ""
        empresa = ""
        actualizarmbpos = False
        pedido = False
        catalogo = False
        costopromedio = False
        invdesc = ""
        mascaracantidad = ""
        salidamateriaprima = 0
        entradaproductoterminado = 0
        despacho = 0
        odbcinternet = ""
        odbcconta = ""
        contacodempresa = ""
        contacodgrupo = ""
        contacodctachq = ""
        contacodtipodoctos = ""
        contacodtipo = ""
        invversion = ""
        internet = ""
        dsninv = ""
        dsninternet = ""
        dsnconta = ""
        dirrep = ""
        activarinternet = False
        activarcontabilidad = False
        activarproduccion = False
        bodegaproceso = 0
        dirinv = ""
        dirtmp = ""
        entradaproductoproceso = 0
        maxtiendas = 3
        docdigitos = 10
        usamaeplu = False
        activarcxcpedidos = False
        correlativopor = "TIPODOC"
        usausuarioxterminal = "N"
        USAEXISTENCIASAUTOMATICAS = False
        USAVENTASAUTOMATICAS = False
        DIRPOS = ""
        usadigitoverificador = False
        caja_version = ""
        replica_version = ""
        codgrupo = ""
        cod_codgrupo = ""
        cod_coddirectorio = ""
        verificardisponible = False
        verificarvencimiento = False
        usacajasyunidades = False
        pedidos_rebajar_inventario = False
        actualizapoliza = False
        correlativo_automatico = False
        existencias_enlinea = False
        usa_flush = False
        usa_caja_unica = False
        server_id = 0
        auto_increment_increment = 1
        auto_increment_offset = 1
        porcentaje_gastos = 100
        centraliza_cxp = False
        odbccentral = ""
        fecha_automatica = False
        USA_SOLO_CXC = False
        USA_CIERRE_SELECTIVO = False
        orden_version = ""
        imprimir_formulas = False
        usa_vendedor_control = False
        cobros_version = ""
        engine = "MyISAM"
        iva = 12
        mbclases_version = ""
        cxc_dias_gracia = 0
        usa_solo_cxp = False
        consignacion_validar = True
        i_v = "N"
        mbgridfont = "COURIER NEW"
        mbgridfontsize = 8

        ''esDistribuidora
        If activarcontabilidad Then
            If cnx.tablaExiste(getContaBase & ".rdvd_venta_distribucion") Then
                esDistribuidora = True
            Else
                esDistribuidora = False
            End If
        Else
            esDistribuidora = False
        End If

    End Sub



    Private Sub llenar()
        Try
            Dim registro As DataRow
            ' Only the first row matters. The whole result is kept in dt.
            dt = cnx("select * from parametros_globales limit 1")
            ' With an empty table, Rows(0) throws and control lands in the Catch while every field
            ' is still at its fallback.
            registro = dt.Rows(0)
            ' Values are converted implicitly from Object. A null or incompatible value in any
            ' non-string column throws there. Fields assigned before that column keep their stored
            ' values, and later ones keep their fallbacks.
            id = registro("id")
            activarmbpos = registro("activarmbpos")
            activardescripcion = registro("activardescripcion")
            activarcxc = registro("activarcxc")
            activarpreciominimo = registro("activarpreciominimo")
            margensobreprecio = registro("margensobreprecio")
            activarexistencias = registro("activarexistencias")
            activarrebajarpedidos = registro("activarrebajarpedidos")
            activarcalculos = registro("activarcalculos")
            digitosredondeo = registro("digitosredondeo")
            ' String columns go through ToString, so a null column becomes an empty string instead
            ' of stopping the load.
            directoriolog = registro("directoriolog").ToString
            directoriobkp = registro("directoriobkp").ToString
            empresa = registro("empresa").ToString
            actualizarmbpos = registro("actualizarmbpos")
            pedido = registro("pedido")
            catalogo = registro("catalogo")
            costopromedio = registro("costopromedio")
            invdesc = registro("invdesc").ToString
            mascaracantidad = registro("mascaracantidad").ToString
            salidamateriaprima = registro("salidamateriaprima")
            entradaproductoterminado = registro("entradaproductoterminado")
            despacho = registro("despacho")
            odbcinternet = registro("odbcinternet").ToString
            odbcconta = registro("odbcconta").ToString
            contacodempresa = registro("contacodempresa").ToString
            contacodgrupo = registro("contacodgrupo").ToString
            contacodctachq = registro("contacodctachq").ToString
            contacodtipodoctos = registro("contacodtipodoctos").ToString
            contacodtipo = registro("contacodtipo").ToString
            invversion = registro("invversion").ToString
            internet = registro("internet").ToString
            dsninv = registro("dsninv").ToString
            dsninternet = registro("dsninternet").ToString
            dsnconta = registro("dsnconta").ToString
            dirrep = registro("dirrep").ToString
            activarinternet = registro("activarinternet")
            activarcontabilidad = registro("activarcontabilidad")
            activarproduccion = registro("activarproduccion")
            bodegaproceso = registro("bodegaproceso")
            dirinv = registro("dirinv").ToString
            dirtmp = registro("dirtmp").ToString
            entradaproductoproceso = registro("entradaproductoproceso")
            maxtiendas = registro("maxtiendas")
            docdigitos = registro("docdigitos")
            usamaeplu = registro("usamaeplu")
            activarcxcpedidos = registro("activarcxcpedidos")
            correlativopor = registro("correlativopor").ToString
            usausuarioxterminal = registro("usausuarioxterminal").ToString
            USAEXISTENCIASAUTOMATICAS = registro("USAEXISTENCIASAUTOMATICAS")
            USAVENTASAUTOMATICAS = registro("USAVENTASAUTOMATICAS")
            DIRPOS = registro("DIRPOS").ToString
            usadigitoverificador = registro("usadigitoverificador")
            caja_version = registro("caja_version").ToString
            replica_version = registro("replica_version").ToString
            codgrupo = registro("codgrupo").ToString
            cod_codgrupo = registro("cod_codgrupo").ToString
            cod_coddirectorio = registro("cod_coddirectorio").ToString
            verificardisponible = registro("verificardisponible")
            verificarvencimiento = registro("verificarvencimiento")
            usacajasyunidades = registro("usacajasyunidades")
            pedidos_rebajar_inventario = registro("pedidos_rebajar_inventario")
            actualizapoliza = registro("actualizapoliza")
            correlativo_automatico = registro("correlativo_automatico")
            existencias_enlinea = registro("existencias_enlinea")
            usa_flush = registro("usa_flush")
            usa_caja_unica = registro("usa_caja_unica")
            server_id = registro("server_id")
            auto_increment_increment = registro("auto_increment_increment")
            auto_increment_offset = registro("auto_increment_offset")
            porcentaje_gastos = registro("porcentaje_gastos")
            centraliza_cxp = registro("centraliza_cxp")
            odbccentral = registro("odbccentral").ToString
            fecha_automatica = registro("fecha_automatica")
            USA_SOLO_CXC = registro("USA_SOLO_CXC")
            USA_CIERRE_SELECTIVO = registro("USA_CIERRE_SELECTIVO")
            orden_version = registro("orden_version").ToString
            imprimir_formulas = registro("imprimir_formulas")
            usa_vendedor_control = registro("usa_vendedor_control")
            cobros_version = registro("cobros_version").ToString
            engine = registro("engine").ToString
            iva = registro("iva")
            mbclases_version = registro("mbclases_version").ToString
            cxc_dias_gracia = registro("cxc_dias_gracia")
            usa_solo_cxp = registro("usa_solo_cxp")
            consignacion_validar = registro("consignacion_validar")
            i_v = registro("i_v").ToString
            mbgridfont = registro("mbgridfont").ToString
            mbgridfontsize = registro("mbgridfontsize")
            ' AndAlso skips the table check when contabilidad is off. Otherwise
            ' rdvd_venta_distribucion is looked up in the schema named by getContaBase, and
            ' esDistribuidora is True only if that table exists.
            esDistribuidora = activarcontabilidad AndAlso cnx.tablaExiste(getContaBase & ".rdvd_venta_distribucion")

        Catch ex As Exception
            ' The error is only shown in a message box and not rethrown. The caller still gets a
            ' constructed object with conectado True and a mix of stored and fallback values.
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty string when contabilidad is off. Otherwise it returns the result of the
    ''' getODBC call with "database" and the odbcconta setting, which serves as the schema prefix in
    ''' the distribuidora check.
    ''' </summary>
    Public ReadOnly Property getContaBase() As String
        Get
            If Me.activarcontabilidad Then
                Return mb.getODBC("database", odbcconta)
            Else
                Return ""
            End If

        End Get
    End Property

    ''' <summary>
    ''' Exposes the string built by makeODBC at connection time, or Nothing if the connection
    ''' failed.
    ''' </summary>
    Public ReadOnly Property ODBC() As String
        Get
            Return sODBC
        End Get

    End Property

End Class
