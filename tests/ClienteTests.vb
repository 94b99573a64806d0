''' <summary>
''' The customer record (clsCliente) and overdue receivables (conexion.hayFacturasVencidas) as a
''' calling program reaches them. Own data: maecli codes 11000000xx, NIT H11-x, group H11, POS
''' serie H11.
''' </summary>
Public Class ClienteTests
    ''' <summary>
    ''' Each setup statement is asserted, so a failed insert or delete stops the test at once
    ''' instead of showing up later as a wrong balance.
    ''' </summary>
    Private Sub sql(ByVal sSQL As String)
        Assert.True(con().executeNonQuery(sSQL))
    End Sub

    ''' <summary>The accounting directory in this same database, group H11.</summary>
    Private Function conta() As conexion
        ' Turns on the accounting path on the shared signed-in connection, with odbcconta naming
        ' this same database and codgrupo selecting the test's own group H11.
        Dim c As conexion = conFirmado()
        c.glb.activarcontabilidad = True : c.glb.odbcconta = "DATABASE=" & c.base & ";" : c.glb.codgrupo = "H11"
        ' replace keeps a single CLIENTES classification row across reruns, and escliente=1 marks
        ' it as the customer classification that clienteConta files its entries under.
        sql("replace into gruclasificaciones set codgrupo='H11',codclasifica='CLIENTES',descripcion='CLIENTES',escliente=1")
        Return c
    End Function

    ''' <summary>
    ''' con() and conFirmado return the same module-level connection, so these flags would carry
    ''' into every later test unless reset; each accounting test calls this from Finally.
    ''' </summary>
    Private Sub sinConta()
        con().glb.activarcontabilidad = False : con().glb.odbcconta = "" : con().glb.codgrupo = ""
    End Sub

    ''' <summary>A directory customer with an invoice of 1000 from January, 400 of it paid, and a recent one of 200.</summary>
    Private Sub clienteConta(ByVal sCodigo As String, ByVal nLimite As Double)
        ' Deleting before inserting lets the test rerun on the same database without duplicate
        ' rows.
        sql("delete from grudirectorio where codgrupo='H11' and coddirectorio='" & sCodigo & "'")
        sql("insert into grudirectorio set codgrupo='H11',coddirectorio='" & sCodigo & "',nombredirectorio='CLIENTE " & sCodigo & "',nit='H11-" & sCodigo & "',limite_cr_cxc=" & nLimite & ",dias_cr_cxc=30")
        sql("replace into grudirectorioclasifica set codgrupo='H11',coddirectorio='" & sCodigo & "',codclasifica='CLIENTES'")
        ' The applications are matched through the 'H11-code-' keytra prefix and removed before
        ' the transacciones rows they refer to.
        sql("delete from transacciones_aplica where keytra like 'H11-" & sCodigo & "-%'")
        sql("delete from transacciones where codgrupo='H11' and coddirectorio='" & sCodigo & "'")
        ' Invoice 1 is old and worth 1000, and invoice 2 is dated today and worth 200; with
        ' dias_cr_cxc=30, only invoice 1 is past its credit term.
        sql("insert into transacciones (codgrupo,coddirectorio,keytra,codsistema,fecha,fecmov,serie,numero,valor,valordocml,usactacorriente,filectacorriente) values " &
            "('H11','" & sCodigo & "','H11-" & sCodigo & "-1','POS','2026-01-15','2026-01-15','H11','1',1000,1000,'C','CXCMOVDE')," &
            "('H11','" & sCodigo & "','H11-" & sCodigo & "-2','POS',current_date,current_date,'H11','2',200,200,'C','CXCMOVDE')")
        ' Applies 400 to invoice 1 through its keytra, leaving 1000 - 400 = 600 pending on it.
        sql("insert into transacciones_aplica set keytra='H11-" & sCodigo & "-1',montodocml=400")
    End Sub

    <Fact>
    Public Sub BuscaEnMaecliPorCodigoYPorNitConSuDisponible()
        Dim c As conexion = conFirmado()
        sql("replace into maecli set tarjeta='1100000001',nombre='TIENDA H11',nit='H11-1',limite=2000,codvendedor='01'")
        ' hdetmed rows are plain inserts, so payments from earlier runs for serie H11 are cleared
        ' first or they would add up.
        sql("delete from hdetmed where serie='H11'")
        sql("replace into hmaetra set tienda=" & c.caj.tienda & ",caja=1,tipo=1,serie='H11',transac=1,tarjeta='1100000001',fecha='2026-03-01'")
        sql("insert into hdetmed set tienda=" & c.caj.tienda & ",caja=1,tipo=1,serie='H11',transac=1,media=2,monto=500")
        sql("insert into hdetmed set tienda=" & c.caj.tienda & ",caja=1,tipo=1,serie='H11',transac=1,media=1,monto=300")
        Dim cli As New clsCliente(c)
        cli.buscar("1100000001")
        Assert.Equal("TIENDA H11", cli.nombre)
        Assert.Equal("JULIA MÉNDEZ", cli.vendedorNombre)
        Assert.Equal(0.0, cli.dias_credito)
        ' Only the media 2 line counts against the limit: 2000 - 500 = 1500, and the media 1
        ' payment of 300 leaves it unchanged.
        Assert.Equal(1500.0, cli.disponible())
        cli.buscar("H11-1")
        Assert.Equal("1100000001", cli.idCliente)
    End Sub

    <Fact>
    Public Sub NuevoAddCreaElClienteConElSiguienteCodigo()
        Dim cli As New clsCliente(conFirmado())
        ' nuevo only proposes the next code; nuevoAdd creates the record with that same code,
        ' after which nuevo proposes one more.
        Dim sSiguiente As String = cli.nuevo()
        Assert.Equal(sSiguiente, cli.nuevoAdd())
        Assert.False(cli.eof)
        Assert.Equal(mb.Valor(sSiguiente) + 1, mb.Valor(cli.nuevo()))
    End Sub

    <Fact>
    Public Sub AddGuardaElNitQueNoSeEncontro()
        ' Both keys are cleared, so the NIT search is sure to miss.
        sql("delete from maecli where tarjeta='1100000002' or nit='H11-2'")
        Dim cli As New clsCliente(conFirmado())
        cli.buscar("H11-2")
        Assert.True(cli.eof)
        ' After the missed search, Add is given only the code and still stores the NIT that was
        ' searched for.
        Assert.True(cli.Add("1100000002"))
        Assert.Equal("H11-2", cli.nit)
    End Sub

    <Fact>
    Public Sub LetClienteDaElRegistroCrudo()
        sql("replace into maecli set tarjeta='1100000003',nombre='CRUDO H11',nit='H11-3'")
        Dim cli As New clsCliente(conFirmado())
        cli.usaMAECLI = "S"
        Assert.True(cli.letCliente("1100000003"))
        Assert.Equal("1100000003", cli.getcodigo().text)
        Assert.Equal("CRUDO H11", cli.getNombre().text)
        ' The default indexer returns the field by name, and Comillas gives its value as a quoted
        ' SQL literal.
        Assert.Equal("'H11-3'", cli("NIT").Comillas)
    End Sub

    <Fact>
    Public Sub ConsultaYQueryPorAlias()
        sql("replace into maecli set tarjeta='1100000004',nombre='ALIAS H11',nit='H11-4'")
        Dim cli As New clsCliente(conFirmado())
        Assert.Equal(1, cli.getConsulta(cli.getAlias("nit") & "='H11-4'").recordCount)
        ' getQuery returns the row, read here by its idcliente alias, and also fills the object's
        ' properties, as the next two assertions check.
        Assert.Equal("1100000004", cli.getQuery(cli.getAlias("Cliente") & "='1100000004'")("idcliente"))
        Assert.Equal("ALIAS H11", cli.nombre)
        Assert.Equal(0.0, cli.dias_credito)
    End Sub

    <Fact>
    Public Sub FichaYCodigoPostalDelCliente()
        sql("delete from clientes_ficha where codgrupo='' and coddirectorio='1100000005'")
        sql("insert into clientes_ficha set codgrupo='',coddirectorio='1100000005',depto=1,zona='10',muni=3,escapital='S',canal='002'")
        Dim cli As New clsCliente(conFirmado())
        cli.idCliente = "1100000005"
        cli.fichaLeer()
        Assert.False(cli.fichaEof)
        Assert.Equal("002", cli.canal)
        ' "01010" is the code these seeded depto, zona, muni and escapital values must give.
        Assert.Equal("01010", cli.direccionCodigoPostalActual())
    End Sub

    <Fact>
    Public Sub DireccionConstruida()
        Dim cli As New clsCliente(con())
        ' Only filled positions appear: 5 and A form the street, 12 and 34 are joined by a dash, 1
        ' becomes "Zona 1", and X follows after " ,".
        Assert.Equal("5 Avenida A 12-34 Zona 1 ,X", cli.direccionConstruir(True, "5", "A", "12", "", "34", "", "", "", "", "", "", "1", "", "", "", "", "X", ""))
    End Sub

    <Fact>
    Public Sub BuscaEnElDirectorioContableConSuDisponible()
        Dim c As conexion = conta()
        Try
            clienteConta("1100000006", 3000)
            Dim cli As New clsCliente(c)
            ' The directory NIT is 'H11-' plus the code, as clienteConta stores it, and the search
            ' returns the directory code as idCliente.
            cli.buscar("H11-1100000006")
            Assert.Equal("1100000006", cli.idCliente)
            Assert.Equal(30.0, cli.dias_credito)
            ' 3000 - 1000 - 200 = 1800: both invoice values are taken from the limit, and the 400
            ' applied to invoice 1 does not enter it.
            Assert.Equal(1800.0, cli.disponible())
        Finally
            sinConta()
        End Try
    End Sub

    <Fact>
    Public Sub FacturasVencidasDelCliente()
        Dim c As conexion = conta()
        Try
            clienteConta("1100000007", 3000)
            Dim cli As New clsCliente(c)
            cli.buscar("1100000007")
            Assert.True(cli.hayFacturasVencidas(False))
            ' The result table is per user, suffixed with the user's code, and holds only invoice
            ' 1 with its 600 pending.
            Assert.Equal("1:600:VENCIDA", c.executeString("select group_concat(concat(numero,':',pendiente,':',estado)) from tmpfacturasvencidas" & c.usr.codigo))
            ' With both invoices dated today, none is past 30 days, so the same check turns false.
            sql("update transacciones set fecha=current_date where codgrupo='H11' and coddirectorio='1100000007'")
            Assert.False(cli.hayFacturasVencidas(False))
        Finally
            sinConta()
        End Try
    End Sub

    <Fact>
    Public Sub VisitasLeerNoArrastraElDiaAnterior()
        Dim c As conexion = conta()
        Try
            sql("delete from rdvd_control_de_visitas where codgrupo='H11'")
            sql("insert into rdvd_control_de_visitas (codgrupo,coddirectorio,semana_visita,jueves) values ('H11','1100000008',2,1),('H11','1100000009',3,0)")
            Dim cli As New clsCliente(c)
            cli.idCliente = "1100000008"
            cli.visitasLeer()
            Assert.Equal(4, cli.visitaDia)
            cli.idCliente = "1100000009"
            ' Customer 9 has no day flag, so visitaDia must come back 0 rather than the 4 kept
            ' from the previous read on the same object.
            cli.visitasLeer()
            Assert.Equal(3, cli.visitaSemana)
            Assert.Equal(0, cli.visitaDia)
        Finally
            sinConta()
        End Try
    End Sub

    <Fact>
    Public Sub SucursalRemotaLeeDeLaCentral()
        Dim c As conexion = conta()
        Try
            clienteConta("1100000010", 3000)
            sql("replace into rdvd_venta_distribucion set codgrupo='H11',coddirectorio='1100000010',limite_cr_cxc=2500")
            sql("insert into parametros_sincronizacion set esmaestro='S',sincroniza='S'")
            ' The central connection string points back at this same database, so central reads
            ' see the rows seeded above.
            c.glb.odbccentral = "SERVER=127.0.0.1;DATABASE=" & c.base & ";UID=" & c.usuario & ";PWD=" & c.clave & ";"
            Dim cli As New clsCliente(c)
            cli.buscar("1100000010")
            ' The distribution row's 2500 limit is used instead of the directory's 3000: 2500 -
            ' 1000 - 200 = 1300.
            Assert.Equal(1300.0, cli.disponible())
            Assert.True(cli.hayFacturasVencidas(False))
            Assert.Equal("1:600", c.executeString("select group_concat(concat(numero,':',pendiente)) from tmpfacturasvencidas" & c.usr.codigo))
        Finally
            ' Cleanup undoes the setup on the shared connection: the synchronisation row, the
            ' central string, then the accounting flags.
            sql("delete from parametros_sincronizacion where esmaestro='S' and sincroniza='S'")
            con().glb.odbccentral = ""
            sinConta()
        End Try
    End Sub
End Class
