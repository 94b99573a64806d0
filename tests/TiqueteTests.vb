''' <summary>
''' The repair ticket (frmReparaciones.tiquete through clsTM to the raw printer spool) and the
''' Reparaciones report (clsReporte through frmImpresionPrevia). Own data: orders 990x dated
''' 2001-09-0x, so the list filtered to that day holds only the test's order.
''' </summary>
Public Class TiqueteTests
    ''' <summary>
    ''' Control sequence the tests expect between each slip's header and its body, and again after
    ''' the final eject.
    ''' </summary>
    Private Const CORTE As String = ChrW(27) & "c02" & ChrW(10) & ChrW(27) & "i"

    ''' <summary>
    ''' Every statement must report success, so a failing insert or delete stops the test at once.
    ''' </summary>
    Private Sub sql(ByVal sSQL As String)
        Assert.True(con().executeNonQuery(sSQL))
    End Sub

    ''' <summary>
    ''' An order dated dFecha with the given items (correlativo, description, delivery, repair
    ''' types), listed in frmReparaciones filtered to that day; then Imprimir's tiquete.
    ''' </summary>
    Private Sub imprimir(ByVal iNumero As Integer, ByVal dFecha As Date, ByVal aItems As String())
        ' estructura runs on both helper objects before any SQL below touches the three repair
        ' tables.
        Dim c As conexion = conFirmado()
        Dim cla As New clsReparaciones(c)
        cla.estructura()
        Dim claPlu As New clsReparacionesPlu(c, "N")
        claPlu.estructura()
        ' Removes rows left in all three tables by an earlier run of this order number, so reruns
        ' never accumulate duplicate items or repairs.
        sql("delete from reparaciones_maestro where reparacion_numero=" & iNumero)
        sql("delete from reparaciones_plu where reparacion_numero=" & iNumero)
        sql("delete from reparaciones_arreglos where reparacion_numero=" & iNumero)
        sql("insert into reparaciones_maestro set reparacion_numero=" & iNumero & ",cliente='H9',nombre='H9 CLIENTA',codvendedor='01',fecha=" & mb.fecha(dFecha) & ",anulada='N'")
        For i As Integer = 0 To aItems.Length - 1
            Dim a() As String = aItems(i).Split("|"c)
            ' correlativo is i+1, so items are numbered from 1, matching the "No: 1" and "No: 2"
            ' lines the ticket prints.
            sql("insert into reparaciones_plu set reparacion_numero=" & iNumero & ",correlativo=" & (i + 1) & ",plu='1001',desclarga='" & a(0) & "',entrega_fecha='" & a(1) & "',reparacion_estado=1")
            For Each sTipo As String In a(2).Split(","c)
                If sTipo <> "" Then sql("insert into reparaciones_arreglos set reparacion_numero=" & iNumero & ",correlativo=" & (i + 1) & ",reparacion_tipo=" & sTipo)
            Next
        Next
        Dim f As New frmReparaciones(c, cla)
        ' Both ends of the range are set to the order's own date, so the filtered list holds only
        ' this test's order.
        CType(f.Controls.Find("fecIni", True)(0), DateTimePicker).Value = dFecha
        CType(f.Controls.Find("fecFin", True)(0), DateTimePicker).Value = dFecha
        ' refrescar and tiquete are non-public, so they are reached by reflection; refrescar must
        ' run first so the list is loaded before tiquete reads it.
        Dim bf As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(frmReparaciones).GetMethod("refrescar", bf).Invoke(f, Nothing)
        GetType(frmReparaciones).GetMethod("tiquete", bf).Invoke(f, Nothing)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub ImprimirMandaResumenYUnaBoletaPorPrenda()
        ' The spool file accumulates across tests, so its length is taken first and
        ' Substring(iAntes) keeps only this print.
        Dim iAntes As Integer = spool("TIQUETE").Length
        imprimir(9901, #9/1/2001#, {"H9 SACO|2026-12-20|1,2,3", "H9 FALDA|2026-12-21|1"})
        Dim s As String = spool("TIQUETE").Substring(iAntes)
        Dim sLinea As String = New String("-"c, 40)
        ' The same header opens the summary and each per-item slip.
        Dim sCabeza As String = "NUMERO..: 9901" & vbCrLf & "CLIENTE.: H9 CLIENTA" & vbCrLf & "VENDEDOR: JULIA MÉNDEZ" & vbCrLf & "RECIBIDA: " & #9/1/2001# & vbCrLf & sLinea & vbCrLf
        ' Summary: store header, then each item with its repairs joined "A,B y C" and cut at 40.
        Assert.StartsWith(Space(7) & "COMPROBANTE DE REPARACION" & vbCrLf & Space(12) & "Sastrería Melre" & vbCrLf, s)
        ' The repair line is cut at 40 characters: "ENTREGAR: " (10) + "20/12/2026" (10) + "
        ' REPARAR: " (10) + "RUEDO,CAMB" (10) fills the first line, and "IO DE ZIPPER..."
        ' continues on the next; the trailing "COMPROBANTE" shows the slips follow the summary.
        Assert.Contains(sCabeza & "No: 1 H9 SACO" & vbCrLf & "ENTREGAR: 20/12/2026 REPARAR: RUEDO,CAMB" & vbCrLf & "IO DE ZIPPER y AJUSTE DE CINTURA" & vbCrLf & vbCrLf & sLinea & vbCrLf & vbCrLf &
                        "No: 2 H9 FALDA" & vbCrLf & "ENTREGAR: 21/12/2026 REPARAR: RUEDO" & vbCrLf & vbCrLf & sLinea & vbCrLf & vbCrLf & vbCrLf & Space(7) & "COMPROBANTE", s)
        ' One slip per item, with points, cut after its 8th line; then the final eject.
        Assert.Contains(sCabeza & "No: 1 H9 SACO" & CORTE & "ENTREGAR: 20/12/2026 REPARAR: RUEDO(2),C" & vbCrLf & "AMBIO DE ZIPPER(3) y AJUSTE DE CINTURA(4" & vbCrLf & ")" & vbCrLf, s)
        ' The skirt's only repair fits on one line, so its slip has a single repair line.
        Assert.Contains(sCabeza & "No: 2 H9 FALDA" & CORTE & "ENTREGAR: 21/12/2026 REPARAR: RUEDO(2)" & vbCrLf, s)
        ' The output ends with the separator, eight line breaks and the control sequence.
        Assert.EndsWith(sLinea & vbCrLf & String.Concat(Enumerable.Repeat(vbCrLf, 8)) & CORTE, s)
    End Sub

    <Fact>
    Public Sub ImprimirRehusaPrendaSinArreglo()
        Dim iAntes As Integer = spool("TIQUETE").Length
        ' The timer closes the warning; its Tag is read afterwards as the message text.
        Dim tmr As Timer = cerrarMensajes(Nothing)
        imprimir(9902, #9/2/2001#, {"H9 CHAQUETA|2026-12-22|2", "H9 BLUSA|2026-12-22|"})
        tmr.Stop()
        Assert.StartsWith("Existen productos que no tienen asignado que arreglo", CStr(tmr.Tag))
        ' An unchanged spool length shows nothing was printed, although the first item does have a
        ' repair.
        Assert.Equal(iAntes, spool("TIQUETE").Length)
    End Sub

    <Fact>
    Public Sub CajaSinPuertoImprimeEnParalelo()
        Dim c As conexion = conFirmado()
        ' The cashier's port is shared configuration, so it is put back in Finally even when an
        ' assertion fails.
        Dim sPuerto As String = c.caj.impresora_puerto
        Try
            c.caj.impresora_puerto = ""
            Dim tm As New clsTM(c)
            tm.imprime("H9 SIN PUERTO")
            ' With an empty port, the text lands at the end of the TIQUETE spool.
            Assert.EndsWith("H9 SIN PUERTO", spool("TIQUETE"))
        Finally
            c.caj.impresora_puerto = sPuerto
        End Try
    End Sub

    <Fact>
    Public Sub PuertoSerialQueNoAbreAvisaConElTexto()
        Dim c As conexion = conFirmado()
        Dim sPuerto As String = c.caj.impresora_puerto
        Dim tmr As Timer = cerrarMensajes(Nothing)
        Try
            c.caj.impresora_puerto = "COM1"
            Dim tm As New clsTM(c)
            ' Setting Puerto overrides the configured COM1: 9 becomes PortName "COM9".
            tm.Puerto = 9
            Assert.Equal("COM9", tm.com.PortName)
            ' Opening the port fails here, and the message carries both the error and the text
            ' that was being printed.
            tm.imprime("H3 SERIAL")
            Assert.StartsWith("Error: ", CStr(tmr.Tag))
            Assert.EndsWith("imprimiendo: H3 SERIAL", CStr(tmr.Tag))
        Finally
            tmr.Stop()
            c.caj.impresora_puerto = sPuerto
        End Try
    End Sub

    <Fact>
    Public Sub ImpresoraWindowsMandaCadaTiqueteUnaVez()
        Dim c As conexion = conFirmado()
        Dim sWindows As String = c.caj.usa_impresora_windows, sImpresora As String = c.caj.tiquete_impresora
        ' Only output added after this point is checked.
        Dim iAntes As Integer = spool("PDF").Length
        Try
            c.caj.usa_impresora_windows = "S"
            c.caj.tiquete_impresora = "PDF"
            Dim tm As New clsTM(c)
            tm.imprime("H3 PRIMERO")
            tm.Eject(0)
            tm.imprime("H3 SEGUNDO")
            tm.Eject(0)
            Dim s As String = spool("PDF").Substring(iAntes)
            ' A Split count of 2 means "H3 PRIMERO" occurs exactly once, so the second Eject does
            ' not resend the first ticket.
            Assert.Equal(2, Split(s, "H3 PRIMERO").Length)
            Assert.Contains("H3 SEGUNDO", s)
        Finally
            c.caj.usa_impresora_windows = sWindows
            c.caj.tiquete_impresora = sImpresora
        End Try
    End Sub

    <Fact>
    Public Sub ReporteDesdeElDialogoExportaTextoConEmpresaYUsuario()
        Dim c As conexion = conFirmado()
        Dim sActual As String = IO.Directory.GetCurrentDirectory()
        Dim antes As String() = IO.Directory.GetFiles(c.apl.exePath, "Reparaciones*.txt")
        ' The program runs from its folder, where dirrep ('./reportes/') is found.
        IO.Directory.SetCurrentDirectory(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(TiqueteTests).Assembly.Location), "../../../002_melreVo"))
        ' With Preguntar the preview form is shown; the timer clicks its non-public botTexto menu
        ' item, which exports the report as text.
        Dim tmr As Timer = cerrarMensajes(Sub(f) CType(f.GetType().GetProperty("botTexto", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), ToolStripMenuItem).PerformClick())
        Try
            Call New clsReporte(c).impresionConFormulas(c.glb.dirrep & "reparaciones\", "Reparaciones.rpt", clsReporte.enumVistaPrevia.Preguntar, New String() {})
        Finally
            tmr.Stop()
            IO.Directory.SetCurrentDirectory(sActual)
        End Try
        Dim nuevos As String() = IO.Directory.GetFiles(c.apl.exePath, "Reparaciones*.txt").Except(antes).ToArray()
        Assert.Single(nuevos)
        ' The export is read as ISO-8859-1 (code page 28591), so "Sastrería" compares correctly.
        Dim s As String = IO.File.ReadAllText(nuevos(0), Text.Encoding.GetEncoding(28591))
        ' Deleting the export keeps Assert.Single valid on later runs.
        IO.File.Delete(nuevos(0))
        Assert.Contains("TITULO: Reparaciones", s)
        Assert.Contains("FORMULA EMPRESA: ""Sastrería Melre""", s)
        Assert.Contains("FORMULA USUARIO: ""ADMINISTRADOR""", s)
    End Sub
End Class
