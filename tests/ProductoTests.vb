''' <summary>
''' Products, prices, stock and cost of Libreria (clsProducto, clsDetUni and the stock and cost
''' functions of conexion). Own data: products H13*, store 113 (its consignment warehouse 1130), documents H13-*.
''' Document types as the library schema seeds them: 1 physical count, 2 purchase, 3 sale.
''' </summary>
Public Class ProductoTests
    ''' <summary>
    ''' Store number used for every movement and for the maetie row; its consignment warehouse is
    ''' 1130.
    ''' </summary>
    Private Const TIENDA As Integer = 113

    Private Sub sql(ByVal sSQL As String)
        Assert.True(con().executeNonQuery(sSQL))
    End Sub

    ''' <summary>
    ''' Deletes the PLU from the seven product tables, so reruns start clean. It then writes the
    ''' product with IVA 12 and a unit-1 price in Q with costo = sicosto × 1.12: for example sicosto
    ''' 100 gives costo 112. It also makes sure store 113 exists.
    ''' </summary>
    Private Sub producto(ByVal sPLU As String, ByVal nSiCosto As Double, ByVal nPrecio As Double)
        For Each sTabla As String In {"maeplu", "detuni", "detplu", "detfor", "detmov", "existencias_tienda", "adettra"}
            sql("delete from " & sTabla & " where plu='" & sPLU & "'")
        Next
        sql("insert into maeplu set plu='" & sPLU & "',desclarga='PRUEBA " & sPLU & "',label='L" & sPLU & "',iva=12")
        sql("insert into detuni set plu='" & sPLU & "',unidad=1,moneda='Q',sicosto=" & nSiCosto & ",costo=" & nSiCosto * 1.12 & ",precio=" & nPrecio)
        sql("replace into maetie set tienda=" & TIENDA & ",nombre='PRUEBAS H13'")
    End Sub

    Private Sub mov(ByVal sPLU As String, ByVal iTipoDoc As Integer, ByVal sDoc As String, ByVal sFecha As String, ByVal nCantidad As Double, ByVal nSiCosto As Double)
        ' One detmov line per call. Type 3 (sale) is an exit 'S' and any other type an entry 'E'.
        ' sicosto and sicostoue get the same value, and costo gets 12% added, so a cost of 60
        ' stores 67.2.
        sql("insert into detmov set tienda=" & TIENDA & ",tipodoc=" & iTipoDoc & ",documento='" & sDoc & "',plu='" & sPLU & "',fecha='" & sFecha & "',movimiento='" & IIf(iTipoDoc = 3, "S", "E") & "',cantidad=" & nCantidad & ",sicosto=" & nSiCosto & ",sicostoue=" & nSiCosto & ",costo=" & nSiCosto * 1.12)
    End Sub

    <Fact>
    Public Sub ProductoPorPluYEtiquetaConPreciosYMargenes()
        producto("H13A", 100, 200)
        ' With price 200 and cost 112, the margin is 200 − 112 = 88. The minimum price 168 gives a
        ' minimum margin of (168 − 112)/112 = 0.5.
        sql("update detuni set costobon=112,minimo=168,dolares=10,dolaresdescuento=1,tasadolar=8 where plu='H13A'")
        ' A second label in detplu, so buscar by label must resolve to H13A.
        sql("insert into detplu set plu='H13A',label='H13-ETQ'")
        Dim c As conexion = con()
        c.usr.iSistema = clsUsuario.sistema.inventario
        Try
            Assert.True(c.usr.buscar("1"))
            Dim p As New clsProducto(c)
            ' The second argument True searches by label; the asserts expect the PLU that owns the
            ' label.
            p.buscar("H13-ETQ", True)
            Assert.Equal("H13A", p.PLU())
            Assert.True(p.getPrecios("H13A", 1))
            Assert.Equal(200.0, p.precio())
            Assert.Equal(88.0, p.margenval("Q"), 6)
            Assert.Equal(0.5, p.margenminimo("Q"), 6)
            Assert.Equal(100.0, p.SICostoNeto("Q"), 6)
            ' 10 dollars less 1 percent at 8.
            Assert.Equal(79.2, p.costolocal(), 6)
            Assert.Equal("Q", p.moneda())
            ' Searching by PLU must also fill adoQUERY, read here through its Código column.
            p.buscar("H13A", False)
            Assert.Equal("H13A", p.adoQUERY("Código"))
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub PreciosDeOtraUnidadNoTocanLosDeLaPrimera()
        producto("H13K", 10, 20)
        Dim p As New clsProducto(con())
        ' Unit 2 has no detuni row yet. getPrecios still returns True with price 0, and the count
        ' of 2 below shows it adds that unit's row. Unit 1's price stays 20.
        Assert.True(p.getPrecios("H13K", 2))
        Assert.Equal(0.0, p.precio())
        Assert.Equal(20.0, con().executeScalar("select precio from detuni where plu='H13K' and unidad=1"))
        Assert.Equal(2.0, con().executeScalar("select count(*) from detuni where plu='H13K'"))
    End Sub

    <Fact>
    Public Sub DetUniInsertaLeeYActualiza()
        producto("H13B", 10, 20)
        Dim d As New clsDetUni(con())
        d.plu = "H13B" : d.unidad = 2
        Assert.False(d.existe())
        d.precio = 230 : d.moneda = "D" : d.fecha_cambio = DateSerial(2025, 3, 4)
        Assert.True(d.insertar())
        ' limpiar clears the object, so the values checked next can only come from leer reading
        ' the row back, including fecha_cambio.
        d.limpiar() : d.plu = "H13B" : d.unidad = 2
        Assert.True(d.leer())
        Assert.Equal(230.0, d.precio)
        Assert.Equal("D", d.moneda)
        Assert.Equal(DateSerial(2025, 3, 4), d.fecha_cambio)
        d.precio = 240
        Assert.True(d.actualizar())
        Assert.Equal(240.0, con().executeScalar("select precio from detuni where plu='H13B' and unidad=2"))
    End Sub

    <Fact>
    Public Sub CambioDeDetuniQuedaEnPrebitConSuFecha()
        producto("H13P", 10, 20)
        ' Removes earlier runs' rows, so the count below sees only this update.
        sql("delete from prebit where `sql` like '%H13P%'")
        sql("update detuni set precio=21 where plu='H13P'")
        Assert.Equal(1.0, con().executeScalar("select count(*) from prebit where `sql` like '%H13P%' and fecha>=now()-interval 1 minute"))
    End Sub

    <Fact>
    Public Sub ExistenciaEnFechaDeProductoYReceta()
        producto("H13C", 5, 10) : producto("H13D", 2, 4) : producto("H13E", 0, 50)
        ' H13E is a recipe made of 2 H13C and 1 H13D.
        sql("insert into detfor set plu='H13E',envplu='H13C',cantidad=2")
        sql("insert into detfor set plu='H13E',envplu='H13D',cantidad=1")
        mov("H13C", 2, "H13-C1", "2025-03-03", 10, 5)
        mov("H13D", 2, "H13-C1", "2025-03-03", 4, 2)
        mov("H13C", 3, "H13-V1", "2025-03-10", 4, 0)
        Dim c As conexion = con()
        Assert.Equal(10.0, c.getExistencia(TIENDA, "H13C", DateSerial(2025, 3, 5)))
        Assert.Equal(6.0, c.getExistencia(TIENDA, "H13C", DateSerial(2025, 3, 31)))
        ' The recipe's stock is limited by its scarcest part. On March 5 H13C gives 10/2 = 5 and
        ' H13D gives 4/1 = 4, so the result is 4. On March 31 H13C gives 6/2 = 3, so the result is
        ' 3.
        Assert.Equal(4.0, c.getExistencia(TIENDA, "H13E", DateSerial(2025, 3, 5)))
        Assert.Equal(3.0, c.getExistencia(TIENDA, "H13E", DateSerial(2025, 3, 31)))
        sql("update maetie set bodega_consignacion=1130 where tienda=" & TIENDA)
        sql("insert into detmov set tienda=1130,tipodoc=2,documento='H13-C1',plu='H13C',fecha='2025-03-03',movimiento='E',cantidad=2")
        ' With 1130 set as the store's consignment warehouse, passing True adds its 2 units to the
        ' 6 in the store, giving 8.
        Assert.Equal(8.0, c.getExistencia(TIENDA, "H13C", DateSerial(2025, 3, 31), True))
    End Sub

    <Fact>
    Public Sub ExistenciaDeHoyRestaLasVentasPendientes()
        producto("H13L", 1, 2)
        sql("insert into adettra set tienda=" & TIENDA & ",plu='H13L',unidad=1,cantidad=3")
        Dim c As conexion = con()
        Dim bEnLinea As Boolean = c.glb.existencias_enlinea
        ' Turned off for the test and restored in Finally. The pending adettra sale of 3 must then
        ' be subtracted from zero movements, giving −3.
        c.glb.existencias_enlinea = False
        Try
            Assert.Equal(-3.0, c.getExistencia(TIENDA, "H13L", c.fecha()))
            ' A second call must give the same −3, so the pending sale is not subtracted twice.
            Assert.Equal(-3.0, c.getExistencia(TIENDA, "H13L", c.fecha()))
        Finally
            c.glb.existencias_enlinea = bEnLinea
        End Try
    End Sub

    <Fact>
    Public Sub UltimoFisicoYUltimoCierre()
        producto("H13F", 1, 2)
        mov("H13F", 1, "H13-F1", "2025-04-02", 5, 1)
        sql("delete from maedoc where tienda=" & TIENDA)
        sql("insert into maedoc set tienda=" & TIENDA & ",tipodoc=1,documento='H13-F1',fecha='2025-04-02',fisicototal='S'")
        sql("delete from cierre_maestro where tienda=" & TIENDA)
        sql("insert into cierre_maestro set tienda=" & TIENDA & ",fecha='2025-04-30',cerrado='S'")
        Dim c As conexion = con()
        ' Asked from April 1, the lookups must return the April 2 physical count and the April 30
        ' close.
        Assert.Equal(DateSerial(2025, 4, 2), c.ultimoFisicoPLU(TIENDA, "H13F"))
        Assert.Equal(DateSerial(2025, 4, 2), c.getUltimoFisico(TIENDA, DateSerial(2025, 4, 1)))
        Assert.Equal(DateSerial(2025, 4, 30), c.getUltimoCierre(TIENDA, DateSerial(2025, 4, 1)))
    End Sub

    <Fact>
    Public Sub CostoPromedioDelMesYUltimoCosto()
        producto("H13G", 99, 150)
        mov("H13G", 2, "H13-C2", "2025-05-03", 10, 50)
        mov("H13G", 2, "H13-C3", "2025-05-20", 10, 60)
        mov("H13G", 3, "H13-V2", "2025-05-25", 4, 0)
        Dim c As conexion = con()
        Dim bPromedio As Boolean = c.glb.costopromedio
        c.glb.costopromedio = True
        Try
            ' Purchases of 10 at 50 and 10 at 60 average (500 + 600) / 20 = 55; the sale does not
            ' change it.
            Assert.Equal(55.0, c.getCostoPromedio("H13G", "2025-05"), 6)
        Finally
            c.glb.costopromedio = bPromedio
        End Try
        Dim nBruto, nDescuento, nCosto As Double
        ' The latest purchase up to May 31 costs 60 before tax. nCosto comes back through the
        ' ByRef argument as 60 × 1.12 = 67.2.
        Assert.Equal(60.0, c.getUltimoCosto("H13G", DateSerial(2025, 5, 31), TIENDA, nBruto, nDescuento, nCosto), 6)
        Assert.Equal(67.2, nCosto, 6)
    End Sub

    <Fact>
    Public Sub CostoPromedioApagadoDaElUltimoCostoDelPeriodo()
        producto("H13M", 99, 150)
        mov("H13M", 2, "H13-C5", "2025-01-10", 5, 10)
        mov("H13M", 2, "H13-C6", "2025-03-10", 5, 30)
        Dim c As conexion = con()
        Dim bPromedio As Boolean = c.glb.costopromedio
        c.glb.costopromedio = False
        Try
            ' With averaging off, the January period returns the January purchase cost 10, not the
            ' March cost 30.
            Assert.Equal(10.0, c.getCostoPromedio("H13M", "2025-01"), 6)
        Finally
            c.glb.costopromedio = bPromedio
        End Try
    End Sub

    <Fact>
    Public Sub CostoPromedioSeEstampaEnElDocumento()
        producto("H13H", 99, 150)
        mov("H13H", 2, "H13-C7", "2025-06-03", 10, 40)
        mov("H13H", 2, "H13-C8", "2025-06-04", 10, 50)
        mov("H13H", 3, "H13-V3", "2025-06-25", 4, 0)
        Dim c As conexion = con()
        ' The sale line must receive the average (10 × 40 + 10 × 50) / 20 = 45 in its promedio
        ' column.
        c.setCostoPromedio(TIENDA, 3, "H13-V3", True)
        Assert.Equal(45.0, c.executeScalar("select promedio from detmov where documento='H13-V3'"), 6)
    End Sub

    <Fact>
    Public Sub KardexGuardaSaldoYValorEnCadaMovimiento()
        producto("H13N", 0, 50)
        mov("H13N", 2, "H13-C9", "2025-08-01", 10, 20)
        mov("H13N", 2, "H13-C10", "2025-08-05", 10, 30)
        mov("H13N", 3, "H13-V4", "2025-08-09", 5, 0)
        Dim c As conexion = con()
        Dim bPromedio As Boolean = c.glb.costopromedio
        c.glb.costopromedio = True
        Try
            ' Buying 10 at 20 and 10 at 30 gives 500 for 20 units, an average of 25.
            Assert.Equal(25.0, c.oldCostoPromedio("H13N", DateSerial(2025, 8, 31), 0, 1, False), 6)
        Finally
            c.glb.costopromedio = bPromedio
        End Try
        Assert.Equal("10,20,15", c.executeString("select group_concat(saldo order by id) from detmov where plu='H13N'"))
        ' The running value per line: 10 × 20 = 200, then 200 + 300 = 500, then after the sale 15
        ' × 25 = 375.
        Assert.Equal("200,500,375", c.executeString("select group_concat(saldo_valor order by id) from detmov where plu='H13N'"))
    End Sub

    <Fact>
    Public Sub DocumentoSeEliminaConSusLineas()
        producto("H13O", 1, 2)
        mov("H13O", 3, "H13-V9", "2025-09-01", 1, 0)
        sql("delete from maedoc where tienda=" & TIENDA & " and documento='H13-V9'")
        sql("insert into maedoc set tienda=" & TIENDA & ",tipodoc=3,documento='H13-V9',fecha='2025-09-01'")
        Dim c As conexion = con()
        ' detmovEliminar takes the select that picks the lines; maeDocEliminar then removes the
        ' header. Both counts must end at zero.
        Assert.True(c.detmovEliminar("select * from detmov where tienda=" & TIENDA & " and tipodoc=3 and documento='H13-V9'"))
        Assert.True(c.maeDocEliminar(TIENDA, 3, "H13-V9"))
        Assert.Equal(0.0, c.executeScalar("select (select count(*) from detmov where documento='H13-V9')+(select count(*) from maedoc where documento='H13-V9')"))
    End Sub

    <Fact>
    Public Sub RegistroLlevaLaFechaDeLaFila()
        producto("H13Q", 1, 2)
        mov("H13Q", 2, "H13-C11", "2025-09-02", 1, 1)
        Dim r As clsRegistro = con().getRegistro(con().tabla("select fecha from detmov where plu='H13Q'"), False)
        ' The text of the fecha field must start with the ISO form of the row's date.
        Assert.StartsWith("2025-09-02", r("fecha").text)
    End Sub

    <Fact>
    Public Sub EliminaProductoSinUsoYRechazaUnoUsado()
        producto("H13I", 1, 2) : producto("H13J", 1, 2)
        sql("insert into detplu set plu='H13I',label='H13-I'")
        sql("insert into existencias_tienda set tienda=" & TIENDA & ",plu='H13I'")
        mov("H13J", 2, "H13-C12", "2025-07-01", 1, 1)
        Dim c As conexion = con()
        Dim p As New clsProducto(c)
        Dim sErrores As String = ""
        ' H13I has a label and a stock row but no movements, so eliminar succeeds and removes it
        ' from all four tables.
        Assert.True(p.eliminar("H13I", False, sErrores))
        Assert.Equal(0.0, c.executeScalar("select (select count(*) from maeplu where plu='H13I')+(select count(*) from detplu where plu='H13I')+(select count(*) from detuni where plu='H13I')+(select count(*) from existencias_tienda where plu='H13I')"))
        ' H13J has a purchase movement: eliminar returns False, reports a message containing
        ' "existencia" in sErrores and keeps the maeplu row.
        Assert.False(p.eliminar("H13J", False, sErrores))
        Assert.Contains("existencia", sErrores)
        Assert.Equal(1.0, c.executeScalar("select count(*) from maeplu where plu='H13J'"))
    End Sub
End Class
