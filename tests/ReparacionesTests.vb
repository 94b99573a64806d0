Imports System.ComponentModel
Imports melreVo

''' <summary>
''' Repair orders as frmReparaciones / frmReparacionesPLU drive clsReparaciones and clsReparacionesPlu.
''' The prompts (getCombo, InputBox, MsgBox) are skipped: the fields they fill are set and the
''' statements or members the forms run after them are called. Own numbers 88xx, own dates in 2008-08.
''' </summary>
Public Class ReparacionesTests
    Private Sub sql(ByVal s As String)
        Assert.True(con().executeNonQuery(s), s)
    End Sub

    ''' <summary>clsReparaciones.grabar after its prompts: the fields, then its insert.</summary>
    Private Function orden(ByVal iNumero As Integer, Optional ByVal dFecha As Date = #8/8/2008#) As clsReparaciones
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
        cla.nombre = c.executeString("select nombre from maecli where tarjeta=" & mb.texto(cla.cliente))
        cla.telefono = c.executeString("select telefono from maecli where tarjeta=" & mb.texto(cla.cliente))
        cla.codvendedor = "01"
        cla.fecha = CStr(dFecha)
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
        cla.correlativo = CInt(1 + c.executeScalar("select count(*) from reparaciones_plu where reparacion_numero=" & iNumero))
        cla.reparacion_estado = 1
        sql("insert into reparaciones_plu" & cla.getString())
        For Each t As Integer In aTipos
            sql("insert into reparaciones_arreglos set reparacion_numero=" & iNumero & ",correlativo=" & cla.correlativo & ",reparacion_tipo=" & t)
        Next
        Assert.True(cla.buscar(CInt(c.executeScalar("select id from reparaciones_plu where reparacion_numero=" & iNumero & " and correlativo=" & cla.correlativo))))
        Return cla
    End Function

    ''' <summary>frmReparaciones built as the menu builds it, on the test's date, with one status option.</summary>
    Private Function lista(ByVal sOpcion As String, ByVal dFecha As Date, Optional ByVal bMostrar As Boolean = False) As frmReparaciones
        Dim f As New frmReparaciones(conFirmado(), New clsReparaciones(con()))
        ' Load sets the default range, so a shown form is shown first.
        If bMostrar Then f.Show()
        CType(f.Controls.Find("fecIni", True)(0), DateTimePicker).Value = dFecha
        CType(f.Controls.Find("fecFin", True)(0), DateTimePicker).Value = dFecha
        CType(f.Controls.Find(sOpcion, True)(0), RadioButton).Checked = True
        GetType(frmReparaciones).GetMethod("refrescar", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
        Return f
    End Function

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
        Assert.Equal("ABIERTO|2|1|2026-12-20|0001-01-01", String.Join("|", p.plu, p.correlativo, p.reparacion_estado, p.entrega_fecha, p.asignada_fecha))
        Assert.Equal("1:1,1:2,2:2,2:3", con().executeString("select group_concat(concat(correlativo,':',reparacion_tipo) order by correlativo,reparacion_tipo) from reparaciones_arreglos where reparacion_numero=8801"))
    End Sub

    <Fact>
    Public Sub ProgresoHastaRecogida()
        orden(8811)
        Dim p As clsReparacionesPlu = producto(8811, "1002", "CAMISA", {1})
        ' Asignación, Reparada, Avisada, Recogida: buscar by id, date and status, actualizar.
        Dim aPasos() As String = {"2026-12-16", "2026-12-17", "2026-12-18", "2026-12-19"}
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
        sql("update reparaciones_maestro set anulada='S'" & cla.getWhere())
        orden(8823, #8/9/2008#)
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
        Assert.Equal("0000-00-00|2026-12-20", con().executeString("select concat_ws('|',cast(reparada_fecha as char),entrega_fecha) from reparaciones_plu where id=" & p.id))
        p.reparada_fecha = "2026-12-21"
        Assert.True(p.actualizar())
        Assert.True(p.buscar(p.id))
        Assert.Equal("2026-12-21", p.reparada_fecha)
        Assert.True(cla.buscar(8831))
        Assert.True(cla.actualizar())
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
        g.grid.CurrentCell = g.grid.Rows(2).Cells(g.columnaTituloPos("reparacion_numero"))
        CType(f.Controls.Find("opcRecibidas", True)(0), RadioButton).Checked = True
        CType(f.Controls.Find("botFiltrar", True)(0), Button).PerformClick()
        Assert.Equal("8861", numeros(f))
        f.Close()
    End Sub
End Class
