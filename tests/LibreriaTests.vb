''' <summary>
''' Libreria's shared jobs as a calling program reaches them: users, cashiers, settings and the
''' structure upkeep of conexion. Own data: users/cashiers 110x, store 110, tables h10_*.
''' </summary>
Public Class LibreriaTests
    ''' <summary>
    ''' Other tests build their tables from this text with string Replace: they swap the table name,
    ''' drop the `nombre` column clause or extend the `codigo` key clause. Replace does nothing when
    ''' the text doesn't match, so changing the spelling of those clauses here quietly changes what
    ''' those tests create.
    ''' </summary>
    Private Const TABLA As String = "CREATE TABLE `h10_tabla` ( `id` bigint(20) NOT NULL AUTO_INCREMENT, `codigo` int(11) NOT NULL DEFAULT '0', `nombre` varchar(40) DEFAULT NULL, `fecha` date DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `codigo` (`codigo`)) ENGINE=MyISAM DEFAULT CHARSET=latin1"

    ''' <summary>
    ''' Runs one statement on a fresh con() and fails the test at once if executeNonQuery returns
    ''' False, so a broken setup never reaches the asserts.
    ''' </summary>
    Private Sub sql(ByVal sSQL As String)
        Assert.True(con().executeNonQuery(sSQL))
    End Sub

    ''' <summary>
    ''' Drops the table named inside the CREATE text, found with getTabla, and then creates it with
    ''' tablaCrear. Each test therefore starts on an empty table of exactly that structure, even
    ''' when an earlier run left rows or columns behind.
    ''' </summary>
    Private Function nueva(ByVal sCreate As String) As conexion
        Dim c As conexion = con()
        sql("DROP TABLE IF EXISTS " & c.getTabla(sCreate))
        c.tablaCrear(sCreate)
        Return c
    End Function

    ''' <summary>
    ''' Writes a maeusr row whose password is its own number and whose modcosto is 1. It then gives
    ''' the user the 'mnutra' function only when bTraslados is set, and switches the connection's
    ''' user to the inventory system. The tests that use it restore the connection with conFirmado
    ''' in a Finally block.
    ''' </summary>
    Private Function usuarioInventario(ByVal nUsuario As Integer, ByVal bTraslados As Boolean) As conexion
        Dim c As conexion = con()
        ' replace rather than insert, so a rerun overwrites the same user row instead of failing
        ' on the duplicate.
        sql("replace into maeusr set usuario=" & nUsuario & ",nombre='INVENTARIO " & nUsuario & "',clave='" & nUsuario & "',modcosto=1,status='A'")
        ' The user's functions are cleared first, so a grant from an earlier run cannot make user
        ' 1103 look authorised.
        sql("delete from detusr where usuario=" & nUsuario)
        If bTraslados Then sql("insert into detusr set usuario=" & nUsuario & ",funcion='mnutra'")
        c.usr.iSistema = clsUsuario.sistema.inventario
        Return c
    End Function

    <Fact>
    Public Sub MaeUsrBuscaPorNombreYLeePermisos()
        Dim c As conexion = usuarioInventario(1101, False)
        Try
            Dim u As New clsMaeUsr(c)
            ' The name is searched in lower case while the row stores it in upper case, so buscar
            ' has to match it whatever the case.
            Assert.True(u.buscar("inventario 1101"))
            Assert.Equal(1101.0, u.usuario)
            Assert.Equal(1, u.modcosto)
            ' No user 1199 is written, so buscar must return False.
            Assert.False(u.buscar("1199"))
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub UsuarioDeInventarioFirmaYTieneTraslados()
        Dim c As conexion = usuarioInventario(1102, True)
        Try
            Assert.True(c.usr.buscar("1102") AndAlso c.usr.clave() = "1102" AndAlso c.usr.estaActivo())
            Assert.Equal("INVENTARIO 1102", c.usr.nombre())
            Assert.True(c.usr.trasladosAutorizado())
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub UsuarioSinLaFuncionNoTieneTraslados()
        Dim c As conexion = usuarioInventario(1103, False)
        Try
            Assert.True(c.usr.buscar("1103"))
            Assert.False(c.usr.trasladosAutorizado())
        Finally
            conFirmado()
        End Try
    End Sub

    <Fact>
    Public Sub MaeCajEstructuraDejaLaTablaYBuscaAlCajero()
        Dim c As conexion = con()
        sql("replace into maecaj set cajero=1104,nombre='CAJERO H10',clave='9',tienda=110,activo='N'")
        ' The CREATE text is read before and after estructura. Equal texts show that estructura
        ' leaves an existing maecaj unchanged.
        Dim antes As String = c.showCreateTable("maecaj")
        Dim caj As New clsMaeCaj(c)
        caj.estructura()
        Assert.Equal(antes, c.showCreateTable("maecaj"))
        Assert.True(caj.buscar("cajero h10"))
        Assert.Equal(110.0, caj.tienda)
        Assert.Equal("N", caj.activo)
        ' The same number in another store is another cashier, loaded from its own row.
        sql("replace into maecaj set cajero=1104,nombre='OTRO H10',clave='8',tienda=111,activo='S'")
        Assert.True(caj.buscar("otro h10"))
        Assert.Equal(111.0, caj.tienda)
        Assert.Equal("8", caj.clave)
        ' Searching the first name again must bring back clave 9. This shows that buscar reloads
        ' every field rather than keeping values from the previous match.
        Assert.True(caj.buscar("cajero h10"))
        Assert.Equal("9", caj.clave)
    End Sub

    <Fact>
    Public Sub ParametrosGlobalesDanLaEmpresaDeLaTienda()
        Dim c As conexion = con()
        sql("replace into maetie set tienda=110,empresa='EMPRESA H10',nombre='COMERCIAL H10'")
        ' The default member of glb, given store 110, returns that store's empresa.
        Assert.Equal("EMPRESA H10", c.glb(110))
        Assert.Equal("COMERCIAL H10", c.glb.tiquete_comercial(110))
        ' With accounting on and the distribution sales table in its database, it is a distributor.
        sql("update parametros_globales set activarcontabilidad=1,odbcconta='DATABASE=" & c.base & ";'")
        Try
            Assert.True(New clsParametrosGlobales(c, Application.StartupPath & "\" & Application.ProductName & "odbc.txt").esDistribuidora)
        Finally
            sql("update parametros_globales set activarcontabilidad=0,odbcconta=''")
        End Try
    End Sub

    <Fact>
    Public Sub ConsultasCierranSuConexionYLeenElServerId()
        Dim c As conexion = con()
        ' Counts the server connections open on the test database, so any connection a helper
        ' leaves behind shows up as a higher count.
        Dim sCuenta As String = "select count(*) from information_schema.processlist where db=" & mb.texto(c.base)
        Dim nAntes As Double = c.executeScalar(sCuenta), s As String
        ' Each round calls exe, executeScalar, executeString and executeDate once; s only exists
        ' to make the calls. After five rounds the count must equal nAntes.
        For i As Integer = 1 To 5
            s = c.exe("select 1") & c.executeScalar("select 1") & c.executeString("select 'a'") & c.executeDate("select now()")
        Next
        Assert.Equal(nAntes, c.executeScalar(sCuenta))
        Assert.Equal(CInt(c.executeScalar("select @@server_id")), c.serverId)
    End Sub

    <Fact>
    Public Sub ParametrosCajaLeeLaFilaDeEstaComputadora()
        ' Expects the row the test database holds for this computer: store 1 and printer TIQUETE.
        Dim caj As New clsParametrosCaja(con())
        Assert.Equal(1.0, caj.tienda)
        Assert.Equal("TIQUETE", caj.tiquete_impresora)
    End Sub

    <Fact>
    Public Sub ParametrosAplicacionDanElPrograma()
        Dim apl As New clsParametrosAplicacion
        ' Joining exePath, the directory separator and exeName must rebuild the full executable
        ' path.
        Assert.Equal(Application.ExecutablePath, apl.exePath & IO.Path.DirectorySeparatorChar & apl.exeName)
        Assert.Equal(Net.Dns.GetHostName(), apl.pcHostName)
    End Sub

    <Fact>
    Public Sub MensajesGrabaElEventoDeAuditoria()
        Dim c As conexion = con()
        c.msg.evento("H10", 110, 5, "mensaje h10", 1105)
        ' Ordered newest first, because every run adds another row with the same text; the asserts
        ' then read the first row. The value 5 passed to evento is the one expected back in caja.
        Dim t As clsDataTable = c("select * from mensajitos_auditoria where mensaje_texto='mensaje h10' order by id desc")
        Assert.Equal(5.0, t.valor("caja"))
        Assert.Equal(c.apl.pcHostName, t("computadora"))
        Assert.StartsWith(c.apl.exeName & " ", t("programa"))
    End Sub

    <Fact>
    Public Sub TablaCrearYSincronizarAgreganCampoEIndice()
        ' The table is first created without the nombre column, by cutting that clause out of
        ' TABLA.
        Dim c As conexion = nueva(Replace(TABLA, " `nombre` varchar(40) DEFAULT NULL,", ""))
        Assert.True(c.tablaExiste("h10_tabla"))
        ' tablaCrear on a table that already exists, given a fuller definition, must add the
        ' missing column and the new index rather than fail.
        Assert.True(c.tablaCrear(TABLA.Replace("`codigo` (`codigo`)", "`codigo` (`codigo`), KEY `nombre` (`nombre`)")))
        Dim s As String = c.showCreateTable("h10_tabla")
        ' The expected text follows the spelling showCreateTable returns, with lower-case default
        ' and upper-case NULL.
        Assert.Contains("`nombre` varchar(40) default NULL", s)
        Assert.Contains("KEY `nombre` (`nombre`)", s)
        ' A view keeps the case of its texts.
        Assert.True(c.tablaCrear("create view H10_VISTA as select 'abc' as texto"))
        Assert.Equal("abc", c.executeString("select texto from H10_VISTA"))
    End Sub

    <Fact>
    Public Sub ShowCreateTableDeUnaTablaQueNoExiste()
        ' A missing table gives a bare "create table" line with its name rather than an empty
        ' string or an error.
        Assert.Equal("create table h10_no_existe", con().showCreateTable("h10_no_existe"))
        Assert.False(con().tablaExiste("melrevo_test.h10_no_existe"))
    End Sub

    <Fact>
    Public Sub ShowCreateTableConUnTimestamp()
        Dim c As conexion = nueva("CREATE TABLE `h10_ts` ( `id` bigint(20) NOT NULL AUTO_INCREMENT, `ts` timestamp NULL DEFAULT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=latin1")
        Assert.Contains("`ts` timestamp null default NULL", c.showCreateTable("h10_ts"))
    End Sub

    <Fact>
    Public Sub ReplaceRegistroInsertaYLuegoActualiza()
        Dim c As conexion = nueva(TABLA.Replace("h10_tabla", "h10_replace"))
        ' Arguments after the table, where clause, False and "" are field and value pairs. The
        ' first call finds no codigo=3 and inserts the row.
        Assert.True(c.ReplaceRegistro("h10_replace", "codigo=3", False, "", "codigo", "3", "nombre", "TRES", "fecha", "2026-01-02"))
        Assert.Equal("TRES 2026-01-02", c.executeString("select concat(nombre,' ',fecha) from h10_replace where codigo=3"))
        ' Same where clause again: the row is updated in place, so the count stays 1 and the name
        ' becomes TRES BIS.
        Assert.True(c.ReplaceRegistro("h10_replace", "codigo=3", False, "", "codigo", "3", "nombre", "TRES BIS"))
        Assert.Equal("1 TRES BIS", c.executeString("select concat(count(*),' ',max(nombre)) from h10_replace"))
    End Sub

    <Fact>
    Public Sub CrearIDAgregaUnIDUnicoAutonumerico()
        Dim c As conexion = nueva("CREATE TABLE `h10_sinid` ( `codigo` int(11) NOT NULL DEFAULT '0', UNIQUE KEY `codigo` (`codigo`)) ENGINE=MyISAM DEFAULT CHARSET=latin1")
        ' The table has no ID column. crearID must add an unsigned auto_increment bigint ID with a
        ' unique key of its own.
        Assert.True(c.crearID("h10_sinid"))
        Assert.Contains("`ID` bigint(20) unsigned NOT NULL auto_increment", c.showCreateTable("h10_sinid"))
        Assert.Contains("UNIQUE KEY `ID` (`ID`)", c.showCreateTable("h10_sinid"))
    End Sub

    <Fact>
    Public Sub CrearIDMiraLaLlaveDelIDYNoLaPrimera()
        ' The table's only key is a non-unique one on another column; ID has no key yet.
        Dim c As conexion = nueva("CREATE TABLE `h10_idsinllave` ( `ID` bigint(20) unsigned NOT NULL, `nombre` varchar(20) NOT NULL DEFAULT '', KEY `nombre` (`nombre`)) ENGINE=MyISAM DEFAULT CHARSET=latin1")
        Assert.True(c.crearID("h10_idsinllave"))
        Assert.Contains("UNIQUE KEY `ID` (`ID`)", c.showCreateTable("h10_idsinllave"))
    End Sub

    <Fact>
    Public Sub GridCrearCatalogaLosCamposDeLaTabla()
        Dim c As conexion = nueva(TABLA.Replace("h10_tabla", "h10_grid"))
        ' Clears earlier catalog rows, so group_concat sees only what gridCrear writes now.
        sql("delete from grd_detalle where catalogo='h10_grid'")
        Assert.True(c.gridCrear("h10_grid", "Prueba h10", "h10_grid"))
        ' Fields must be catalogued in table order. The date column must get type F.
        Assert.Equal("id,codigo,nombre,fecha", c.executeString("select group_concat(campo order by orden) from grd_detalle where catalogo='h10_grid'"))
        Assert.Equal("F", c.executeString("select tipo from grd_detalle where catalogo='h10_grid' and campo='fecha'"))
    End Sub

    <Fact>
    Public Sub GRDPorUsuarioCopiaLasColumnasAlUsuario()
        Dim c As conexion = con()
        sql("delete from maegrd where funcion='H10'")
        sql("delete from detgrd where funcion='H10'")
        ' The second column has an empty campo and is titled Total. The expected result shows that
        ' it reaches detgrd with its title as campo.
        sql("insert into maegrd (funcion,orden,base,tabla,campo,llave,titulo) values ('H10',1,'b','maeplu','plu','plu','Código'),('H10',2,'b','maeplu','','','Total')")
        c.GRDPorUsuario(1106, "H10")
        ' Called twice on purpose: the expected "plu,Total" shows that the second call adds no
        ' duplicate columns.
        c.GRDPorUsuario(1106, "H10")
        Assert.Equal("plu,Total", c.executeString("select group_concat(campo order by orden) from detgrd where usuario=1106 and funcion='H10'"))
    End Sub

    <Fact>
    Public Sub LlenarCboSeleccionaElDefaultYDevuelveElLargo()
        Dim c As conexion = nueva(TABLA.Replace("h10_tabla", "h10_cbo"))
        sql("insert into h10_cbo (codigo,nombre) values (1,'UNO'),(2,'DOSCIENTOS')")
        Dim cbo As New ComboBox, nLargo As Integer
        ' The default "doscientos" matches 'DOSCIENTOS' whatever the case, so index 1 is selected.
        ' nLargo returns 10, the length of 'DOSCIENTOS', the longest item.
        c.llenarCbo(cbo, "select nombre from h10_cbo order by codigo", , "doscientos", nLargo)
        Assert.Equal(2, cbo.Items.Count)
        Assert.Equal(1, cbo.SelectedIndex)
        Assert.Equal(10, nLargo)
    End Sub

    <Fact>
    Public Sub LlenarCboBuscaElDefaultEnOtroCampo()
        Dim c As conexion = nueva(TABLA.Replace("h10_tabla", "h10_cbo2"))
        sql("insert into h10_cbo2 (codigo,nombre) values (1,'UNO'),(2,'DOS')")
        Dim cbo As New ComboBox
        ' The third argument names codigo as the field the default is matched in. The value "2"
        ' selects the row whose first column, DOS, is shown.
        c.llenarCbo(cbo, "select nombre,codigo from h10_cbo2 order by codigo", "codigo", "2")
        Assert.Equal("DOS", cbo.Text)
    End Sub

    <Fact>
    Public Sub ProximaLlaveDaLaSiguienteOElHueco()
        Dim c As conexion = nueva(TABLA.Replace("h10_tabla", "h10_llave"))
        ' An empty table gives 1.
        Assert.Equal(1.0, c.proximaLlave("h10_llave", "codigo", True, 0, 999, ""))
        sql("insert into h10_llave (codigo) values (1),(2),(4)")
        ' With keys 1, 2 and 4, True gives the number after the highest, 5. False gives the first
        ' gap, 3.
        Assert.Equal(5.0, c.proximaLlave("h10_llave", "codigo", True, 0, 999, ""))
        Assert.Equal(3.0, c.proximaLlave("h10_llave", "codigo", False, 0, 999, ""))
    End Sub

    <Fact>
    Public Sub GetTipoNombraElTipoDeUnaColumna()
        Assert.Equal("Numérico", con().getTipo(GetType(Integer)))
        Assert.Equal("Caracter", con().getTipo(GetType(String)))
        Assert.Equal("Fecha", con().getTipo(GetType(Date)))
    End Sub
End Class
