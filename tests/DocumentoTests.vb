''' <summary>
''' Stock documents (clsDocumento with clsMaeDoc, clsDetMov, clsSeries/frmSeries) as a calling
''' program reaches them, signed in as inventory user 1201. Own data: stores 121..129, products
''' H12*, POS transaction 1201.
''' </summary>
Public Class DocumentoTests

    Private Sub sql(ByVal sSQL As String)
        Assert.True(con().executeNonQuery(sSQL))
    End Sub

    ''' <summary>
    ''' The scalar is taken as Double, so counts and sums are compared with Double literals such as
    ''' 2.0.
    ''' </summary>
    Private Function valor(ByVal sSQL As String) As Double
        Return con().executeScalar(sSQL)
    End Function

    ''' <summary>A product with its base unit 1 (content 1) in detuni.</summary>
    Private Sub producto(ByVal sPLU As String, Optional ByVal sCampos As String = "")
        ' sCampos is appended right after the description, so it must begin with a comma, as in
        ' ",usaserie='S'".
        sql("replace into maeplu set plu=" & mb.texto(sPLU) & ",desclarga=" & mb.texto("PRODUCTO " & sPLU) & sCampos)
        ' Base unit 1 with cost 10 and price 20; linea saves its lines at this same price of 20.
        sql("replace into detuni set plu=" & mb.texto(sPLU) & ",unidad=1,costo=10,precio=20,moneda='Q'")
    End Sub

    ''' <summary>Signs in inventory user 1201 and empties the stores' documents, serials and stock.</summary>
    Private Sub firmar(ByVal ParamArray aTiendas() As Integer)
        sql("replace into maeusr set usuario=1201,nombre='BODEGA 1201',clave='1201',status='A'")
        ' The system is set before buscar, whose result is asserted, so a failed sign-in stops the
        ' test here.
        con().usr.iSistema = clsUsuario.sistema.inventario
        Assert.True(con().usr.buscar("1201"))
        ' Clears lines, headers, serials and stock of only the given stores, so each test starts
        ' them with no documents and no stock rows.
        For Each t As String In {"detmov", "maedoc", "detser", "existencias_tienda"}
            sql("delete from " & t & " where tienda in (" & Join(Array.ConvertAll(aTiendas, Function(n) n.ToString), ",") & ")")
        Next
    End Sub

    ''' <summary>A new document of the type in the store, made by nuevo() as a user would.</summary>
    Private Function documento(ByVal nTienda As Integer, ByVal nTipoDoc As Integer) As clsDocumento
        ' tienda and tipoDoc must be set before nuevo, which then numbers the document, e.g.
        ' 1210000001 for store 121 and type 2.
        Dim d As New clsDocumento(con())
        d.tienda = nTienda
        d.tipoDoc = nTipoDoc
        Assert.True(d.nuevo())
        Return d
    End Function

    ''' <summary>Fills the document's current line, on a fresh clsDetMov, and saves it.</summary>
    Private Function linea(ByVal d As clsDocumento, ByVal sPLU As String, ByVal sMov As String, ByVal nCantidad As Double) As Boolean
        ' A fresh detail object per call keeps the previous line's values, such as its id, out of
        ' the new line.
        d.det = New clsDetMov(con())
        d.det.plu = sPLU
        d.det.movimiento = sMov
        d.det.cantidad = nCantidad
        ' With base unit 1 of content 1, the quantity in the entry unit equals the base quantity.
        d.det.cantidadue = nCantidad
        d.det.precio = 20
        d.det.precioue = 20
        Return d.grabarDetalle()
    End Function

    <Fact>
    Public Sub CompraDeDosLineasSeLeeSeBloqueaYSeElimina()
        Try
            producto("H12D1")
            producto("H12D2")
            firmar(121)
            Dim d As clsDocumento = documento(121, 2)
            Assert.Equal("1210000001", d.documento)
            Assert.True(linea(d, "H12D1", "E", 5))
            Assert.True(linea(d, "H12D2", "E", 3))

            ' A second object reads the saved document back by store, type and number alone.
            Dim leido As New clsDocumento(con())
            leido.tienda = 121
            leido.tipoDoc = 2
            leido.documento = "1210000001"
            Assert.True(leido.leerMaestro())
            Assert.True(leido.validarMaestro())
            Assert.Equal(2L, leido.getCuenta())
            ' Two lines totalling 5 + 3 = 8 units, and the saved header comes back locked.
            Assert.Equal(8.0, leido.getCantidad())
            Assert.Equal("S", leido.mae.bloqueo)
            ' Saved again after the read, the empty dates (read back as Date.MinValue) stay empty.
            leido.mae.pedido = "H12-PED" : leido.mae.codprove = "H12-PRV"
            Assert.True(leido.grabarMaestro())
            ' facfecha was never set, and after the read and a second save it is still stored as
            ' the zero date.
            Assert.Equal("0000-00-00", con().executeString("select cast(facfecha as char) from maedoc where tienda=121"))
            Assert.Equal("H12-PED H12-PRV", con().executeString("select concat(pedido,' ',codprove) from maedoc where tienda=121"))

            ' The user may unlock type 2 (dettdc), so no authorisation is asked.
            sql("replace into dettdc set tipodoc=2,usuario=1201,desbloquear=1")
            ' Unlocking both lines also writes an audit message that holds the document date in
            ' dd/mm/yyyy form, which the join on maedoc checks.
            Assert.True(leido.bloquear(False))
            Assert.Equal(0.0, valor("select count(*) from detmov where tienda=121 and bloqueo='S'"))
            Assert.Equal(1.0, valor("select count(*) from mensajitos_auditoria m, maedoc d where d.tienda=121 and m.tienda=121 and m.mensaje_texto like concat('%Fecha.......: ',date_format(d.fecha,'%d/%m/%Y'),'%')"))
            Assert.True(leido.bloquear(True))
            Assert.Equal(2.0, valor("select count(*) from detmov where tienda=121 and bloqueo='S'"))
            Assert.True(leido.bloquear(False))
            ' The header is reread after the last unlock, so leido matches the table before a line
            ' is deleted.
            leido.leerMaestro()

            ' The line is loaded by its id first, so eliminarDetalle acts on that line.
            leido.det.id = valor("select id from detmov where tienda=121 and plu='H12D1'")
            Assert.True(leido.det.leer())
            Assert.True(leido.eliminarDetalle())
            Assert.Equal(1L, leido.getCuenta())

            ' eliminar removes the header together with the remaining line.
            Assert.True(leido.eliminar(False))
            Assert.Equal(0.0, valor("select count(*) from maedoc where tienda=121"))
            Assert.Equal(0.0, valor("select count(*) from detmov where tienda=121"))
        Finally
            ' firmar signed in user 1201 on the shared connection, so the cashier is signed in
            ' again for the other tests.
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub RecetaSeExplotaEnSusDocumentosDeEntradaYSalida()
        Try
            producto("H12R1")
            producto("H12R2")
            producto("H12R")
            producto("H12R3")
            sql("replace into maefor set plu='H12R',cantidad=1")
            ' The parts' own recipes are deleted too, so reruns don't leave extra detfor rows for
            ' H12R1 and H12R2.
            sql("delete from detfor where plu in ('H12R','H12R1','H12R2')")
            sql("insert into detfor set plu='H12R',envplu='H12R1',cantidad=2,unidad=1,precio=10")
            sql("insert into detfor set plu='H12R',envplu='H12R2',cantidad=1,unidad=1,precio=5")
            ' Both parts are recipes of H12R3 themselves.
            sql("insert into detfor set plu='H12R1',envplu='H12R3',cantidad=1,unidad=1")
            sql("insert into detfor set plu='H12R2',envplu='H12R3',cantidad=1,unidad=1")
            firmar(122)
            Dim d As clsDocumento = documento(122, 2)
            Assert.True(linea(d, "H12R", "E", 3))
            Dim sExp As String = " and tienda=122 and documento='12200000012'"

            ' The product leaves through the implosion type (6) and its parts enter through the explosion type (5).
            Assert.Equal(3.0, valor("select sum(cantidad) from detmov where tipodoc=6 and movimiento='S' and plu='H12R'" & sExp))
            Assert.Equal(6.0, valor("select cantidad from detmov where tipodoc=5 and movimiento='E' and plu='H12R1'" & sExp))
            Assert.Equal(3.0, valor("select cantidad from detmov where tipodoc=5 and movimiento='E' and plu='H12R2'" & sExp))
            ' Each part is exploded in turn into its own H12R3 line: 6 + 3.
            Assert.Equal(9.0, valor("select sum(cantidad) from detmov where tipodoc=5 and plu='H12R3' and tienda=122 and documento='122000000125'"))

            ' Exploding again replaces what was there.
            Assert.True(d.explosion())
            ' Under the first-level number there are still exactly 3 lines, one exit and two
            ' entries, so nothing was doubled.
            Assert.Equal(3.0, valor("select count(*) from detmov where tipodoc in (5,6)" & sExp))
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub TrasladoSeRecibeEnLaTiendaDestino()
        Try
            producto("H12T1")
            firmar(123, 124)
            ' The transfer as the sending store left it: header and an exit line pointing at 124.
            Dim mae As New clsMaeDoc(con())
            ' This header and line are the sending store's transfer as it left it: store 123, type
            ' 4, destination 124, an exit of 4 units.
            mae.tienda = 123 : mae.tipodoc = 4 : mae.documento = "H12-T1" : mae.destino = 124
            mae.fecha = Format(con().fecha, "yyyy-MM-dd")
            Assert.True(mae.insertar())
            Dim det As New clsDetMov(con())
            det.tienda = 123 : det.tipodoc = 4 : det.documento = "H12-T1" : det.destino = 124
            det.fecha = mae.fecha : det.plu = "H12T1" : det.movimiento = "S" : det.unidad = 1
            det.cantidad = 4 : det.cantidadue = 4
            Assert.True(det.insertar())

            Dim d As New clsDocumento(con())
            ' Receiving in 124 creates a header there under the same number and an entry line of
            ' the same 4 units.
            Assert.True(d.trasladoRecibir(124, 4, "H12-T1"))
            Assert.Equal(4.0, valor("select cantidad from detmov where tienda=124 and tipodoc=4 and documento='H12-T1' and movimiento='E' and plu='H12T1'"))
            Assert.Equal(1.0, valor("select count(*) from maedoc where tienda=124 and tipodoc=4 and documento='H12-T1'"))
            ' A number no store sent is refused with a message.
            Using t As Timer = cerrarMensajes()
                Assert.False(d.trasladoRecibir(124, 4, "H12-T2"))
            End Using
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub VentaPOSSeAplicaComoSalidaConSuEncabezado()
        Try
            producto("H12P1")
            firmar(125, 126)
            Dim d As New clsDocumento(con())
            d.tienda = 125 : d.tipoDoc = 3 : d.fecha = con().fecha
            ' POS rows of store 125 are cleared, so only transaction 1201 is applied.
            sql("delete from hmaetra where tienda=125")
            sql("delete from hdettra where tienda=125")
            sql("insert into hmaetra set tienda=125,caja=1,corte=7,tipo=1,serie='H',transac=1201")
            ' Two dozens (unit 2, content 12) for 240.
            sql("insert into hdettra set tienda=125,corte=7,caja=1,tipo=1,serie='H',transac=1201,plu='H12P1',unidad=2,contenido=12,cantidad=2,total=240")
            ' These fields name the POS transaction, and the document number asserted below joins
            ' caja, tipo, serie and transac as 1-1-H-1201.
            d.mae.caja = 1 : d.mae.tipo = 1 : d.mae.serie = "H" : d.mae.transac = 1201
            Assert.True(d.aplicarPOS())

            Dim sDoc As String = " where tienda=125 and tipodoc=3 and documento='1-1-H-1201'"
            Assert.Equal(1.0, valor("select count(*) from maedoc" & sDoc))
            Assert.Equal(24.0, valor("select cantidad from detmov" & sDoc & " and movimiento='S' and plu='H12P1'"))
            Assert.Equal(2.0, valor("select cantidadue from detmov" & sDoc))
            Assert.Equal(10.0, valor("select precio from detmov" & sDoc))

            ' Taken from warehouse 126 instead and applied twice, its line is replaced, not doubled.
            sql("update hdettra set bodega=126 where tienda=125")
            Assert.True(d.aplicarPOS())
            Assert.True(d.aplicarPOS())
            Assert.Equal(1.0, valor("select count(*) from detmov where tienda=126 and tipodoc=3 and documento='1-1-H-1201'"))
        Finally
            conFirmado()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current line while a timer answers frmSeries as a user would: it types the
    ''' serials (entries) or ticks them (exits) and presses Aceptar.
    ''' </summary>
    Private Function grabarConSeries(ByVal d As clsDocumento, ByVal aSeries() As String) As Boolean
        ' grabarDetalle waits while frmSeries is shown modally; the dialog's message loop keeps
        ' the timer ticking, so the timer can answer it.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If TypeOf f Is frmSeries AndAlso f.Visible Then
                                       ' Stopping first means the dialog is answered only once,
                                       ' even if another tick fires before it closes.
                                       t.Stop()
                                       Dim lst As CheckedListBox = f.Controls("lstSeries")
                                       ' The serials are ticked in lstSeries when it is shown, and
                                       ' otherwise typed into txtSeries one per line.
                                       If lst.Visible Then
                                           For i As Integer = 0 To lst.Items.Count - 1
                                               lst.SetItemChecked(i, Array.IndexOf(aSeries, lst.Items(i).ToString) >= 0)
                                           Next
                                       Else
                                           f.Controls("txtSeries").Text = Join(aSeries, vbCrLf)
                                       End If
                                       CType(f.Controls("botOk"), Button).PerformClick()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            Return d.grabarDetalle()
        Finally
            ' Disposing in Finally keeps this timer from answering a later dialog.
            t.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub SeriesSeIngresanAlEntrarYSeEligenAlSalir()
        Try
            producto("H12S1", ",usaserie='S'")
            firmar(126)
            Dim d As clsDocumento = documento(126, 2)
            d.det = New clsDetMov(con())
            d.det.plu = "H12S1" : d.det.movimiento = "E" : d.det.cantidad = 2 : d.det.cantidadue = 2
            Assert.True(grabarConSeries(d, {"H12-A", "H12-B"}))
            ' The entry stores one detser row per serial, with movimiento 1.
            Assert.Equal(2.0, valor("select count(*) from detser where tienda=126 and plu='H12S1' and movimiento=1"))

            ' A stock of 5 lets the exit of 1 pass.
            sql("replace into existencias_tienda set tienda=126,plu='H12S1',existencia=5")
            Dim s As clsDocumento = documento(126, 3)
            s.det = New clsDetMov(con())
            s.det.plu = "H12S1" : s.det.movimiento = "S" : s.det.cantidad = 1 : s.det.cantidadue = 1
            Assert.True(grabarConSeries(s, {"H12-B"}))
            ' The exit records only the ticked serial, with movimiento -1.
            Assert.Equal("H12-B", con().executeString("select serie from detser where tienda=126 and plu='H12S1' and movimiento=-1"))
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub CantidadAnteriorEsLaDeLaLinea()
        Try
            producto("H12C1")
            firmar(127)
            Dim d As clsDocumento = documento(127, 2)
            Assert.True(linea(d, "H12C1", "E", 6))
            ' The value returned is the quantity saved on the line with that id, 6.
            Assert.Equal(6.0, d.getCantidadAnterior(valor("select id from detmov where tienda=127 and plu='H12C1'")))
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub SalidaSinExistenciaSeRechaza()
        Try
            producto("H12X1")
            producto("H12X2")
            producto("H12XS")
            producto("H12X")
            sql("replace into detuni set plu='H12X2',unidad=2,costo=120,precio=240,moneda='Q'")
            sql("delete from detfor where plu in ('H12X','H12XS')")
            sql("insert into detfor set plu='H12X',envplu='H12XS',cantidad=1,unidad=1")
            ' One H12X needs one H12XS, which needs one unit 2 of H12X2, a dozen base units
            ' against 5 in stock.
            sql("insert into detfor set plu='H12XS',envplu='H12X2',cantidad=1,unidad=2")
            firmar(127)
            sql("replace into existencias_tienda set tienda=127,plu='H12X1',existencia=0")
            sql("replace into existencias_tienda set tienda=127,plu='H12X2',existencia=5")
            Dim s As clsDocumento = documento(127, 3)
            ' An exit of 3 already saved took the stock to 0; a new line of 2 finds none.
            s.det.plu = "H12X1" : s.det.movimiento = "S" : s.det.unidad = 1 : s.det.cantidad = 3 : s.det.cantidadue = 3
            s.det.documento = s.documento : s.det.fecha = s.mae.fecha
            ' Saved with insertar rather than grabarDetalle, this is the exit already on the
            ' document.
            Assert.True(s.det.insertar())
            Using t As Timer = cerrarMensajes()
                Assert.False(linea(s, "H12X1", "S", 2))
                ' One H12X takes one H12XS, which takes a dozen H12X2 where 5 are in stock.
                Assert.False(linea(s, "H12X", "S", 1))
            End Using
            ' Only the directly inserted line remains, so neither refused line was saved.
            Assert.Equal(1.0, valor("select count(*) from detmov where tienda=127"))
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub CostoEnEurosNoUsaLaFormulaDelDolar()
        producto("H12E1", ",iva=12")
        sql("update detuni set moneda='E' where plu='H12E1'")
        Dim det As New clsDetMov(con())
        det.plu = "H12E1" : det.unidad = 1
        det.euros = 10 : det.eurosdescuento = 0.1 : det.tasaeuros = 9 : det.gastospor = 0.05
        ' 10 x 0.9 x 9 x 1.05 = 85.05 before VAT, 95.256 with 12%.
        Assert.Equal(95.256, det.calcCostoBruto(), 6)
        Assert.Equal(85.05, det.calcSiCosto(), 6)
        ' A euro cost leaves dolares at 0.
        Assert.Equal(0.0, det.dolares)
        ' The catalogue unit gives the same.
        Dim uni As New clsDetUni(con())
        uni.plu = "H12E1" : uni.moneda = "E"
        uni.euros = 10 : uni.eurosdescuento = 0.1 : uni.tasaeuros = 9 : uni.gastospor = 0.05
        Assert.Equal(95.256, uni.calcCostoBruto(), 6)
        Assert.Equal(85.05, uni.calcSiCosto(), 6)
    End Sub

    <Fact>
    Public Sub ConsignacionDeUnaRecetaTrasladaSusPartes()
        Try
            producto("H12K1")
            producto("H12K", ",consigna='S'")
            ' 4 parts make 2 of the recipe.
            sql("replace into maefor set plu='H12K',cantidad=2")
            sql("delete from detfor where plu='H12K'")
            sql("insert into detfor set plu='H12K',envplu='H12K1',cantidad=4,unidad=1,precio=10")
            firmar(128, 129)
            Dim d As clsDocumento = documento(128, 3)
            ' insert ignore keeps any existing store 128 row, and the update then gives it
            ' consignment warehouse 129.
            sql("insert ignore into maetie set tienda=128,nombre='H12 TIENDA',descripcion='H12 TIENDA'")
            sql("update maetie set bodega_consignacion=129 where tienda=128")
            ' A sale of 3 already saved (saving it would ask the recipe's stock).
            d.det.plu = "H12K" : d.det.movimiento = "S" : d.det.unidad = 1 : d.det.cantidad = 3 : d.det.cantidadue = 3
            d.det.documento = d.documento : d.det.fecha = d.mae.fecha
            Assert.True(d.det.insertar())

            ' 3 recipes × 4 parts per 2 made = 6 parts to move.
            Assert.True(d.consignacion())
            ' The store receives the 6 parts from its consignment warehouse 129.
            Assert.Equal(6.0, valor("select cantidad from detmov where tienda=128 and tipodoc=4 and movimiento='E' and plu='H12K1'"))
            Assert.Equal(1.0, valor("select contenido from detmov where tienda=128 and tipodoc=4 and plu='H12K1'"))
            Assert.Equal(1.0, valor("select count(*) from detmov where tienda=129 and tipodoc=4 and movimiento='S' and plu='H12K1' and cantidad=6"))
            ' Exactly one line in 129, so the parts leave the consignment warehouse once.
            Assert.Equal(1.0, valor("select count(*) from detmov where tienda=129 and tipodoc=4 and plu='H12K1'"))
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub ImpresionConFormulasImprimeElDocumento()
        ' The formats folder is located relative to the test assembly, three levels up and then
        ' into the library project.
        Dim sDir As String = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(DocumentoTests).Assembly.Location), "../../../001_Libreria/example/reportes/Formatos"))
        ' The spool length before printing is kept, so only this call's output is compared.
        Dim iAntes As Integer = spool("SPOOL").Length
        Dim rep As New clsReporte(con())
        ' Formula names and values are passed as pairs, and the DOCUMENTO value keeps its quotes.
        Assert.True(rep.impresionConFormulas(sDir, "Documento", clsReporte.enumVistaPrevia.imprimir, "TIENDA", "121", "TIPODOC", "2", "DOCUMENTO", "'1210000001'"))
        Dim s As String = spool("SPOOL").Substring(iAntes)
        ' Each formula is printed on its own line, in the order the pairs were given.
        Assert.Contains("FORMULA TIENDA: 121" & vbCrLf & "FORMULA TIPODOC: 2" & vbCrLf & "FORMULA DOCUMENTO: '1210000001'", s)
    End Sub
End Class
