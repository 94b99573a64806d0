''' <summary>
''' Holds one row of the maecaj table in public fields, one per column, with most permissions kept
''' as single-character "S"/"N" strings. The constructor stores the connection and resets every
''' field through limpiar. buscar finds a row by number or name, copies its cajero and tienda into
''' the fields, and then calls llenar, which reloads the whole row by that pair. llenar therefore
''' depends on cajero and tienda being set first. estructura sends the table's CREATE statement
''' through the same connection, and limpiar copies most of that statement's column defaults.
''' </summary>
Public Class clsMaeCaj
''' <summary>
''' This is called with SQL text and returns a clsDataTable, and it also provides tablaCrear. Only
''' the constructor sets it.
''' </summary>
Public cnx As conexion
''' <summary>
''' This is the auto-increment key of the row. Neither buscar nor llenar queries by it; every lookup
''' goes through cajero and tienda.
''' </summary>
Public id As Integer
''' <summary>
''' It is kept as a Double to match the double column. Together with tienda it forms the unique key
''' that llenar reads by.
''' </summary>
Public cajero As Double
Public nombre As String
Public clave As String
Public clavea As String
Public tipo As Double
Public opciones As String
''' <summary>
''' This is kept as text. llenar stores the database value's ToString, so its format comes from the
''' data provider, not from the '0000-00-00' default.
''' </summary>
Public fecha As String
Public status As String
Public envios As String
Public hacecorte As String
Public escajero As String
Public autoriza As String
Public anula As String
Public devuelve As String
Public cambiarenviar As String
Public usaparametros As String
Public autoriza_precios As String
Public tienda As Double
Public activo As String
Public modifica_catalogos As String
Public importa_facturas As String
Public anula_linea As String
Public hace_devolucion As String
Public hace_reimpresion As String
Public hace_descuento_item As String
Public hace_descuento_global As String
Public autoriza_credito As String
Public abre_gaveta As String
Public usa_departamento_abierto As String
Public anula_envio As String
Public anula_documentos As String
Public HACE_LECTURA As String
Public HACE_REVERSION As String
Public modifica_clientes As String
Public aplica_cxc As String
Public hace_revision As String
Public hace_ordenes As String
Public hace_cotizaciones As String
Public bloquea_arqueo As String
Public hace_descuento_lista As String
Public usa_monto_maximo As String
Public cambiar_tasa As String
Public cambiar_fecha_disponible As String
Public usa_querys As String
Public usa_cxc As String
Public hace_cambios As String
Public hace_factura_a_cero As String
Public email_autoriza As String
Public email_nombre As String
Public email_correo As String
Public cambiar_clientes As String
Public ver_otras_tiendas As String
Public usa_cf As String
Public modifica_rutas As String
Public reparaciones As String

''' <summary>
''' Resets every field to the defaults of estructura, and an unloaded record shows id 0 and an empty
''' name. buscar calls it first, so a failed search keeps no data from a cashier loaded earlier.
''' </summary>
Public Sub limpiar()
    id = 0
    cajero = 0
    nombre = ""
    clave = ""
    clavea = ""
    tipo = 0
    opciones = ""
    ' This is the zero date, the same as the column default in estructura.
    fecha = "0000-00-00"
    status = ""
    ' envios, hacecorte and escajero start empty here, while a row inserted without them gets 'N'
    ' from the table default.
    envios = ""
    hacecorte = ""
    escajero = ""
    autoriza = "N"
    anula = "N"
    devuelve = "N"
    cambiarenviar = "N"
    usaparametros = "N"
    autoriza_precios = "N"
    tienda = 0
    ' Set to "S", so a freshly cleared record counts as active.
    activo = "S"
    modifica_catalogos = "N"
    importa_facturas = "N"
    anula_linea = "N"
    hace_devolucion = "N"
    hace_reimpresion = "N"
    hace_descuento_item = "N"
    hace_descuento_global = "N"
    autoriza_credito = "N"
    abre_gaveta = "N"
    usa_departamento_abierto = "N"
    anula_envio = "N"
    anula_documentos = "N"
    HACE_LECTURA = "N"
    HACE_REVERSION = "N"
    modifica_clientes = "N"
    aplica_cxc = "N"
    hace_revision = "N"
    hace_ordenes = "N"
    hace_cotizaciones = "N"
    bloquea_arqueo = "N"
    hace_descuento_lista = "N"
    usa_monto_maximo = "N"
    cambiar_tasa = "N"
    cambiar_fecha_disponible = "N"
    usa_querys = "N"
    usa_cxc = "N"
    ' hace_cambios, hace_factura_a_cero, cambiar_clientes, ver_otras_tiendas and usa_cf default to
    ' "S" here and in the schema, unlike the other permission flags.
    hace_cambios = "S"
    hace_factura_a_cero = "S"
    email_autoriza = "N"
    email_nombre = ""
    email_correo = ""
    cambiar_clientes = "S"
    ver_otras_tiendas = "S"
    usa_cf = "S"
    modifica_rutas = "N"
    reparaciones = "N"
End Sub
''' <summary>
''' Calls limpiar so that a new instance has default values before any lookup.
''' </summary>
Public Sub New(ByVal con As conexion)
    cnx = con
    limpiar()

End Sub
''' <summary>
''' Loads the row keyed by the current cajero and tienda into the fields, so callers must set both
''' first, as buscar does. Both Doubles are concatenated into the SQL: cajero 15 and tienda 2 give
''' "... where cajero=15 and tienda=2".
''' </summary>
Public Sub llenar()
    Dim dr As DataRow
    Dim dt As New clsDataTable
    dt = cnx("select * from maecaj where cajero=" & cajero & " and tienda=" & tienda)
    ' With no match the method returns silently, and every field keeps whatever it held before.
    If dt.eof Then
        Exit Sub
    End If
    ' Only the first row is read, and the unique key on (tienda, cajero) allows at most one.
    dr = dt.Rows(0)
    ' CInt and CDbl throw on a NULL column, while ToString turns NULL into an empty string. So id,
    ' cajero, tipo and tienda must not be null.
    id = CInt(dr("id"))
    cajero = CDbl(dr("cajero"))
    nombre = dr("nombre").ToString
    clave = dr("clave").ToString
    clavea = dr("clavea").ToString
    tipo = CDbl(dr("tipo"))
    opciones = dr("opciones").ToString
    fecha = dr("fecha").ToString
    status = dr("status").ToString
    envios = dr("envios").ToString
    hacecorte = dr("hacecorte").ToString
    escajero = dr("escajero").ToString
    autoriza = dr("autoriza").ToString
    anula = dr("anula").ToString
    devuelve = dr("devuelve").ToString
    cambiarenviar = dr("cambiarenviar").ToString
    usaparametros = dr("usaparametros").ToString
    autoriza_precios = dr("autoriza_precios").ToString
    tienda = CDbl(dr("tienda"))
    activo = dr("activo").ToString
    modifica_catalogos = dr("modifica_catalogos").ToString
    importa_facturas = dr("importa_facturas").ToString
    anula_linea = dr("anula_linea").ToString
    hace_devolucion = dr("hace_devolucion").ToString
    hace_reimpresion = dr("hace_reimpresion").ToString
    hace_descuento_item = dr("hace_descuento_item").ToString
    hace_descuento_global = dr("hace_descuento_global").ToString
    autoriza_credito = dr("autoriza_credito").ToString
    abre_gaveta = dr("abre_gaveta").ToString
    usa_departamento_abierto = dr("usa_departamento_abierto").ToString
    anula_envio = dr("anula_envio").ToString
    anula_documentos = dr("anula_documentos").ToString
    HACE_LECTURA = dr("HACE_LECTURA").ToString
    HACE_REVERSION = dr("HACE_REVERSION").ToString
    modifica_clientes = dr("modifica_clientes").ToString
    aplica_cxc = dr("aplica_cxc").ToString
    hace_revision = dr("hace_revision").ToString
    hace_ordenes = dr("hace_ordenes").ToString
    hace_cotizaciones = dr("hace_cotizaciones").ToString
    bloquea_arqueo = dr("bloquea_arqueo").ToString
    hace_descuento_lista = dr("hace_descuento_lista").ToString
    usa_monto_maximo = dr("usa_monto_maximo").ToString
    cambiar_tasa = dr("cambiar_tasa").ToString
    cambiar_fecha_disponible = dr("cambiar_fecha_disponible").ToString
    usa_querys = dr("usa_querys").ToString
    usa_cxc = dr("usa_cxc").ToString
    hace_cambios = dr("hace_cambios").ToString
    hace_factura_a_cero = dr("hace_factura_a_cero").ToString
    email_autoriza = dr("email_autoriza").ToString
    email_nombre = dr("email_nombre").ToString
    email_correo = dr("email_correo").ToString
    cambiar_clientes = dr("cambiar_clientes").ToString
    ver_otras_tiendas = dr("ver_otras_tiendas").ToString
    usa_cf = dr("usa_cf").ToString
    modifica_rutas = dr("modifica_rutas").ToString
    reparaciones = dr("reparaciones").ToString
End Sub

'++++++++++++++++++++++++++++++++++++++++++++++++++
Public Function buscar(ByVal sCajero As String) As Boolean
    Dim otabla As New clsDataTable
    limpiar()
    If IsNumeric(sCajero) Then
        otabla = cnx("SELECT * from maecaj WHERE cajero=" & sCajero)
    Else
        otabla = cnx("SELECT * from maecaj WHERE UCase(Nombre) = " & mb.texto(sCajero))
    End If
    ' On no match the fields stay at the defaults that limpiar set above.
    If otabla.eof Then
        Return False
    Else
        ' Takes cajero and tienda from the row the table is positioned on. If the same number
        ' exists in several stores, this row decides which one llenar loads.
        cajero = CDbl(otabla("cajero"))
        tienda = CDbl(otabla("tienda"))
        llenar()
        Return True
    End If
End Function
'++++++++++++++++++++++++++++++++++++++++++++++++++
Public Sub estructura()
    Dim s As New clsString
    s.Clear()
    s.Add("CREATE TABLE `maecaj` (")
    s.Add(" `id` bigint(20) unsigned NOT NULL AUTO_INCREMENT,")
    s.Add(" `cajero` double NOT NULL,")
    s.Add(" `nombre` varchar(255) DEFAULT '',")
    s.Add(" `clave` varchar(20) DEFAULT '',")
    s.Add(" `clavea` char(8) DEFAULT '',")
    s.Add(" `tipo` double DEFAULT '0',")
    s.Add(" `opciones` char(30) DEFAULT '',")
    s.Add(" `fecha` date DEFAULT '0000-00-00',")
    s.Add(" `status` char(1) DEFAULT '',")
    s.Add(" `envios` char(1) DEFAULT 'N',")
    s.Add(" `hacecorte` char(1) DEFAULT 'N',")
    s.Add(" `escajero` char(1) DEFAULT 'N',")
    s.Add(" `autoriza` char(1) DEFAULT 'N',")
    s.Add(" `anula` char(1) DEFAULT 'N',")
    s.Add(" `devuelve` char(1) DEFAULT 'N',")
    s.Add(" `cambiarenviar` char(1) DEFAULT 'N',")
    s.Add(" `usaparametros` char(1) DEFAULT 'N',")
    s.Add(" `autoriza_precios` char(1) DEFAULT 'N',")
    s.Add(" `tienda` double DEFAULT '0',")
    s.Add(" `activo` char(1) DEFAULT 'S',")
    s.Add(" `modifica_catalogos` char(1) DEFAULT 'N',")
    s.Add(" `importa_facturas` char(1) DEFAULT 'N',")
    s.Add(" `anula_linea` char(1) DEFAULT 'N',")
    s.Add(" `hace_devolucion` char(1) DEFAULT 'N',")
    s.Add(" `hace_reimpresion` char(1) DEFAULT 'N',")
    s.Add(" `hace_descuento_item` char(1) DEFAULT 'N',")
    s.Add(" `hace_descuento_global` char(1) DEFAULT 'N',")
    s.Add(" `autoriza_credito` char(1) DEFAULT 'N',")
    s.Add(" `abre_gaveta` char(1) DEFAULT 'N',")
    s.Add(" `usa_departamento_abierto` char(1) DEFAULT 'N',")
    s.Add(" `anula_envio` char(1) DEFAULT 'N',")
    s.Add(" `anula_documentos` char(1) DEFAULT 'N',")
    s.Add(" `HACE_LECTURA` char(1) DEFAULT 'N',")
    s.Add(" `HACE_REVERSION` char(1) DEFAULT 'N',")
    s.Add(" `modifica_clientes` char(1) DEFAULT 'N',")
    s.Add(" `aplica_cxc` char(1) DEFAULT 'N',")
    s.Add(" `hace_revision` char(1) DEFAULT 'N',")
    s.Add(" `hace_ordenes` char(1) DEFAULT 'N',")
    s.Add(" `hace_cotizaciones` char(1) DEFAULT 'N',")
    s.Add(" `bloquea_arqueo` char(1) DEFAULT 'N',")
    s.Add(" `hace_descuento_lista` char(1) DEFAULT 'N',")
    s.Add(" `usa_monto_maximo` char(1) DEFAULT 'N',")
    s.Add(" `cambiar_tasa` char(1) DEFAULT 'N',")
    s.Add(" `cambiar_fecha_disponible` char(1) DEFAULT 'N',")
    s.Add(" `usa_querys` char(1) DEFAULT 'N',")
    s.Add(" `usa_cxc` char(1) DEFAULT 'N',")
    s.Add(" `hace_cambios` char(1) DEFAULT 'S',")
    s.Add(" `hace_factura_a_cero` char(1) DEFAULT 'S',")
    s.Add(" `email_autoriza` char(1) DEFAULT 'N',")
    s.Add(" `email_nombre` varchar(50) DEFAULT '',")
    s.Add(" `email_correo` varchar(100) DEFAULT '',")
    s.Add(" `cambiar_clientes` char(1) DEFAULT 'S',")
    s.Add(" `ver_otras_tiendas` char(1) DEFAULT 'S',")
    s.Add(" `usa_cf` char(1) DEFAULT 'S',")
    s.Add(" `modifica_rutas` char(1) DEFAULT 'N',")
    s.Add(" `reparaciones` char(1) DEFAULT 'N',")
    s.Add(" PRIMARY KEY (`id`),")
    ' Allows only one row per store and cashier number, which llenar's single-row read relies on.
    s.Add(" UNIQUE KEY `tiendacajero` (`tienda`,`cajero`)")
    s.Add(") ENGINE=MyISAM AUTO_INCREMENT=1802 DEFAULT CHARSET=latin1")
    cnx.tablaCrear(s.Texto)
End Sub
End Class
