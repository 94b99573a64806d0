Imports System.ComponentModel
Imports melreVo

''' <summary>
''' Repair orders as frmReparaciones / frmReparacionesPLU drive clsReparaciones and clsReparacionesPlu.
''' The prompts (getCombo, InputBox, MsgBox) are skipped: the fields they fill are set and the
''' statements or members the forms run after them are called. Own numbers 88xx, own dates in 2008-08.
''' </summary>
Public Class ReparacionesTests
    Private Sub sql(ByVal s As String)
        ' The statement is passed as the assert message, so a failure shows which SQL was
        ' rejected.
        Assert.True(con().executeNonQuery(s), s)
    End Sub

    ''' <summary>clsReparaciones.grabar after its prompts: the fields, then its insert.</summary>
    Private Function orden(ByVal iNumero As Integer, Optional ByVal dFecha As Date = #8/8/2008#) As clsReparaciones
        ' The signed-in connection, and estructura on both classes, before the three tables are
        ' cleared of this order number.
        Dim c As conexion = conFirmado()
        Dim cla As New clsReparaciones(c)
        cla.estructura()
        Dim plu As New clsReparacionesPlu(c, "N")
        plu.estructura()
        sql("delete from reparaciones_maestro where reparacion_numero=" & iNumero)
        sql("delete from reparaciones_plu where reparacion_numero=" & iNumero)
        sql("delete from reparaciones_arreglos where reparacion_numero=" & iNumero)
        cla.limpiar()
        cla.reparacion_numero = iNumero
        cla.cliente = "0100000001"
        ' Name and phone come from the customer with card 0100000001. The tests expect that
        ' customer in the test database.
        cla.nombre = c.executeString("select nombre from maecli where tarjeta=" & mb.texto(cla.cliente))
        cla.telefono = c.executeString("select telefono from maecli where tarjeta=" & mb.texto(cla.cliente))
        cla.codvendedor = "01"
        cla.fecha = CStr(dFecha)
        ' getString supplies the rest of the insert after the table name, built from the fields
        ' just set.
        sql("insert into reparaciones_maestro" & cla.getString())
        Return cla
    End Function

    ''' <summary>clsReparacionesPlu.nuevo after its prompts (one pass of its loop), then arreglos().</summary>
    Private Function producto(ByVal iNumero As Integer, ByVal sPlu As String, ByVal sDesc As String, ByVal aTipos As Integer()) As clsReparacionesPlu
        Dim c As conexion = con()
        Dim cla As New clsReparacionesPlu(c, "N")
        cla.reparacion_numero = iNumero
        cla.limpiar()
        cla.plu = sPlu
        cla.desclarga = sDesc
        cla.entrega_fecha = CStr(#12/20/2026#)
        cla.recibido_fecha = CStr(c.fecha())
        ' Next item number as count + 1: two items already on the order give 3.
        cla.correlativo = CInt(1 + c.executeScalar("select count(*) from reparaciones_plu where reparacion_numero=" & iNumero))
        cla.reparacion_estado = 1
        sql("insert into reparaciones_plu" & cla.getString())
        ' One reparaciones_arreglos row per repair type, keyed by order number and correlativo.
        For Each t As Integer In aTipos
            sql("insert into reparaciones_arreglos set reparacion_numero=" & iNumero & ",correlativo=" & cla.correlativo & ",reparacion_tipo=" & t)
        Next
        ' The insert leaves the object without its row id, so it is reloaded by id. Later tests
        ' use p.id and actualizar on it.
        Assert.True(cla.buscar(CInt(c.executeScalar("select id from reparaciones_plu where reparacion_numero=" & iNumero & " and correlativo=" & cla.correlativo))))
        Return cla
    End Function

    ''' <summary>frmReparaciones built as the menu builds it, on the test's date, with one status option.</summary>
    Private Function lista(ByVal sOpcion As String, ByVal dFecha As Date, Optional ByVal bMostrar As Boolean = False) As frmReparaciones
        Dim f As New frmReparaciones(conFirmado(), New clsReparaciones(con()))
        ' Load sets the default range, so a shown form is shown first.
        If bMostrar Then f.Show()
        ' Both ends of the range get the same day, so only that day's orders are listed.
        CType(f.Controls.Find("fecIni", True)(0), DateTimePicker).Value = dFecha
        CType(f.Controls.Find("fecFin", True)(0), DateTimePicker).Value = dFecha
        CType(f.Controls.Find(sOpcion, True)(0), RadioButton).Checked = True
        ' refrescar is private, so it is called by reflection to reload the grid with the chosen
        ' option.
        GetType(frmReparaciones).GetMethod("refrescar", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
        Return f
    End Function

    ''' <summary>A grid's DataSet as mbGrid fills it (the grd_detalle titles of these tables are their field names).</summary>
    Private Function dsGrid(ByVal sSQL As String) As DataSet
        Dim ds As New DataSet
        ' Filled straight from MySQL with the connection text, so the DataSet has the table's own
        ' field names as columns.
        Call New MySql.Data.MySqlClient.MySqlDataAdapter(sSQL, con().conexionTexto).Fill(ds)
        Return ds
    End Function

    ''' <summary>
    ''' Answers the prompts as a user would while it runs: Yes to a question, OK to an input box, and
    ''' each product or repair type combo with the next code of aCodigos ("" cancels it).
    ''' </summary>
    Private Function responder(ByVal aCodigos As String()) As Timer
        ' Answers are taken from the queue in order, one per product or repair-type prompt.
        Dim q As New Queue(Of String)(aCodigos)
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     ' At most one prompt is answered per 200 ms tick, because of
                                     ' the Exit For below. Forms that are not prompts reach
                                     ' Continue For.
                                     If f.Visible AndAlso f.GetType().Name = "MessageBoxForm" Then
                                         f.DialogResult = DialogResult.Yes
                                     ElseIf f.Visible AndAlso TypeOf f Is frmInputCombo Then
                                         Dim sCodigo As String = q.Dequeue()
                                         f.Controls.Find("txtCodigo", True)(0).Text = sCodigo
                                         Dim b As Control = f.Controls.Find(If(sCodigo = "", "botCancelar", "botOk"), True)(0)
                                         ' Enabled first, since PerformClick does nothing on a
                                         ' disabled button.
                                         b.Enabled = True
                                         CType(b, Button).PerformClick()
                                     ElseIf f.Visible AndAlso TypeOf f Is frmInputBox Then
                                         CType(f.Controls.Find("botOk", True)(0), Button).PerformClick()
                                     Else
                                         Continue For
                                     End If
                                     Exit For
                                 Next
                             End Sub
        tmr.Start()
        Return tmr
    End Function

    ''' <summary>
    ''' Joins the reparacion_numero cells in the grid's display order with commas; an empty grid
    ''' gives "".
    ''' </summary>
    Private Function numeros(ByVal f As frmReparaciones) As String
        Dim g As mbGrid = CType(f.Controls.Find("grd", True)(0), mbGrid)
        Dim s As String = ""
        For Each r As DataGridViewRow In g.grid.Rows
            s &= IIf(s = "", "", ",") & r.Cells(g.columnaTituloPos("reparacion_numero")).Value.ToString
        Next
        Return s
    End Function

    <Fact>
    Public Sub NuevaOrdenConProductosYArreglos()
        orden(8801)
        producto(8801, "1001", "PANTALÓN", {1, 2})
        Dim p As clsReparacionesPlu = producto(8801, "ABIERTO", "SACO AZUL DE LANA CON FORRO", {2, 3})
        Dim cla As New clsReparaciones(con())
        Assert.True(cla.buscar(8801))
        Assert.Equal("ANA LUCÍA GÓMEZ|5512-3456|01|2008-08-08|N", String.Join("|", cla.nombre, cla.telefono, cla.codvendedor, cla.fecha, cla.anulada))
        ' The second product gets correlativo 2. Its assignment date, never set, reads as
        ' 0001-01-01.
        Assert.Equal("ABIERTO|2|1|2026-12-20|0001-01-01", String.Join("|", p.plu, p.correlativo, p.reparacion_estado, p.entrega_fecha, p.asignada_fecha))
        ' Each item carries only its own repair types: item 1 has types 1 and 2, item 2 has types
        ' 2 and 3.
        Assert.Equal("1:1,1:2,2:2,2:3", con().executeString("select group_concat(concat(correlativo,':',reparacion_tipo) order by correlativo,reparacion_tipo) from reparaciones_arreglos where reparacion_numero=8801"))
    End Sub

    <Fact>
    Public Sub ProgresoHastaRecogida()
        orden(8811)
        Dim p As clsReparacionesPlu = producto(8811, "1002", "CAMISA", {1})
        ' Asignación, Reparada, Avisada, Recogida: buscar by id, date and status, actualizar.
        Dim aPasos() As String = {"2026-12-16", "2026-12-17", "2026-12-18", "2026-12-19"}
        ' Each step reloads the item by id, sets one date and the status i + 2, then saves. After
        ' the fourth step the status is 5.
        For i As Integer = 0 To 3
            Assert.True(p.buscar(p.id))
            Select Case i
                Case 0 : p.reparador = 2 : p.asignada_fecha = aPasos(i)
                Case 1 : p.reparada_fecha = aPasos(i)
                Case 2 : p.avisada_fecha = aPasos(i)
                Case 3 : p.recogida_fecha = aPasos(i)
            End Select
            p.reparacion_estado = i + 2
            Assert.True(p.actualizar())
        Next
        Assert.Equal("2|5|2026-12-16|2026-12-17|2026-12-18|2026-12-19", con().executeString("select concat_ws('|',reparador,reparacion_estado,asignada_fecha,reparada_fecha,avisada_fecha,recogida_fecha) from reparaciones_plu where id=" & p.id))
    End Sub

    <Fact>
    Public Sub FiltroPorEstadoYAnuladas()
        orden(8821, #8/9/2008#)
        Dim p As clsReparacionesPlu = producto(8821, "1001", "PANTALÓN", {1})
        p.reparacion_estado = 2 : p.asignada_fecha = "2026-12-16" : p.reparador = 1
        Assert.True(p.actualizar())
        producto(8821, "1002", "CAMISA", {1})
        orden(8822, #8/9/2008#)
        producto(8822, "1003", "VESTIDO", {3})
        ' Anular: the statement clsReparaciones.anular runs after its question.
        Dim cla As New clsReparaciones(con())
        Assert.True(cla.buscar(8822))
        ' getWhere gives the where clause of the order that was just loaded.
        sql("update reparaciones_maestro set anulada='S'" & cla.getWhere())
        orden(8823, #8/9/2008#)
        ' 8821 has one item assigned and one only received, so it appears under both. 8823 has no
        ' items and appears only under Todas. The annulled 8822 appears under Todas and Anuladas.
        Dim aEsperado(,) As String = {{"opcTodas", "8821,8822,8823"}, {"opcRecibidas", "8821"}, {"opcAsignadas", "8821"},
                                      {"opcReparadas", ""}, {"opcAvisadas", ""}, {"opcRecogidas", ""}, {"opcAnuladas", "8822"}}
        For i As Integer = 0 To aEsperado.GetUpperBound(0)
            Dim f As frmReparaciones = lista(aEsperado(i, 0), #8/9/2008#)
            Assert.Equal(aEsperado(i, 0) & ":" & aEsperado(i, 1), aEsperado(i, 0) & ":" & numeros(f))
            f.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub FechasCeroYFechasIdaYVuelta()
        Dim cla As clsReparaciones = orden(8831)
        Dim p As clsReparacionesPlu = producto(8831, "1001", "PANTALÓN", {1})
        ' An unset date reads back as 0001-01-01 and is written back as the zero date.
        Assert.Equal("0001-01-01", p.reparada_fecha)
        Assert.True(p.actualizar())
        ' The unset reparada_fecha is saved as 0000-00-00, and entrega_fecha keeps its value.
        Assert.Equal("0000-00-00|2026-12-20", con().executeString("select concat_ws('|',cast(reparada_fecha as char),entrega_fecha) from reparaciones_plu where id=" & p.id))
        p.reparada_fecha = "2026-12-21"
        Assert.True(p.actualizar())
        Assert.True(p.buscar(p.id))
        Assert.Equal("2026-12-21", p.reparada_fecha)
        Assert.True(cla.buscar(8831))
        Assert.True(cla.actualizar())
        ' Loading and saving the order again must keep its date, 2008-08-08.
        Assert.Equal(#8/8/2008#, CDate(con().executeString("select cast(fecha as char) from reparaciones_maestro where reparacion_numero=8831")))
    End Sub

    <Fact>
    Public Sub ColumnaValorSigueLaFilaTrasOrdenar()
        orden(8851, #8/10/2008#)
        orden(8852, #8/10/2008#)
        orden(8853, #8/10/2008#)
        Dim f As frmReparaciones = lista("opcTodas", #8/10/2008#, True)
        Dim g As mbGrid = CType(f.Controls.Find("grd", True)(0), mbGrid)
        Dim iCol As Integer = g.columnaTituloPos("reparacion_numero")
        ' After a descending sort, the first displayed row is 8853. columnaValor must read that
        ' row, not the row that was first before sorting.
        g.grid.Sort(g.grid.Columns(iCol), ListSortDirection.Descending)
        g.grid.CurrentCell = g.grid.Rows(0).Cells(iCol)
        Assert.Equal("8853", g.columnaValor(iCol))
        f.Close()
    End Sub

    <Fact>
    Public Sub FiltrarAMenosFilasQueLaFilaActual()
        orden(8861, #8/11/2008#)
        producto(8861, "1001", "PANTALÓN", {1})
        orden(8862, #8/11/2008#)
        orden(8863, #8/11/2008#)
        Dim f As frmReparaciones = lista("opcTodas", #8/11/2008#, True)
        Dim g As mbGrid = CType(f.Controls.Find("grd", True)(0), mbGrid)
        ' The current cell is on the third row. Filtering then leaves a single row, 8861, the only
        ' order with an item, and that row must be listed.
        g.grid.CurrentCell = g.grid.Rows(2).Cells(g.columnaTituloPos("reparacion_numero"))
        CType(f.Controls.Find("opcRecibidas", True)(0), RadioButton).Checked = True
        CType(f.Controls.Find("botFiltrar", True)(0), Button).PerformClick()
        Assert.Equal("8861", numeros(f))
        f.Close()
    End Sub

    <Fact>
    Public Sub GrabarLoteConNumeroYClaveEditados()
        Dim cla As clsReparaciones = orden(8841)
        producto(8841, "1001", "PANTALÓN", {1})
        ' Removes any 8842 left by an earlier run, so the renumbered order is the only one with
        ' that number.
        sql("delete from reparaciones_maestro where reparacion_numero=8842")
        ' The order's number, and its item's plu and correlativo, changed in the grids before Grabar.
        Dim ds As DataSet = dsGrid("select * from reparaciones_maestro where reparacion_numero=8841")
        ds.Tables(0).Rows(0)("reparacion_numero") = 8842
        ' actualizarLote must write the edited number to the row with the same id and keep its
        ' date.
        Assert.True(cla.actualizarLote(ds))
        Dim dsPlu As DataSet = dsGrid("select * from reparaciones_plu where reparacion_numero=8841")
        dsPlu.Tables(0).Rows(0)("plu") = "1002"
        dsPlu.Tables(0).Rows(0)("correlativo") = 2
        ' The item's plu and correlativo change, and it stays under order 8841.
        Assert.True(New clsReparacionesPlu(con(), "N").actualizarLote(dsPlu))
        Assert.Equal("8842|2008-08-08", con().executeString("select concat_ws('|',reparacion_numero,fecha) from reparaciones_maestro where id=" & ds.Tables(0).Rows(0)("id")))
        Assert.Equal("1002|2", con().executeString("select concat_ws('|',plu,correlativo) from reparaciones_plu where reparacion_numero=8841"))
    End Sub

    <Fact>
    Public Sub NuevoProductoTrasBorrarUnoYEliminarLaOrden()
        Dim cla As clsReparaciones = orden(8843)
        producto(8843, "1001", "PANTALÓN", {1})
        producto(8843, "1002", "CAMISA", {1})
        producto(8843, "1003", "VESTIDO", {1})
        sql("delete from reparaciones_plu where reparacion_numero=8843 and correlativo=2")
        ' Nuevo: product 1001, the delivery date offered, no repair type, then no more products.
        Dim tmr As Timer = responder({"1001", "", ""})
        Dim p As New clsReparacionesPlu(con(), "N")
        p.reparacion_numero = 8843
        ' With items 1 and 3 left, the new item gets 4, one above the highest, not count + 1. The
        ' result is "1,3,4".
        Assert.True(p.nuevo())
        Assert.Equal("1,3,4", con().executeString("select group_concat(correlativo order by correlativo) from reparaciones_plu where reparacion_numero=8843"))
        ' Eliminar, answered Yes, takes the order's items with it.
        Assert.True(cla.eliminar())
        tmr.Dispose()
        Assert.Equal(0, CInt(con().executeScalar("select count(*) from reparaciones_plu where reparacion_numero=8843")))
    End Sub

    <Fact>
    Public Sub AnuladaSinProductosNoAbreNuevo()
        orden(8844)
        Dim p As New clsReparacionesPlu(con(), "S")
        p.reparacion_numero = 8844
        Dim f As New frmReparacionesPLU(con(), p, "S")
        ' Its first activation, as the window manager raises it.
        GetType(frmReparacionesPLU).GetMethod("frmReparacionesPLU_Activated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
        Assert.False(f.Controls.Find("botNuevo", True)(0).Enabled)
        Assert.Equal(0, CInt(con().executeScalar("select count(*) from reparaciones_plu where reparacion_numero=8844")))
        f.Dispose()
    End Sub
End Class
