Imports MySql.Data.MySqlClient
Imports melreVo

''' <summary>
''' The catalogues Sastres, Tipos and Estado as frmCatalogo's grid drives them: estructura registers
''' the grid, the grid's DataSet carries the grd_detalle titles, Grabar hands it to actualizarLote.
''' Each test uses its own codes (7xx) so the seeded rows stay as they are.
''' </summary>
Public Class CatalogoTests
    ''' <summary>The DataSet as mbGrid.refrescar fills it: one column per grd_detalle row, named by its title.</summary>
    Private Function dsGrid(ByVal sCatalogo As String, ByVal sTabla As String, ByVal sWhere As String) As DataSet
        Dim dt As clsDataTable = con().tabla("select campo,titulo from grd_detalle where catalogo=" & mb.texto(sCatalogo) & " order by orden")
        Dim sCampos As String = ""
        While Not dt.eof
            sCampos &= IIf(sCampos = "", "", ",") & dt("campo") & " as `" & dt("titulo") & "`"
            dt.moveNext()
        End While
        Dim ds As New DataSet
        Dim da As New MySqlDataAdapter("select " & sCampos & " from " & sTabla & " where " & sWhere & " order by id", con().conexionTexto)
        da.Fill(ds)
        Return ds
    End Function

    ''' <summary>Two rows added, the first edited (its code too), the second deleted, as a user does in the grid.</summary>
    Private Sub editar(ByVal ds As DataSet, ByVal sCodigo As String, ByVal sDescripcion As String, ByVal iBase As Integer, ByVal sTexto As String)
        Dim t As DataTable = ds.Tables(0)
        t.Rows(0)(sCodigo) = iBase + 5
        t.Rows(0)(sDescripcion) = sTexto & " EDITADO"
        t.Rows(1).Delete()
        For i As Integer = 3 To 4
            Dim r As DataRow = t.NewRow()
            r(sCodigo) = iBase + i
            r(sDescripcion) = sTexto & " NUEVO " & i
            If t.Columns.Contains("puntos") Then r("puntos") = i
            t.Rows.Add(r)
        Next
    End Sub

    ''' <summary>The rows of the table in the code range, one "code description [puntos]" each.</summary>
    Private Function filas(ByVal sCampos As String, ByVal sTabla As String, ByVal sCodigo As String, ByVal iDesde As Integer) As String
        Return con().executeString("select group_concat(concat_ws(' '," & sCampos & ") order by " & sCodigo & " separator '|') from " & sTabla & " where " & sCodigo & " between " & iDesde & " and " & iDesde + 8)
    End Function

    <Fact>
    Public Sub SastresGrabaLoteDelGrid()
        Dim c As conexion = conFirmado()
        Dim cla As New clsReparadores(c)
        cla.estructura()
        cla = New clsReparadores(c)
        Assert.True(c.executeNonQuery("delete from reparadores where reparador between 701 and 709"))
        Assert.True(c.executeNonQuery("insert into reparadores (reparador,nombre) values (701,'SASTRE 701'),(702,'SASTRE 702')"))
        Dim ds As DataSet = dsGrid(clsReparadores.grid_catalogo, "reparadores", "reparador between 701 and 709")
        editar(ds, "reparador", "nombre", 700, "SASTRE")

        Assert.True(cla.actualizarLote(ds))
        Assert.False(ds.HasChanges)
        Assert.Equal("703 SASTRE NUEVO 3|704 SASTRE NUEVO 4|705 SASTRE EDITADO", filas("reparador,nombre", "reparadores", "reparador", 701))
    End Sub

    <Fact>
    Public Sub TiposGrabaLoteDelGridConPuntos()
        Dim c As conexion = conFirmado()
        Dim cla As New clsTipos(c)
        cla.estructura()
        cla = New clsTipos(c)
        Assert.True(c.executeNonQuery("delete from reparaciones_tipos where reparacion_tipo between 711 and 719"))
        Assert.True(c.executeNonQuery("insert into reparaciones_tipos (reparacion_tipo,descripcion,puntos) values (711,'TIPO 711',1),(712,'TIPO 712',2)"))
        Dim ds As DataSet = dsGrid(clsTipos.grid_catalogo, "reparaciones_tipos", "reparacion_tipo between 711 and 719")
        editar(ds, "reparacion_tipo", "descripcion", 710, "TIPO")
        ds.Tables(0).Rows(0)("puntos") = 9

        Assert.True(cla.actualizarLote(ds))
        Assert.Equal("713 TIPO NUEVO 3 3|714 TIPO NUEVO 4 4|715 TIPO EDITADO 9", filas("reparacion_tipo,descripcion,puntos", "reparaciones_tipos", "reparacion_tipo", 711))
    End Sub

    <Fact>
    Public Sub EstadoGrabaLoteDelGrid()
        Dim c As conexion = conFirmado()
        Dim cla As New clsEstado(c)
        cla.estructura()
        cla = New clsEstado(c)
        Assert.True(c.executeNonQuery("delete from reparaciones_estado where reparacion_estado between 721 and 729"))
        Assert.True(c.executeNonQuery("insert into reparaciones_estado (reparacion_estado,descripcion) values (721,'ESTADO 721'),(722,'ESTADO 722')"))
        Dim ds As DataSet = dsGrid(clsEstado.grid_catalogo, "reparaciones_estado", "reparacion_estado between 721 and 729")
        editar(ds, "reparacion_estado", "descripcion", 720, "ESTADO")

        Assert.True(cla.actualizarLote(ds))
        Assert.Equal("723 ESTADO NUEVO 3|724 ESTADO NUEVO 4|725 ESTADO EDITADO", filas("reparacion_estado,descripcion", "reparaciones_estado", "reparacion_estado", 721))
        ' Opening the catalogue again leaves the table as it was: no ALTER re-creates it.
        Dim sAntes As String = c.executeString("select create_time from information_schema.tables where table_schema=database() and table_name='reparaciones_estado'")
        Threading.Thread.Sleep(1100)
        cla.estructura()
        Assert.Equal(sAntes, c.executeString("select create_time from information_schema.tables where table_schema=database() and table_name='reparaciones_estado'"))
    End Sub

    ''' <summary>
    ''' validar as the grid calls it while typing, on the paths that accept the value.
    ''' </summary>
    <Fact>
    Public Sub ValidarAceptaConFilaNuevaYFilaBorrada()
        Dim c As conexion = conFirmado()
        Dim rep As New clsReparadores(c)
        rep.estructura()
        Assert.True(c.executeNonQuery("delete from reparadores where reparador between 731 and 739"))
        Assert.True(c.executeNonQuery("insert into reparadores (reparador,nombre) values (731,'SASTRE 731'),(732,'SASTRE 732')"))
        Dim ds As DataSet = dsGrid(clsReparadores.grid_catalogo, "reparadores", "reparador between 731 and 739")
        ' A row added with Nuevo and a row deleted, as the grid holds them before Grabar.
        Dim r As DataRow = ds.Tables(0).NewRow()
        r("reparador") = 733
        ds.Tables(0).Rows.Add(r)
        ds.Tables(0).Rows(1).Delete()

        ' The row keeps its own name (the table's row with its code is left out), the new row takes free ones.
        Assert.True(rep.validar(ds, 0, 2, "SASTRE 731"))
        Assert.True(rep.validar(ds, 2, 2, "SASTRE 733"))
        Assert.True(rep.validar(ds, 2, 1, "733"))
        Dim tip As New clsTipos(c)
        tip.estructura()
        Dim dsTipos As DataSet = dsGrid(clsTipos.grid_catalogo, "reparaciones_tipos", "reparacion_tipo between 1 and 3")
        Assert.True(tip.validar(dsTipos, 0, 3, "5"))
        ' RUEDO (type 1) written again in another case is its own description.
        Assert.True(tip.validar(dsTipos, 0, 2, "Ruedo"))
    End Sub

    <Fact>
    Public Sub EstadoFiltraPorColumnaNumerica()
        Dim c As conexion = conFirmado()
        Dim est As New clsEstado(c)
        est.estructura()
        Dim f As New frmCatalogo(c, est)
        f.Show()
        Dim g As mbGrid = CType(f.Controls.Find("grd", True)(0), mbGrid)
        Dim barra As ToolStrip = CType(g.Controls.Find("bindingNavigator", True)(0), ToolStrip)
        barra.Items("cboCols").Text = "reparacion_estado"
        barra.Items("txtBuscar").Text = "2"
        barra.Items("botFiltrar").PerformClick()
        Assert.Equal("ASIGNADA", String.Join(",", From r As DataGridViewRow In g.grid.Rows Select r.Cells(2).Value))
        ' A value no row holds leaves the grid empty.
        barra.Items("txtBuscar").Text = "99"
        barra.Items("botFiltrar").PerformClick()
        Assert.Equal(0, g.grid.Rows.Count)
        f.Close()
    End Sub

    ''' <summary>Guardar Orden of a catalogue grid passes over a number column without table; a list without catalogue saves nothing.</summary>
    <Fact>
    Public Sub GuardarOrdenConColumnaSinTablaYSinCatalogo()
        Dim c As conexion = conFirmado()
        Dim est As New clsEstado(c)
        est.estructura()
        Assert.True(c.executeNonQuery("delete from grd_usuario where catalogo=" & mb.texto(clsEstado.grid_catalogo) & " and usuario=" & c.usr.codigo))
        Dim f As New Form, g As New mbGrid With {.Dock = DockStyle.Fill}
        f.Controls.Add(g)
        g.conexion = c
        g.modoAsignar(mbGrid.modo.esCatalogo)
        g.clase = est
        g.colNumeroAdd(c.base, "", "reparacion_estado", "reparacion_estado", "N0")
        g.colTextoAdd(c.base, "reparaciones_estado", "descripcion", "descripcion")
        f.Show()
        g.mostrar("reparaciones_estado", "", "", "")
        Dim barra As ToolStrip = CType(g.Controls.Find("bindingNavigator", True)(0), ToolStrip)
        CType(barra.Items("botMostrar"), ToolStripDropDownItem).DropDownItems("mnuGuardarOrden").PerformClick()
        Assert.Equal("reparaciones_estado.descripcion:1", c.executeString("select group_concat(concat(tabla,'.',campo,':',orden)) from grd_usuario where catalogo=" & mb.texto(clsEstado.grid_catalogo) & " and usuario=" & c.usr.codigo))
        ' A list without catalogue class (as frmArreglos') has none to keep the order under.
        g.clase = Nothing
        g.modoAsignar(mbGrid.modo.esConsulta)
        CType(barra.Items("botMostrar"), ToolStripDropDownItem).DropDownItems("mnuGuardarOrden").PerformClick()
        f.Dispose()
        ' Opening the catalogue again copies its columns anew.
        Assert.True(c.executeNonQuery("delete from grd_usuario where catalogo=" & mb.texto(clsEstado.grid_catalogo) & " and usuario=" & c.usr.codigo))
    End Sub

    <Fact>
    Public Sub FormaGuardaYRecuperaPosicion()
        Dim f As New Form With {.Name = "frmPruebaCatalogoForma", .StartPosition = FormStartPosition.Manual}
        f.SetBounds(123, 45, 456, 321)
        mb.forma.guardarParametros(f)
        Dim g As New Form With {.Name = "frmPruebaCatalogoForma"}
        mb.forma.obtenerParametros(g)
        Assert.Equal(New Rectangle(123, 45, 456, 321), g.Bounds)
        Assert.Equal(FormStartPosition.Manual, g.StartPosition)
    End Sub
End Class
