''' <summary>
''' What a calling program does with Libreria: connects from the settings file beside the exe,
''' signs in an inventory user as frmLogin does, and prints what the library's jobs return.
''' </summary>
Module Ejemplo
    Sub Main()
        Dim cnx As New conexion
        If Not cnx.conexionOk Then Console.WriteLine("Sin conexión") : Return
        cnx.usr.iSistema = clsUsuario.sistema.inventario
        If Not cnx.usr.buscar("1") OrElse cnx.usr.clave() <> "1234" OrElse Not cnx.usr.estaActivo() Then Console.WriteLine("No firmó") : Return
        Console.WriteLine("Usuario: " & cnx.usr.nombre() & ", ve costos: " & cnx.usr.inventario.vercosto & ", traslados: " & cnx.usr.trasladosAutorizado())
        Dim caj As New clsMaeCaj(cnx)
        caj.estructura()
        caj.buscar("1")
        Console.WriteLine("Cajero 1: " & caj.nombre & ", tienda " & caj.tienda)
        Console.WriteLine("Empresa: " & cnx.glb.empresa & " | tiquete: " & cnx.glb(1) & " / " & cnx.glb.tiquete_comercial(1))
        Console.WriteLine("Caja: tienda " & cnx.caj.tienda & ", caja " & cnx.caj.caja & " | programa " & cnx.apl.exeName & " en " & cnx.apl.pcHostName)
        cnx.msg.evento("INFO", cnx.caj.tienda, cnx.caj.caja, "Ejemplo de Libreria", cnx.usr.codigo)
        Console.WriteLine("Mensajes de auditoría: " & cnx.executeScalar("select count(*) from mensajitos_auditoria"))
        Dim sTabla As String = "CREATE TABLE `ejemplo` ( `id` bigint(20) NOT NULL AUTO_INCREMENT, `codigo` int(11) NOT NULL DEFAULT '0', PRIMARY KEY (`id`), UNIQUE KEY `codigo` (`codigo`)) ENGINE=MyISAM DEFAULT CHARSET=latin1"
        cnx.tablaCrear(sTabla)
        cnx.tablaCrear(Replace(sTabla, "'0',", "'0', `nombre` varchar(40) DEFAULT NULL,").Replace("`codigo` (`codigo`)", "`codigo` (`codigo`), KEY `nombre` (`nombre`)"))
        Console.WriteLine("Tabla: " & cnx.showCreateTable("ejemplo"))
        cnx.ReplaceRegistro("ejemplo", "codigo=7", False, "", "codigo", "7", "nombre", "SIETE")
        cnx.ReplaceRegistro("ejemplo", "codigo=7", False, "", "codigo", "7", "nombre", "SIETE BIS")
        Console.WriteLine("ReplaceRegistro: " & cnx.executeString("select concat(count(*), ' fila, ', max(nombre)) from ejemplo") & " | próxima llave " & cnx.proximaLlave("ejemplo", "codigo", True, 0, 999, "") & " | existe " & cnx.tablaExiste("ejemplo"))
        cnx.tablaCrear("CREATE TABLE `ejemplo_sin_id` ( `codigo` int(11) NOT NULL DEFAULT '0', UNIQUE KEY `codigo` (`codigo`)) ENGINE=MyISAM DEFAULT CHARSET=latin1")
        cnx.crearID("ejemplo_sin_id")
        Console.WriteLine("crearID: " & cnx.showCreateTable("ejemplo_sin_id"))
        cnx.GRDPorUsuario(cnx.usr.codigo, "PRODUCTOS")
        Console.WriteLine("GRDPorUsuario: " & cnx.executeString("select group_concat(campo order by orden) from detgrd where funcion='PRODUCTOS' and usuario=" & cnx.usr.codigo))
        cnx.gridCrear("ejemplo", "Ejemplo", "ejemplo")
        Dim cbo As New ComboBox, nLargo As Integer
        cnx.llenarCbo(cbo, "select nombre from ejemplo", , , nLargo)
        Console.WriteLine("gridCrear: " & cnx.executeScalar("select count(*) from grd_detalle where catalogo='ejemplo'") & " columnas | llenarCbo: " & cbo.Text & ", largo " & nLargo & " | getTipo: " & cnx.getTipo(GetType(Date)))
        Dim cli As New clsCliente(cnx)
        cli.buscar("0100000010")
        Console.WriteLine("Cliente 0100000010: " & cli.nombre & ", NIT " & cli.nit & ", límite " & cli.limite & ", disponible " & cli.disponible())
        cli.buscar("4567890-1")
        Console.WriteLine("Por NIT 4567890-1: " & cli.idCliente & " " & cli.nombre & " | cliente nuevo: " & cli.nuevoAdd() & ", disponible " & cli.disponible())
        ' Overdue invoices are read from the accounting directory, here in this same database.
        cnx.glb.activarcontabilidad = True : cnx.glb.odbcconta = "DATABASE=" & cnx.base & ";"
        cli.buscar("0100000020")
        Console.WriteLine("Directorio 0100000020: " & cli.nombre & ", disponible " & cli.disponible() & ", vencidas " & cli.hayFacturasVencidas(False) & ": " & cnx.executeString("select group_concat(concat(serie,'-',numero,' pendiente ',pendiente,' ',estado)) from tmpfacturasvencidas" & cnx.usr.codigo))
        cnx.glb.activarcontabilidad = False
        ' Printing helpers: a page through System.Drawing.Printing (run.sh's printer SPOOL, a
        ' PostScript file in the spool folder), the VB6 printer by name.
        Dim hoja As New clsPrinter("", "Courier New", 14)
        hoja.prt("Hoja de Libreria")
        Console.WriteLine("clsPrinter: página enviada a " & mb.impresoraDefault() & " | VB6 por nombre: " & mb.impresora("PDF").DeviceName)
        ' Utilities: a sorted list and a mail through the local gateway of stubs/ (as HTTP proxy).
        Dim sLista() As String = {"d", "b", "e", "a", "c"}
        mb.QuickSort(sLista)
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & Stubs.PasarelaCorreo.Iniciar(0))
        Console.WriteLine("QuickSort: " & Join(sLista, ",") & " | correo: " & mb.correoEnviar("Tienda", "tienda@melre.example", "Compras", "compras@melre.example", "No hay", "Se agotó CAMISA #2") & " | getNextTabla: " & mb.getNextTabla("right join maetie on a=b"))
        ' Products of the library schema: L101 and L102 bought and sold in store 1 in November
        ' 2026, L103 a recipe of 2 L101 + 1 L102, L104 never used.
        Dim prod As New clsProducto(cnx)
        prod.buscar("L101", False)
        If prod.getPrecios(prod.PLU(), 1) Then Console.WriteLine("Producto L101: " & prod.desclarga() & " | precio " & prod.precio() & ", costo " & prod.CostoNeto("Q") & ", margen " & prod.margenval("Q") & " (real " & Format(prod.MargenReal("Q"), "0.00") & ", mínimo " & Format(prod.margenminimo("Q"), "0.00") & ") | grid: " & prod.adoQUERY("Descripción"))
        prod.buscar("CASIMIR", True)
        Console.WriteLine("Etiqueta CASIMIR: " & prod.PLU() & " " & prod.desclarga())
        Console.WriteLine("Existencia al 2026-11-30: L101 " & cnx.getExistencia(1, "L101", DateSerial(2026, 11, 30)) & ", receta L103 " & cnx.getExistencia(1, "L103", DateSerial(2026, 11, 30)))
        cnx.glb.costopromedio = True
        Console.WriteLine("Costo promedio 2026-11 de L101: " & cnx.getCostoPromedio("L101", "2026-11") & " | último costo " & cnx.getUltimoCosto("L101", DateSerial(2026, 11, 30), 1, 0, 0, 0))
        cnx.setCostoPromedio(1, 3, "V-1", True)
        cnx.glb.costopromedio = False
        Console.WriteLine("Promedio estampado en la venta V-1: " & cnx.executeScalar("select promedio from detmov where tienda=1 and tipodoc=3 and documento='V-1'"))
        Dim sErrores As String = ""
        Console.WriteLine("Eliminar L104: " & prod.eliminar("L104", False, sErrores) & " (quedan " & cnx.executeScalar("select count(*) from detuni where plu='L104'") & " precios) | eliminar L101: " & prod.eliminar("L101", False, sErrores) & " (" & Replace(sErrores, vbCrLf, " ") & ")")
        ' Stock documents in store 2 (a warehouse): a purchase of 1001 and 1002 (type 2), read back,
        ' validated, unlocked (a dialog asks for an authorisation: user 1, 1234), locked again,
        ' printed with reportes\Formatos\Documento.rpt (a dialog: choose Imprimir), a line deleted
        ' and then the locked document (forced). Earlier runs' documents are removed first.
        Dim bHecho As Boolean
        For Each sTbl As String In {"detmov", "maedoc", "detser", "existencias_tienda", "hmaetra", "hdettra"}
            bHecho = cnx.executeNonQuery("delete from " & sTbl & " where tienda=2")
        Next
        bHecho = cnx.executeNonQuery("delete from detmov where tienda=1 and tipodoc=4")
        bHecho = cnx.executeNonQuery("delete from maedoc where tienda=1 and tipodoc=4")
        cnx.glb.dirrep = "../../../reportes/"
        Dim doc As New clsDocumento(cnx)
        doc.tienda = 2 : doc.tipoDoc = 2
        doc.nuevo()
        For Each sPLU As String In {"1001", "1002"}
            doc.det = New clsDetMov(cnx)
            doc.det.plu = sPLU : doc.det.movimiento = "E" : doc.det.cantidad = 10 : doc.det.cantidadue = 10 : doc.det.precio = 50 : doc.det.precioue = 50
            doc.grabarDetalle()
        Next
        Dim leido As New clsDocumento(cnx)
        leido.tienda = 2 : leido.tipoDoc = 2 : leido.documento = doc.documento
        Console.WriteLine("Documento " & doc.documento & ": leído " & leido.leerMaestro() & ", válido " & leido.validarMaestro() & ", " & leido.getCuenta() & " líneas, cantidad " & leido.getCantidad() & ", bloqueado " & leido.mae.bloqueo)
        Console.WriteLine("Desbloquear: " & leido.bloquear(False) & " | bloquear: " & leido.bloquear(True) & " | imprimir: " & leido.imprimir() & ", impreso " & cnx.executeString("select impresion from maedoc where " & leido.mae.getPRIMARY()))
        leido.det.id = cnx.executeScalar("select id from detmov where plu='1001' and " & leido.mae.getPRIMARY())
        leido.det.leer()
        Console.WriteLine("Eliminar línea 1001: " & leido.eliminarDetalle() & ", quedan " & leido.getCuenta() & " | eliminar documento: " & leido.eliminar(False, True) & ", quedan " & cnx.executeScalar("select count(*) from detmov where " & leido.mae.getPRIMARY()))
        ' A purchase of 4 TRAJE (2001, a recipe of 1001 + 1002) is exploded into type 6 (the suit
        ' leaves) and type 5 (its parts enter), under the number with the type appended.
        doc = New clsDocumento(cnx)
        doc.tienda = 2 : doc.tipoDoc = 2
        doc.nuevo()
        doc.det.plu = "2001" : doc.det.movimiento = "E" : doc.det.cantidad = 4 : doc.det.cantidadue = 4 : doc.det.precio = 180 : doc.det.precioue = 180
        doc.grabarDetalle()
        doc.explosion()
        Console.WriteLine("Explosión de " & doc.documento & ": " & cnx.executeString("select group_concat(concat(tipodoc,':',plu,' ',movimiento,' ',cantidad) order by tipodoc,plu) from detmov where tienda=2 and documento=" & mb.texto(doc.documento & "2")))
        ' A transfer of 3 CAMISA from store 2 to store 1, received in store 1.
        doc = New clsDocumento(cnx)
        doc.tienda = 2 : doc.tipoDoc = 4 : doc.mae.destino = 1
        doc.nuevo()
        doc.det.plu = "1002" : doc.det.movimiento = "S" : doc.det.destino = 1 : doc.det.cantidad = 3 : doc.det.cantidadue = 3
        bHecho = cnx.executeNonQuery("replace into existencias_tienda set tienda=2,plu='1002',existencia=10")
        doc.grabarDetalle()
        Console.WriteLine("Traslado " & doc.documento & " recibido: " & New clsDocumento(cnx).trasladoRecibir(1, 4, doc.documento) & ", en tienda 1: " & cnx.executeString("select concat(plu,' ',movimiento,' ',cantidad) from detmov where tienda=1 and tipodoc=4 and documento=" & mb.texto(doc.documento)))
        ' A POS sale (caja 1, tipo 1, serie A, number 1) of 2 dozen PANTALÓN for 2400, posted as type 3.
        bHecho = cnx.executeNonQuery("insert into hmaetra set tienda=2,caja=1,corte=1,tipo=1,serie='A',transac=1")
        bHecho = cnx.executeNonQuery("insert into hdettra set tienda=2,corte=1,caja=1,tipo=1,serie='A',transac=1,plu='1001',unidad=2,contenido=12,cantidad=2,total=2400")
        doc = New clsDocumento(cnx)
        doc.tienda = 2 : doc.tipoDoc = 3 : doc.fecha = cnx.fecha
        doc.mae.caja = 1 : doc.mae.tipo = 1 : doc.mae.serie = "A" : doc.mae.transac = 1
        Console.WriteLine("Venta POS aplicada: " & doc.aplicarPOS() & ", " & cnx.executeString("select concat(documento,': ',plu,' ',movimiento,' ',cantidad,' a ',precio) from detmov where tienda=2 and tipodoc=3"))
        ' Serial numbers of 3001 (MAQUINA DE COSER): two enter with a purchase (a dialog: type
        ' them one a line), one leaves with a sale (a dialog: tick it).
        doc = New clsDocumento(cnx)
        doc.tienda = 2 : doc.tipoDoc = 2
        doc.nuevo()
        doc.det.plu = "3001" : doc.det.movimiento = "E" : doc.det.cantidad = 2 : doc.det.cantidadue = 2
        doc.grabarDetalle()
        bHecho = cnx.executeNonQuery("replace into existencias_tienda set tienda=2,plu='3001',existencia=5")
        doc = New clsDocumento(cnx)
        doc.tienda = 2 : doc.tipoDoc = 3
        doc.nuevo()
        doc.det.plu = "3001" : doc.det.movimiento = "S" : doc.det.cantidad = 1 : doc.det.cantidadue = 1
        doc.grabarDetalle()
        Console.WriteLine("Series de 3001: " & cnx.executeString("select group_concat(concat(serie,' ',movimiento) order by movimiento desc,serie) from detser where tienda=2 and plu='3001'"))
    End Sub
End Module
