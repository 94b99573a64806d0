' Holds the settings of one point-of-sale computer as public fields named after the columns of
' parametros_tienda. The constructor takes the connection, calls inicializar to put defaults into
' the fields, then calls llenar. llenar looks up the row whose computadora equals the host name
' reported by the connection and copies its columns over the defaults. Because llenar returns
' early when nothing matches, the defaults survive as a whole only on a computer with no row; once
' a row is found its values replace them one field at a time, in the order llenar assigns them.
Imports MySql.Data.MySqlClient

Public Class clsParametrosCaja

    ''' <summary>
    ''' Taken from the row's id column; stays 0 when no row matches this computer.
    ''' </summary>
    Public id As Integer
    ''' <summary>
    ''' tienda and caja are Doubles read with CDbl, so store and register numbers arrive as floating
    ''' values and stay 0 without a row.
    ''' </summary>
    Public tienda As Double
    Public caja As Double
    ''' <summary>
    ''' Flag fields hold the column text verbatim; defaults use "S" and "N", and nothing here
    ''' changes case or trims, so whatever the table stores reaches callers unchanged.
    ''' </summary>
    Public usavendedor As String
    Public usaruta As String
    Public usadescuentoglobal As String
    ''' <summary>
    ''' Numeric limits such as this one default to 0 and are read with CDbl.
    ''' </summary>
    Public descuentomaximo As Double
    Public usalistas As String
    Public usasucursales As String
    Public salirse_factura As String
    Public cambio_precio As String
    Public pide_cantidad As String
    Public verifica_existencias As String
    Public pide_fecha As String
    Public pide_correlativo As String
    Public usa_solo_cxc As String
    Public usa_cliente As String
    Public usa_cliente_omision As String
    Public usa_descuento_item As String
    Public descuento_item_maximo As Double
    Public usa_lector_banda As String
    Public usa_display As String
    Public USA_ARQUEO_CAJA As String
    Public usa_remesa As String
    Public remesa_monto As Double
    Public usa_ver_precios As String
    Public usa_tallas As String
    Public vuelto_maximo As Double
    Public cantidad_maxima As Double
    ''' <summary>
    ''' The currency text "Q." is kept only when no row matches.
    ''' </summary>
    Public moneda_a_usar As String
    Public datos_tarjeta_credito As String
    Public usa_corte_solo_impreso As String
    Public usa_faltante_caja As String
    Public faltante_formato As String
    Public usa_impresion_cocina As String
    Public cocina_formato As String
    Public cocina_impresora As String
    Public tiquete_impresora As String
    ''' <summary>
    ''' tiquete_ancho defaults to 40, one of the few ticket layout numbers that is not 0 by default.
    ''' </summary>
    Public tiquete_ancho As Double
    ''' <summary>
    ''' Each ticket column below comes as a group of four: a Double with no suffix, a Double _ancho,
    ''' and _mascara and _titulo strings; all default to 0 or empty and are copied one to one from
    ''' same-named columns.
    ''' </summary>
    Public tiquete_plu As Double
    Public tiquete_plu_ancho As Double
    Public tiquete_plu_mascara As String
    Public tiquete_plu_titulo As String
    Public tiquete_descripcion As Double
    Public tiquete_descripcion_ancho As Double
    Public tiquete_descripcion_mascara As String
    Public tiquete_descripcion_titulo As String
    Public tiquete_cantidad As Double
    Public tiquete_cantidad_ancho As Double
    Public tiquete_cantidad_mascara As String
    Public tiquete_cantidad_titulo As String
    Public tiquete_precio As Double
    Public tiquete_precio_ancho As Double
    Public tiquete_precio_mascara As String
    Public tiquete_precio_titulo As String
    Public tiquete_monto As Double
    Public tiquete_monto_ancho As Double
    Public tiquete_monto_mascara As String
    Public tiquete_monto_titulo As String
    Public tiquete_descuento As Double
    Public tiquete_descuento_ancho As Double
    Public tiquete_descuento_mascara As String
    Public tiquete_descuento_titulo As String
    Public tiquete_iva As Double
    Public tiquete_iva_ancho As Double
    Public tiquete_iva_mascara As String
    Public tiquete_iva_titulo As String
    Public tiquete_forma_pago As Double
    Public tiquete_forma_pago_ancho As Double
    Public tiquete_forma_pago_mascara As String
    Public tiquete_forma_pago_titulo As String
    Public tiquete_salto_linea As String
    ''' <summary>
    ''' The printer control strings from tiquete_inicializar to tiquete_abrir_gaveta are stored as
    ''' text exactly as read; this class neither parses nor sends them.
    ''' </summary>
    Public tiquete_inicializar As String
    Public tiquete_compress_on As String
    Public tiquete_compress_off As String
    Public tiquete_parallel_on As String
    Public tiquete_parallel_off As String
    Public tiquete_cut_paper As String
    Public tiquete_wait As String
    Public tiquete_slip_on As String
    Public tiquete_slip_off As String
    Public tiquete_status_gaveta As String
    Public tiquete_abrir_gaveta As String
    ''' <summary>
    ''' Header, detail and footer texts default to empty strings.
    ''' </summary>
    Public tiquete_encabezado As String
    Public tiquete_detalle As String
    Public tiquete_pie As String
    Public usa_gaveta As String
    Public usa_gaveta_ranura As String
    Public usa_unidad_medida As String
    Public usa_grabado_exento As String
    Public usa_correlativo_separado As String
    Public usa_impresora_windows As String
    Public impresora_puerto As String
    Public usa_venta_perdida As String
    ''' <summary>
    ''' tiquete_time_out and tiquete_eject default to 2 and 8 rather than 0.
    ''' </summary>
    Public tiquete_time_out As Double
    Public tiquete_eject As Double
    Public usa_comandera As String
    ''' <summary>
    ''' computadora is the column llenar filters on; it stays empty when no row matched, otherwise
    ''' it holds that row's value.
    ''' </summary>
    Public computadora As String
    Public pide_telefono As String
    Public pide_email As String
    Public verifica_nit As String
    Public usa_corta As String
    Public usa_regalo As String
    Public regalo_texto As String
    Public USA_MODO_LOCAL As String
    Public usa_corte_por_turno As String
    Public usa_corte_a_cero As String
    Public usa_por_liquidar As String
    Public usa_vendedor_variable As String
    Public imprime_tiquete_factura As String
    Public imprime_tiquete_devolucion As String
    Public imprime_tiquete_recibo As String
    Public imprime_tiquete_pedido As String
    Public imprime_tiquete_descuento As String
    ''' <summary>
    ''' cxc_limite defaults to 0 and is read with CDbl like the other amounts.
    ''' </summary>
    Public cxc_limite As Double
    Public tiquete_status_impresora As String
    Public es_comandera As String
    Public cajero_por_transaccion As String
    Public imprime_slip As String
    Public cajero_arqueo As String
    Public propina_porcentaje As Double
    Public monto_maximo As Double
    Public hora_mundial As String
    ''' <summary>
    ''' tiquete_buffer defaults to 512 and tiquete_delay to 1.
    ''' </summary>
    Public tiquete_buffer As Double
    Public tiquete_delay As Double
    ''' <summary>
    ''' Public backing field for disponible_fecha_inicial; writing either the field or the property
    ''' reaches the same storage.
    ''' </summary>
    Public vdisponible_fecha_inicial As String

    ''' <summary>
    ''' Pass-through property with no checks; the date is kept as a string and never parsed here, so
    ''' any text in the column is accepted.
    ''' </summary>
    Public Property disponible_fecha_inicial() As String
        Get
            Return vdisponible_fecha_inicial
        End Get
        Set(ByVal value As String)
            vdisponible_fecha_inicial = value
        End Set
    End Property
    ''' <summary>
    ''' From cxc_revisa on, string flags default to "S" or "N" and text settings to empty or a fixed
    ''' literal, as in the fields above.
    ''' </summary>
    Public cxc_revisa As String
    Public sql_log As String
    Public tiquete_chr_lf As String
    Public tiquete_dos_rollos As String
    Public usa_cambio_manual As String
    Public usa_anulacion_por_codigo As String
    Public tiquete_font_normal As String
    Public tiquete_font_doble As String
    ''' <summary>
    ''' The corte_ recipient, sender and server fields default to empty strings; this class only
    ''' stores them.
    ''' </summary>
    Public corte_destinatario As String
    Public corte_destinatario_correo As String
    Public corte_emisor As String
    Public corte_emisor_correo As String
    Public corte_servidor As String
    Public usa_garantia As String
    ''' <summary>
    ''' garantia_copias defaults to 2 and is read as a Double.
    ''' </summary>
    Public garantia_copias As Double
    Public garantia_impresora As String
    Public garantia_tiquete As String
    Public garantia_texto As String
    Public certificado_tiquete As String

    ''' <summary>
    ''' Private and called only from the constructor, before llenar. Because llenar exits without
    ''' touching any field when no row matches, these assignments are what the caller then sees.
    ''' </summary>
    Private Sub inicializar()
        id = 0
        tienda = 0
        caja = 0
        usavendedor = "N"
        usaruta = "N"
        usadescuentoglobal = "N"
        descuentomaximo = 0
        usalistas = "N"
        usasucursales = "N"
        salirse_factura = "N"
        cambio_precio = "N"
        pide_cantidad = "N"
        verifica_existencias = "N"
        pide_fecha = "N"
        pide_correlativo = "N"
        usa_solo_cxc = "N"
        usa_cliente = "N"
        usa_cliente_omision = "N"
        usa_descuento_item = "N"
        descuento_item_maximo = 0
        usa_lector_banda = "N"
        usa_display = "N"
        ' USA_ARQUEO_CAJA is one of the few flags in this first block that defaults to "S".
        USA_ARQUEO_CAJA = "S"
        usa_remesa = "N"
        remesa_monto = 0
        usa_ver_precios = "N"
        usa_tallas = "N"
        vuelto_maximo = 0
        cantidad_maxima = 0
        moneda_a_usar = "Q."
        ' datos_tarjeta_credito defaults to "T", not to "S" or "N".
        datos_tarjeta_credito = "T"
        usa_corte_solo_impreso = "N"
        usa_faltante_caja = "N"
        faltante_formato = ""
        usa_impresion_cocina = "N"
        cocina_formato = ""
        ' cocina_impresora and tiquete_impresora default to the text "N", while garantia_impresora
        ' further down defaults to an empty string.
        cocina_impresora = "N"
        tiquete_impresora = "N"
        tiquete_ancho = 40
        tiquete_plu = 0
        tiquete_plu_ancho = 0
        tiquete_plu_mascara = ""
        tiquete_plu_titulo = ""
        tiquete_descripcion = 0
        tiquete_descripcion_ancho = 0
        tiquete_descripcion_mascara = ""
        tiquete_descripcion_titulo = ""
        tiquete_cantidad = 0
        tiquete_cantidad_ancho = 0
        tiquete_cantidad_mascara = ""
        tiquete_cantidad_titulo = ""
        tiquete_precio = 0
        tiquete_precio_ancho = 0
        tiquete_precio_mascara = ""
        tiquete_precio_titulo = ""
        tiquete_monto = 0
        tiquete_monto_ancho = 0
        tiquete_monto_mascara = ""
        tiquete_monto_titulo = ""
        tiquete_descuento = 0
        tiquete_descuento_ancho = 0
        tiquete_descuento_mascara = ""
        tiquete_descuento_titulo = ""
        tiquete_iva = 0
        tiquete_iva_ancho = 0
        tiquete_iva_mascara = ""
        tiquete_iva_titulo = ""
        tiquete_forma_pago = 0
        tiquete_forma_pago_ancho = 0
        tiquete_forma_pago_mascara = ""
        tiquete_forma_pago_titulo = ""
        tiquete_salto_linea = "N"
        tiquete_inicializar = ""
        tiquete_compress_on = ""
        tiquete_compress_off = ""
        tiquete_parallel_on = ""
        tiquete_parallel_off = ""
        tiquete_cut_paper = ""
        tiquete_wait = ""
        tiquete_slip_on = ""
        tiquete_slip_off = ""
        tiquete_status_gaveta = ""
        tiquete_abrir_gaveta = ""
        tiquete_encabezado = ""
        tiquete_detalle = ""
        tiquete_pie = ""
        usa_gaveta = "N"
        usa_gaveta_ranura = "N"
        usa_unidad_medida = "N"
        usa_grabado_exento = "N"
        usa_correlativo_separado = "N"
        usa_impresora_windows = "N"
        impresora_puerto = ""
        ' The "S" defaults below are in effect on a computer that has no row.
        usa_venta_perdida = "S"
        tiquete_time_out = 2
        tiquete_eject = 8
        usa_comandera = "N"
        computadora = ""
        pide_telefono = "S"
        pide_email = "S"
        verifica_nit = "S"
        usa_corta = "S"
        usa_regalo = "N"
        regalo_texto = ""
        USA_MODO_LOCAL = "N"
        ' A "?" default is kept as the literal character; nothing in this class maps it to "S" or
        ' "N".
        usa_corte_por_turno = "?"
        usa_corte_a_cero = "S"
        usa_por_liquidar = "N"
        usa_vendedor_variable = "N"
        imprime_tiquete_factura = "?"
        imprime_tiquete_devolucion = "?"
        imprime_tiquete_recibo = "?"
        imprime_tiquete_pedido = "?"
        imprime_tiquete_descuento = "S"
        cxc_limite = 0
        tiquete_status_impresora = "S"
        es_comandera = "?"
        cajero_por_transaccion = "N"
        imprime_slip = "N"
        cajero_arqueo = "N"
        propina_porcentaje = 0
        monto_maximo = 0
        hora_mundial = "S"
        tiquete_buffer = 512
        tiquete_delay = 1
        ' The date default is assigned to the backing field directly, with the same effect as the
        ' property, whose setter only stores the value.
        vdisponible_fecha_inicial = "0000-00-00"
        cxc_revisa = "S"
        sql_log = "N"
        ' tiquete_chr_lf holds the four-letter text "CRLF", not the control characters themselves.
        tiquete_chr_lf = "CRLF"
        tiquete_dos_rollos = "S"
        usa_cambio_manual = "N"
        usa_anulacion_por_codigo = "N"
        ' Both font settings default to the same face name.
        tiquete_font_normal = "COURIER NEW"
        tiquete_font_doble = "COURIER NEW"
        corte_destinatario = ""
        corte_destinatario_correo = ""
        corte_emisor = ""
        corte_emisor_correo = ""
        corte_servidor = ""
        usa_garantia = "N"
        garantia_copias = 2
        garantia_impresora = ""
        garantia_tiquete = "N"
        garantia_texto = ""
        certificado_tiquete = "N"
    End Sub

    ''' <summary>
    ''' Public, so it can be called again after construction. Each call reruns the query and
    ''' overwrites fields from the row, but a later call that finds no row leaves the previous
    ''' values in place rather than restoring defaults.
    ''' </summary>
    Sub llenar()
        Dim dr As DataRow

        Dim dt As New clsDataTable
        ' The filter compares computadora with the host name from cnx.apl, so the machine's name
        ' decides which settings load; a computer whose name is not in the table keeps the
        ' defaults.
        dt = cnx("select * from parametros_tienda where computadora=" & mb.texto(cnx.apl.pcHostName))
        ' No matching row is not an error: the method returns and the fields keep their current
        ' values, which right after construction are the defaults.
        If dt.eof Then
            Exit Sub
        End If

        ' Only the first row is read; with no ORDER BY, which of several rows for the same
        ' computer comes first is up to the database.
        dr = dt.Rows(0)
        ' CInt and CDbl throw on a NULL column, so a NULL numeric value aborts llenar part way:
        ' fields assigned before it hold row values and those after it keep their defaults.
        id = CInt(dr("id"))

        tienda = CDbl(dr("tienda"))
        caja = CDbl(dr("caja"))
        ' ToString on a NULL column yields an empty string, so a NULL flag replaces the "N"
        ' default with "".
        usavendedor = dr("usavendedor").ToString()
        usaruta = dr("usaruta").ToString()
        usadescuentoglobal = dr("usadescuentoglobal").ToString()
        descuentomaximo = CDbl(dr("descuentomaximo"))
        usalistas = dr("usalistas").ToString()
        usasucursales = dr("usasucursales").ToString()
        salirse_factura = dr("salirse_factura").ToString()
        cambio_precio = dr("cambio_precio").ToString()
        pide_cantidad = dr("pide_cantidad").ToString()
        verifica_existencias = dr("verifica_existencias").ToString()
        pide_fecha = dr("pide_fecha").ToString()
        pide_correlativo = dr("pide_correlativo").ToString()
        usa_solo_cxc = dr("usa_solo_cxc").ToString()
        usa_cliente = dr("usa_cliente").ToString()
        usa_cliente_omision = dr("usa_cliente_omision").ToString()
        usa_descuento_item = dr("usa_descuento_item").ToString()
        descuento_item_maximo = CDbl(dr("descuento_item_maximo"))
        usa_lector_banda = dr("usa_lector_banda").ToString()
        usa_display = dr("usa_display").ToString()
        USA_ARQUEO_CAJA = dr("USA_ARQUEO_CAJA").ToString()
        usa_remesa = dr("usa_remesa").ToString()
        remesa_monto = CDbl(dr("remesa_monto"))
        usa_ver_precios = dr("usa_ver_precios").ToString()
        usa_tallas = dr("usa_tallas").ToString()
        vuelto_maximo = CDbl(dr("vuelto_maximo"))
        cantidad_maxima = CDbl(dr("cantidad_maxima"))
        moneda_a_usar = dr("moneda_a_usar").ToString()
        datos_tarjeta_credito = dr("datos_tarjeta_credito").ToString()
        usa_corte_solo_impreso = dr("usa_corte_solo_impreso").ToString()
        usa_faltante_caja = dr("usa_faltante_caja").ToString()
        faltante_formato = dr("faltante_formato").ToString()
        usa_impresion_cocina = dr("usa_impresion_cocina").ToString()
        cocina_formato = dr("cocina_formato").ToString()
        cocina_impresora = dr("cocina_impresora").ToString()
        tiquete_impresora = dr("tiquete_impresora").ToString()
        ' A row always overrides tiquete_ancho; a stored 0 replaces the default 40.
        tiquete_ancho = CDbl(dr("tiquete_ancho"))
        tiquete_plu = CDbl(dr("tiquete_plu"))
        tiquete_plu_ancho = CDbl(dr("tiquete_plu_ancho"))
        tiquete_plu_mascara = dr("tiquete_plu_mascara").ToString()
        tiquete_plu_titulo = dr("tiquete_plu_titulo").ToString()
        tiquete_descripcion = CDbl(dr("tiquete_descripcion"))
        tiquete_descripcion_ancho = CDbl(dr("tiquete_descripcion_ancho"))
        tiquete_descripcion_mascara = dr("tiquete_descripcion_mascara").ToString()
        tiquete_descripcion_titulo = dr("tiquete_descripcion_titulo").ToString()
        tiquete_cantidad = CDbl(dr("tiquete_cantidad"))
        tiquete_cantidad_ancho = CDbl(dr("tiquete_cantidad_ancho"))
        tiquete_cantidad_mascara = dr("tiquete_cantidad_mascara").ToString()
        tiquete_cantidad_titulo = dr("tiquete_cantidad_titulo").ToString()
        tiquete_precio = CDbl(dr("tiquete_precio"))
        tiquete_precio_ancho = CDbl(dr("tiquete_precio_ancho"))
        tiquete_precio_mascara = dr("tiquete_precio_mascara").ToString()
        tiquete_precio_titulo = dr("tiquete_precio_titulo").ToString()
        tiquete_monto = CDbl(dr("tiquete_monto"))
        tiquete_monto_ancho = CDbl(dr("tiquete_monto_ancho"))
        tiquete_monto_mascara = dr("tiquete_monto_mascara").ToString()
        tiquete_monto_titulo = dr("tiquete_monto_titulo").ToString()
        tiquete_descuento = CDbl(dr("tiquete_descuento"))
        tiquete_descuento_ancho = CDbl(dr("tiquete_descuento_ancho"))
        tiquete_descuento_mascara = dr("tiquete_descuento_mascara").ToString()
        tiquete_descuento_titulo = dr("tiquete_descuento_titulo").ToString()
        tiquete_iva = CDbl(dr("tiquete_iva"))
        tiquete_iva_ancho = CDbl(dr("tiquete_iva_ancho"))
        tiquete_iva_mascara = dr("tiquete_iva_mascara").ToString()
        tiquete_iva_titulo = dr("tiquete_iva_titulo").ToString()
        tiquete_forma_pago = CDbl(dr("tiquete_forma_pago"))
        tiquete_forma_pago_ancho = CDbl(dr("tiquete_forma_pago_ancho"))
        tiquete_forma_pago_mascara = dr("tiquete_forma_pago_mascara").ToString()
        tiquete_forma_pago_titulo = dr("tiquete_forma_pago_titulo").ToString()
        tiquete_salto_linea = dr("tiquete_salto_linea").ToString()
        tiquete_inicializar = dr("tiquete_inicializar").ToString()
        tiquete_compress_on = dr("tiquete_compress_on").ToString()
        tiquete_compress_off = dr("tiquete_compress_off").ToString()
        tiquete_parallel_on = dr("tiquete_parallel_on").ToString()
        tiquete_parallel_off = dr("tiquete_parallel_off").ToString()
        tiquete_cut_paper = dr("tiquete_cut_paper").ToString()
        tiquete_wait = dr("tiquete_wait").ToString()
        tiquete_slip_on = dr("tiquete_slip_on").ToString()
        tiquete_slip_off = dr("tiquete_slip_off").ToString()
        tiquete_status_gaveta = dr("tiquete_status_gaveta").ToString()
        tiquete_abrir_gaveta = dr("tiquete_abrir_gaveta").ToString()
        tiquete_encabezado = dr("tiquete_encabezado").ToString()
        tiquete_detalle = dr("tiquete_detalle").ToString()
        tiquete_pie = dr("tiquete_pie").ToString()
        usa_gaveta = dr("usa_gaveta").ToString()
        usa_gaveta_ranura = dr("usa_gaveta_ranura").ToString()
        usa_unidad_medida = dr("usa_unidad_medida").ToString()
        usa_grabado_exento = dr("usa_grabado_exento").ToString()
        usa_correlativo_separado = dr("usa_correlativo_separado").ToString()
        usa_impresora_windows = dr("usa_impresora_windows").ToString()
        impresora_puerto = dr("impresora_puerto").ToString()
        ' Here the row replaces the "S" default that inicializar sets for usa_venta_perdida.
        usa_venta_perdida = dr("usa_venta_perdida").ToString()
        tiquete_time_out = CDbl(dr("tiquete_time_out"))
        tiquete_eject = CDbl(dr("tiquete_eject"))
        usa_comandera = dr("usa_comandera").ToString()
        ' computadora is copied back from the same row it was matched on.
        computadora = dr("computadora").ToString()
        pide_telefono = dr("pide_telefono").ToString()
        pide_email = dr("pide_email").ToString()
        verifica_nit = dr("verifica_nit").ToString()
        usa_corta = dr("usa_corta").ToString()
        usa_regalo = dr("usa_regalo").ToString()
        regalo_texto = dr("regalo_texto").ToString()
        USA_MODO_LOCAL = dr("USA_MODO_LOCAL").ToString()
        usa_corte_por_turno = dr("usa_corte_por_turno").ToString()
        usa_corte_a_cero = dr("usa_corte_a_cero").ToString()
        usa_por_liquidar = dr("usa_por_liquidar").ToString()
        usa_vendedor_variable = dr("usa_vendedor_variable").ToString()
        ' The "?" defaults of the imprime_tiquete_ fields are replaced by whatever text the row
        ' holds.
        imprime_tiquete_factura = dr("imprime_tiquete_factura").ToString()
        imprime_tiquete_devolucion = dr("imprime_tiquete_devolucion").ToString()
        imprime_tiquete_recibo = dr("imprime_tiquete_recibo").ToString()
        imprime_tiquete_pedido = dr("imprime_tiquete_pedido").ToString()
        imprime_tiquete_descuento = dr("imprime_tiquete_descuento").ToString()
        cxc_limite = CDbl(dr("cxc_limite"))
        tiquete_status_impresora = dr("tiquete_status_impresora").ToString()
        es_comandera = dr("es_comandera").ToString()
        cajero_por_transaccion = dr("cajero_por_transaccion").ToString()
        imprime_slip = dr("imprime_slip").ToString()
        cajero_arqueo = dr("cajero_arqueo").ToString()
        propina_porcentaje = CDbl(dr("propina_porcentaje"))
        monto_maximo = CDbl(dr("monto_maximo"))
        hora_mundial = dr("hora_mundial").ToString()
        tiquete_buffer = CDbl(dr("tiquete_buffer"))
        tiquete_delay = CDbl(dr("tiquete_delay"))
        ' Assigned through the property rather than the field; the result is the same because the
        ' setter only stores.
        disponible_fecha_inicial = dr("disponible_fecha_inicial").ToString()
        cxc_revisa = dr("cxc_revisa").ToString()
        sql_log = dr("sql_log").ToString()
        tiquete_chr_lf = dr("tiquete_chr_lf").ToString()
        tiquete_dos_rollos = dr("tiquete_dos_rollos").ToString()
        usa_cambio_manual = dr("usa_cambio_manual").ToString()
        usa_anulacion_por_codigo = dr("usa_anulacion_por_codigo").ToString()
        tiquete_font_normal = dr("tiquete_font_normal").ToString()
        tiquete_font_doble = dr("tiquete_font_doble").ToString()
        corte_destinatario = dr("corte_destinatario").ToString()
        corte_destinatario_correo = dr("corte_destinatario_correo").ToString()
        corte_emisor = dr("corte_emisor").ToString()
        corte_emisor_correo = dr("corte_emisor_correo").ToString()
        corte_servidor = dr("corte_servidor").ToString()
        usa_garantia = dr("usa_garantia").ToString()
        ' CDbl keeps any fraction, so garantia_copias can hold a value such as 1.5 if the column
        ' stores one.
        garantia_copias = CDbl(dr("garantia_copias"))
        garantia_impresora = dr("garantia_impresora").ToString()
        garantia_tiquete = dr("garantia_tiquete").ToString()
        garantia_texto = dr("garantia_texto").ToString()
        ' A new setting needs a field, a default in inicializar and a line here; a name that is
        ' not a column of the result makes the DataRow lookup throw.
        certificado_tiquete = dr("certificado_tiquete").ToString()

    End Sub

    ''' <summary>
    ''' Assigned only in the constructor and used by llenar, so llenar depends on the constructor
    ''' having run first.
    ''' </summary>
    Private cnx As conexion

    ''' <summary>
    ''' Order matters: defaults first, then the row over them; reversing the calls would wipe loaded
    ''' values with defaults. For example, a row with usa_venta_perdida "N" yields "N", while a
    ''' computer with no row keeps "S".
    ''' </summary>
    Sub New(ByVal con As conexion)
        cnx = con
        inicializar()
        llenar()
    End Sub

End Class
