''' <summary>
''' Libreria's printing helpers, input widgets and utilities (clsMB, clsTM's commands, mbCombo,
''' the text boxes, the date picker and column, the input dialogs). Own data: products H14x.
''' Widgets are created and driven through their events; dialogs are answered by a timer.
''' </summary>
Public Class UtilidadesTests
    Private Function control(ByVal padre As Control, ByVal sNombre As String) As Control
        ' Searches nested controls; an absent name throws on the (0) index instead of returning
        ' Nothing.
        Return padre.Controls.Find(sNombre, True)(0)
    End Function

    ''' <summary>Raises the control's KeyDown or KeyPress as the keyboard does.</summary>
    Private Sub tecla(ByVal c As Control, ByVal sEvento As String, ByVal e As EventArgs)
        ' OnKeyPress and OnKeyDown are protected members of Control, so they are invoked by
        ' reflection; handlers that set e.Handled are visible to the caller through the same args
        ' object.
        GetType(Control).GetMethod(sEvento, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>Runs accion on the first shown form of type T, from inside its modal loop.</summary>
    Private Sub alMostrar(Of T As Form)(ByVal accion As Action(Of T))
        ' The timer is started before the modal call, and the modal loop pumps its Tick every 200
        ' ms until a visible T appears.
        Dim reloj As New Timer With {.Interval = 200}
        AddHandler reloj.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is T AndAlso f.Visible Then
                                           ' Stopping before accion runs keeps the action from
                                           ' firing twice, even if it opens another dialog.
                                           reloj.Stop()
                                           accion(DirectCast(f, T))
                                           Exit For
                                       End If
                                   Next
                               End Sub
        reloj.Start()
    End Sub

    Private Function productos() As conexion
        Dim c As conexion = conFirmado()
        ' replace into overwrites the two products on reruns instead of failing on duplicate
        ' codes.
        Assert.True(c.executeNonQuery("replace into maeplu (plu,desclarga,label) values ('H141','H14 CORBATA','1414000000011'),('H142','H14 CHALECO','1414000000028')"))
        Return c
    End Function

    ''' <summary>Printing goes to the SPOOL printer of stubs/cups.sh (started by tests/run.sh).</summary>
    <Fact>
    Public Sub PaginaPorClsPrinterEnLaPredeterminada()
        Dim sArchivo As String = IO.Path.Combine(Environment.GetEnvironmentVariable("STUBS_SPOOL"), "SPOOL.ps"), sPS As String = ""
        ' Removing the old file makes the loop below wait for this job's output.
        IO.File.Delete(sArchivo)
        Dim cbo As New ComboBox
        mb.llenarPrinter(cbo)
        Assert.Equal("SPOOL", cbo.Text)
        mb.SetPrinter("spool")
        Dim prt As New clsPrinter("", "Courier New", 14)
        prt.prt("H14 hoja")
        ' Polls up to 100 times at 100 ms intervals, about ten seconds, until the PostScript file
        ' is complete (%%EOF).
        For i As Integer = 1 To 100
            If IO.File.Exists(sArchivo) Then sPS = IO.File.ReadAllText(sArchivo)
            If sPS.Contains("%%EOF") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' The pattern takes each one-character string in parentheses and joins them, so the page
        ' must show exactly "H14 hoja".
        Assert.Equal("H14 hoja", String.Concat(Text.RegularExpressions.Regex.Matches(sPS, "\((.)\)").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value)))
        ' The font matrix is in pixels at 96 per inch: 14 points give 18.67.
        Assert.Equal(18.67, Math.Round(Val(Text.RegularExpressions.Regex.Match(sPS, "([\d.]+) 0 0 -[\d.]+ [\d.]+ [\d.]+ Tm").Groups(1).Value), 2))
    End Sub

    <Fact>
    Public Sub ImpresoraPorNombreYGavetaPorElPuerto()
        Assert.Equal("PDF", mb.impresora("PDF").DeviceName)
        Dim c As conexion = conFirmado()
        Dim sGaveta As String = c.caj.tiquete_abrir_gaveta
        Try
            c.caj.tiquete_abrir_gaveta = "chr(27)+'p'+chr(0)+chr(25)+chr(250)"
            Dim tm As New clsTM(c)
            tm.abrirGaveta()
            Assert.EndsWith(Chr(27) & "p" & Chr(0) & Chr(25) & Chr(250), spool("TIQUETE"))
        Finally
            c.caj.tiquete_abrir_gaveta = sGaveta
        End Try
    End Sub

    <Fact>
    Public Sub ComboEligeProductoPorCodigoYPorBusqueda()
        Dim cbo As New mbCombo With {.conexion = productos(), .sql = "select plu as Codigo,desclarga as Descripcion from maeplu"}
        Dim sElegido As String = ""
        AddHandler cbo.Seleccion, Sub(sCodigo As String, sDescripcion As String) sElegido = sCodigo & "|" & sDescripcion
        control(cbo, "txtCodigo").Text = "H141"
        ' Enter (character 13) in the code box selects by code.
        tecla(control(cbo, "txtCodigo"), "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Assert.Equal("H141|H14 CORBATA", sElegido)
        control(cbo, "txtDescripcion").Text = "14 CHAL"
        ' A partial text "14 CHAL" in the description box plus the Enter key finds H14 CHALECO and
        ' raises Seleccion with code and description.
        tecla(control(cbo, "txtDescripcion"), "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal("H142|H14 CHALECO", sElegido)
        Assert.Equal("H142", cbo.codigoTexto)
        ' "=" before a code in the plu column compares the code as it is.
        Dim sExacto As String = GetType(mbCombo).GetMethod("cuando", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(New mbCombo With {.tabla = "maeplu"}, {"=h141", "plu"})
        ' The condition from cuando is used directly as a WHERE clause and must match exactly one
        ' row; here the lowercase "h141" finds H141.
        Assert.Equal(1.0, con().executeScalar("select count(*) from maeplu where " & sExacto))
    End Sub

    <Fact>
    Public Sub CajasDeTextoYFechas()
        Dim num As New TextBoxExtend.TextBoxDecimal
        Dim e As New KeyPressEventArgs("-"c)
        ' The decimal box rejects a minus keystroke by marking it Handled.
        tecla(num, "OnKeyPress", e)
        Assert.True(e.Handled)
        num.Text = "12.5"
        Assert.Equal(12.5, num.valor)
        Dim txt As New TextBoxExtend.TextBoxText With {.requerido = True}
        ' A required box is pink while empty and turns green once it has text.
        Assert.Equal(Color.LightPink, txt.BackColor)
        txt.Text = "x"
        Assert.Equal(Color.LightGreen, txt.BackColor)
        Dim fec As New mbDateTimePicker With {.Value = #3/9/2026#}
        Assert.Equal("'2026-03-09'", fec.fechaSQL())
        ' mesPrimerDiaSet moves to the first day of the current month, not of the March 2026
        ' value, so the expected date is built from Today.
        fec.mesPrimerDiaSet()
        Assert.Equal(DateSerial(Year(Today), Month(Today), 1), fec.Value.Date)
    End Sub

    <Fact>
    Public Sub ColumnaFechaEditaConCalendario()
        Dim f As New Form, grd As New DataGridView With {.Dock = DockStyle.Fill}
        f.Controls.Add(grd)
        grd.Columns.Add(New grdColumnaFecha With {.Name = "fecha"})
        grd.Rows.Add(#3/9/2026#)
        f.Show()
        grd.CurrentCell = grd(0, 0)
        Assert.True(grd.BeginEdit(True))
        ' The editor shows the cell's date in a form that CDate parses back.
        Assert.Equal(#3/9/2026#, CDate(grd.EditingControl.Text))
        ' "d" is the current culture's short date, the form the editor's text is written in.
        grd.EditingControl.Text = Format(#3/20/2026#, "d")
        Assert.True(grd.EndEdit())
        Assert.Equal(#3/20/2026#, grd(0, 0).Value)
        f.Dispose()
    End Sub

    ''' <summary>An mbGrid combo column holds the row's code and lists the names; its editor and a date's take typing.</summary>
    <Fact>
    Public Sub GridConColumnaComboYFecha()
        Dim c As conexion = conFirmado()
        Assert.True(c.executeNonQuery("delete from reparaciones_plu where reparacion_numero=1401"))
        ' Row 1401 belongs to this test; state 3 is the stored code.
        Assert.True(c.executeNonQuery("insert into reparaciones_plu set reparacion_numero=1401,plu='H141',correlativo=1,entrega_fecha='2026-03-09',reparacion_estado=3"))
        Dim f As New Form, g As New mbGrid With {.Dock = DockStyle.Fill}
        f.Controls.Add(g)
        g.conexion = c
        g.modoAsignar(mbGrid.modo.esCatalogoSinAgregar)
        g.colNumeroAdd(c.base, "reparaciones_plu", "reparacion_numero", "Numero", "N0", True)
        ' The combo column stores reparacion_estado but lists the descripcion names from
        ' reparaciones_estado.
        g.colComboAdd(c.base, "reparaciones_plu", "reparacion_estado", "Estado", "descripcion", "reparacion_estado", "select reparacion_estado,descripcion from reparaciones_estado")
        g.colFechaAdd(c.base, "reparaciones_plu", "entrega_fecha", "Entrega")
        f.Show()
        g.mostrar("reparaciones_plu", "reparacion_numero=1401", "", "")
        ' The cell holds the code 3, not its name.
        Assert.Equal(3, CInt(g.grid(1, 0).Value))
        ' Column 1 is the combo and column 2 the date; each editor takes a typed "1", and
        ' CancelEdit leaves the row unchanged.
        For iCol As Integer = 1 To 2
            g.grid.CurrentCell = g.grid(iCol, 0)
            Assert.True(g.grid.BeginEdit(True))
            If iCol = 1 Then
                Dim cbo As ComboBox = g.grid.EditingControl
                Assert.Contains("REPARADA", From o In cbo.Items Select cbo.GetItemText(o))
            End If
            tecla(g.grid.EditingControl, "OnKeyPress", New KeyPressEventArgs("1"c))
            g.grid.CancelEdit()
        Next
        f.Dispose()
    End Sub

    <Fact>
    Public Sub DialogosDevuelvenLoIngresado()
        ' A "C" dialog is answered through its txt box.
        alMostrar(Of frmInputBox)(Sub(f)
                                      control(f, "txt").Text = "H14 ABCD"
                                      CType(control(f, "botOk"), Button).PerformClick()
                                  End Sub)
        Assert.Equal("H14 ABCD", mb.InputBox("Nombre", "Prueba", "", "C", "", 20, False, 3, 0))
        ' A number dialog that permits no blank checks its number box.
        alMostrar(Of frmInputBox)(Sub(f)
                                      control(f, "num").Text = "7"
                                      ' The timer closes any message raised by OK; if the dialog
                                      ' did not accept, Cancel is clicked so the modal call
                                      ' returns instead of hanging.
                                      Dim reloj As Timer = cerrarMensajes()
                                      CType(control(f, "botOk"), Button).PerformClick()
                                      reloj.Dispose()
                                      If Not f.ok Then CType(control(f, "botCancelar"), Button).PerformClick()
                                  End Sub)
        Assert.Equal(7.0, mb.InputBox("Cantidad", "Prueba", "", "N", "", 0, False, 0, 0))
        Dim c As conexion = productos()
        alMostrar(Of frmInputCombo)(Sub(f)
                                        ' The combo is set by code, and getCombo returns that
                                        ' code.
                                        CType(control(f, "cbo"), mbCombo).codigoBuscar("H142", False)
                                        CType(control(f, "botOk"), Button).PerformClick()
                                    End Sub)
        Assert.Equal("H142", c.getCombo("Producto", "Prueba", "select plu as Codigo,desclarga as Descripcion from maeplu where plu like 'H14%'", "Producto", "C"))
    End Sub

    <Fact>
    Public Sub UtilidadesArmanSQLTextoYFechas()
        Dim sCampos As String = "", sValores As String = ""
        ' Each call appends a backquoted name and a value formatted by type: C escapes the quote
        ' as \', N stays raw, D gives 'yyyy-MM-dd', and H gives a 24-hour time, so 2:05:09 PM
        ' becomes '14:05:09'.
        mb.SetVariable("nombre", "O'Neil", "C", sCampos, sValores)
        mb.SetVariable("precio", "12.5", "N", sCampos, sValores)
        mb.SetVariable("fecha", #3/9/2026#, "D", sCampos, sValores)
        mb.SetVariable("hora", #2:05:09 PM#, "H", sCampos, sValores)
        Assert.Equal("`nombre`,`precio`,`fecha`,`hora`", sCampos)
        Assert.Equal("'O\'Neil',12.5,'2026-03-09','14:05:09'", sValores)
        Assert.True(mb.esNumero("0012"))
        Assert.False(mb.esNumero("0A1"))
        ' The six letters get two leading spaces, (10-6)/2, and no trailing ones.
        Assert.Equal("  centro", mb.centra("centro", 10))
        ' 12.5 comes back with two decimals, right-aligned in 10 characters.
        Assert.Equal("     12.50", mb.Formato(12.5, 8, 2))
        ' 2028 is a leap year, so February ends on the 29th.
        Assert.Equal(#2/29/2028#, mb.getFinalMes(#2/10/2028#))
        Assert.Equal("<tr>" & vbNewLine & "<td  align='right'  ><font color='black' face='Courier New' size=1>5</font></td>" & vbNewLine & "</tr>", mb.htmlLinea(mb.htmlCelda("5")).Trim)
        ' A value passed through crypt and then deCrypt must come back unchanged.
        Assert.Equal("Clave 1", mb.deCrypt(mb.crypt("Clave 1")))
        Dim sArchivo As String = IO.Path.Combine(IO.Path.GetTempPath(), "h14_utilidades.txt")
        ' The accented "línea" must survive writing to the file and reading it back.
        mb.string2File(sArchivo, "línea")
        Assert.True(mb.File(sArchivo))
        Assert.Equal("línea", mb.file2String(sArchivo))
        mb.borrarArchivo(sArchivo)
        Assert.False(mb.File(sArchivo))
    End Sub

    <Fact>
    Public Sub CorreoLlegaALaPasarela()
        ' Iniciar(0) returns the stub's port, and http_proxy points the mail request at it.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & Stubs.PasarelaCorreo.Iniciar(0))
        Assert.Equal("OK", mb.correoEnviar("Tienda", "tienda@melre.example", "Compras", "compras@melre.example", "No hay H14", "Se agotó H14 CORBATA #2 & más"))
        Dim sCorreo As String = spool("correo")
        Assert.Contains("emisor: Tienda<tienda@melre.example>" & vbCrLf & "destinatario: Compras<compras@melre.example>" & vbCrLf &
                        "asunto: No hay H14" & vbCrLf & "mensaje: Se agotó H14 CORBATA #2 & más", sCorreo)
    End Sub

    <Fact>
    Public Sub QuickSortOrdenaHastaElUltimo()
        Dim a() As String = {"d", "b", "e", "a", "c"}
        ' Sorts the array in place, including its last element.
        mb.QuickSort(a)
        Assert.Equal({"a", "b", "c", "d", "e"}, a)
    End Sub

    <Fact>
    Public Sub SiguienteTablaConRightJoinYTextoCorto()
        ' Returns the table that follows "right join"; text with no join comes back as it is.
        Assert.Equal("maetie", mb.getNextTabla("right join maetie on a=b"))
        Assert.Equal("abc", mb.getNextTabla("abc"))
    End Sub
End Class
