' Lists repair orders in a grid, filtered by a date range and a status option. From the selected
' order the user can create a new order, annul an order, open its items, run cla.modificar or
' print tickets. Most actions first reload cla with buscar, using the grid's reparacion_numero
' column, so cla's fields follow the selected row. botones sets which buttons are enabled from
' that loaded state. Printing needs every item to have at least one repair assigned.
Imports Libreria

Public Class frmReparaciones
  Public cnx As conexion
  Public cla As clsReparaciones
  ''' <summary>
  ''' This flag is cleared while refrescar refills the grid, so grd_CurrentCellChanged returns early
  ''' and does not call botones until the reload is done.
  ''' </summary>
  Public bDataBindingComplete As Boolean = False


  Private Sub refrescar()
    bDataBindingComplete = False
    ' The date range includes both ends. Each status option except Anuladas and Todas adds anulada
    ' = 'N' and an Estado LIKE condition. Anuladas adds only anulada = 'S'. Todas adds nothing, so
    ' annulled orders also appear. For example, with Reparadas checked, cWhereInterno is "Estado
    ' like '%REPARADA%'".
    Dim cWhere As String = "fecha>=" & mb.fecha(fecIni.Value) & " and fecha<=" & mb.fecha(fecFin.Value)
    Dim cWhereInterno As String = ""
    If opcAsignadas.Checked = True Then
      cWhere += " and anulada = 'N'"
      cWhereInterno += "Estado like '%ASIGNADA%'"
    ElseIf opcAvisadas.Checked = True Then
      cWhere += " and anulada = 'N'"
      cWhereInterno += "Estado like '%AVISADA%'"
    ElseIf opcRecibidas.Checked = True Then
      cWhere += " and anulada = 'N'"
      cWhereInterno += "Estado like '%RECIBIDA%'"
    ElseIf opcRecogidas.Checked = True Then
      cWhere += " and anulada = 'N'"
      cWhereInterno += "Estado like '%RECOGIDA%'"
    ElseIf opcReparadas.Checked = True Then
      cWhere += " and anulada = 'N'"
      cWhereInterno += "Estado like '%REPARADA%'"
    ElseIf opcAnuladas.Checked = True Then
      cWhere += " and anulada = 'S'"
    ElseIf opcTodas.Checked = True Then
    End If

    ' The two filters go to catalogo as separate arguments, and the last argument is empty.
    ' botones runs only after the flag is set back to True.
    grd.catalogo(Me.cla, grd.modo.esConsulta, cWhere, cWhereInterno, "")
    bDataBindingComplete = True
    botones()
  End Sub

  ''' <summary>
  ''' clase is read late-bound for the caption and then assigned to cla, so it must be a
  ''' clsReparaciones.
  ''' </summary>
  Sub New(ByVal con As conexion, ByVal clase As Object)

    ' Llamada necesaria para el diseñador.
    InitializeComponent()

    Me.Text = clase.grid_descripcion
    cnx = con
    cla = clase
    grd.conexion = con
    ' The grid receives the connection before the first refrescar. That first call uses the date
    ' pickers' initial values, and Load refreshes again with the defaults.
    refrescar()

  End Sub

  Private Sub frmReparaciones_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

  End Sub

  Private Sub frmReparaciones_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    ' Saves the form's parameters for obtenerParametros to read back in Load.
    mb.forma.guardarParametros(Me)
  End Sub

  Private Sub frmReparaciones_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    mb.forma.obtenerParametros(Me)
    ' The default range runs from the start of the month of cnx.fecha up to cnx.fecha.
    fecIni.Value = mb.getInicioMes(cnx.fecha)
    fecFin.Value = cnx.fecha
    refrescar()
  End Sub

  Private Sub botNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botNuevo.Click
    ' Items open for the new order only when nuevo returns True.
    If cla.nuevo = True Then
      ' The number is kept before refrescar, which moves cla to the grid's current row.
      Dim iNumero As Integer = cla.reparacion_numero
      grd.refrescar()
      productos(iNumero)
    End If
  End Sub

  Private Sub botSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botSalir.Click
    Me.Close()
  End Sub

  Private Sub productos(Optional ByVal iNumero As Integer = 0)
    ' Zero means "use the current grid row", so this reads reparacion_numero from that row.
    If iNumero = 0 Then iNumero = grd.columnaValor(grd.columnaTituloPos("reparacion_numero"))
    cla.buscar(iNumero)
    ' The items window gets the loaded order's anulada flag and number. The grid is refreshed
    ' after mostrar returns.
    Dim claRep As New clsReparacionesPlu(cnx, cla.anulada)
    claRep.estructura()
    claRep.reparacion_numero = cla.reparacion_numero
    claRep.mostrar(Me)
    grd.refrescar()
  End Sub

  Private Sub grd_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd.CellMouseDoubleClick
    ' Only a double click on a row opens its items, not one on a header.
    If CType(e, DataGridViewCellMouseEventArgs).RowIndex > -1 Then
      productos()
    End If
  End Sub

  Private Sub botProductos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botProductos.Click
    productos()
  End Sub

  Private Sub botCliente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botCliente.Click
    ' botones disables this button when the order already has a cliente, so this runs only for
    ' orders without one.
    cla.reparacion_numero = grd.columnaValor(grd.columnaTituloPos("reparacion_numero"))
    cla.modificar()
    grd.refrescar()
  End Sub

  Private Function tiqueteEncabezado(ByVal bConEmpresa As Boolean) As String
    Dim ls As New clsString
    Dim rs As New clsDataTable
    ' Reads the row for the cashier's tienda. The company lines appear only when bConEmpresa is
    ' True. The phone line is skipped when it is blank or ".".
    rs = cnx.tabla("select * from maetie where tienda=" & cnx.caj.tienda)
    ls.Clear()
    ls.linea(mb.centra("COMPROBANTE DE REPARACION", cnx.caj.tiquete_ancho))
    If bConEmpresa = True Then
      ls.linea(mb.centra(rs.texto("empresa"), cnx.caj.tiquete_ancho))
      ls.linea(mb.centra(rs.texto("nombre"), cnx.caj.tiquete_ancho))
      ls.linea(mb.centra(rs.texto("direccion"), cnx.caj.tiquete_ancho))
      If rs.texto("telefono") <> "" And rs.texto("telefono") <> "." Then ls.linea(mb.centra("Telefono: " & rs.texto("telefono"), cnx.caj.tiquete_ancho))
    End If
    ls.linea(mb.repeat(cnx.caj.tiquete_ancho, "-"))
    ' These fields come from cla, so the caller must load it with buscar first.
    ls.linea("NUMERO..: " & Me.cla.reparacion_numero)
    ls.linea("CLIENTE.: " & Me.cla.nombre)
    ls.linea("VENDEDOR: " & Me.cla.vendedor)
    ' Prints the date stored with the order.
    ls.linea("RECIBIDA: " & CDate(Me.cla.fecha))
    ls.linea(mb.repeat(cnx.caj.tiquete_ancho, "-"))
    Return ls.Texto
  End Function

  Private Sub tiquete()
    If Me.cla.buscar(Me.grd.columnaValor(grd.columnaTituloPos("reparacion_numero"))) = False Then Return
    ' The left join counts items that have no repair assigned. Any nonzero count blocks printing.
    If cnx.executeScalar("select count(*) from reparaciones_plu left join reparaciones_arreglos using(reparacion_numero,correlativo) where reparaciones_plu.reparacion_numero=" & Me.cla.reparacion_numero & " and reparaciones_arreglos.id is null") <> 0 Then
      MsgBox("Existen productos que no tienen asignado que arreglo se le va a hacer. Asignelos", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
      Return
    End If
    Dim tm As New clsTM(cnx)
    Dim cTiquete As String = tiqueteEncabezado(True)
    Dim cText As New clsString
    cText.Clear()
    cText.Add(cTiquete)
    ' First pass: a single ticket with the full header and every item, sent with imprime.
    Dim rd As clsDataTable = Me.cnx.tabla("select * from reparaciones_plu where reparacion_numero=" & Me.cla.reparacion_numero & " order by correlativo")
    Dim clsTem As New clsString
    Dim rdTem As clsDataTable
    Dim cTempLinea As String
    While rd.eof = False
      cText.linea("No: " & rd.texto("correlativo") & " " & rd.texto("desclarga"))
      clsTem.Clear()
      clsTem.Add("ENTREGAR: " & Format(rd.fields("entrega_fecha"), "dd/MM/yyyy"))
      rdTem = Me.cnx.tabla("select reparaciones_tipos.descripcion from reparaciones_arreglos inner join reparaciones_tipos using(reparacion_tipo) where reparacion_numero=" & Me.cla.reparacion_numero & " and correlativo=" & rd.texto("correlativo"))
      clsTem.Add(" REPARAR:")
      ' Descriptions are joined by row position. The first gets a leading space, the last gets " y
      ' " and the middle ones a comma. Three repairs A, B, C give " A,B y C". A single repair
      ' gives " A", because position 0 is checked first.
      Do While rdTem.eof = False
        If rdTem.absoluteposition = 0 Then
          clsTem.Add(" " & rdTem.texto("descripcion"))
        ElseIf rdTem.absoluteposition = (rdTem.recordCount - 1) Then
          clsTem.Add(" y " & rdTem.texto("descripcion"))
        Else
          clsTem.Add("," & rdTem.texto("descripcion"))
        End If
        rdTem.moveNext()
      Loop
      ' Splits the text into lines using the ticket width. The loop ends only when getTokenAncho
      ' returns an empty string.
      cTempLinea = mb.getTokenAncho(clsTem.Texto, cnx.caj.tiquete_ancho)
      Do While cTempLinea <> ""
        cText.linea(cTempLinea)
        cTempLinea = mb.getTokenAncho(clsTem.Texto, cnx.caj.tiquete_ancho)
      Loop
      cText.salto()
      cText.linea(mb.repeat(cnx.caj.tiquete_ancho, "-"))
      cText.salto()
      rd.moveNext()
    End While
    cText.salto()
    tm.imprime(cText.Texto)
    'Ahora todo de nuevo
    cTiquete = tiqueteEncabezado(False)
    rd = Me.cnx.tabla("select * from reparaciones_plu where reparacion_numero=" & Me.cla.reparacion_numero & " order by correlativo")
    Do While rd.eof = False
      cText.Clear()
      cText.Add(cTiquete)
      cText.linea("No: " & rd.texto("correlativo") & " " & rd.texto("desclarga"))
      clsTem.Clear()
      clsTem.Add("ENTREGAR: " & Format(rd.fields("entrega_fecha"), "dd/MM/yyyy"))
      rdTem = Me.cnx.tabla("select reparaciones_tipos.descripcion,puntos from reparaciones_arreglos inner join reparaciones_tipos using(reparacion_tipo) where reparacion_numero=" & Me.cla.reparacion_numero & " and correlativo=" & rd.texto("correlativo"))
      clsTem.Add(" REPARAR:")
      Do While rdTem.eof = False
        If rdTem.absoluteposition = 0 Then
          clsTem.Add(" " & rdTem.texto("descripcion") & "(" & rdTem.texto("puntos") & ")")
        ElseIf rdTem.absoluteposition = (rdTem.recordCount - 1) Then
          clsTem.Add(" y " & rdTem.texto("descripcion") & "(" & rdTem.texto("puntos") & ")")
        Else
          clsTem.Add("," & rdTem.texto("descripcion") & "(" & rdTem.texto("puntos") & ")")
        End If
        rdTem.moveNext()
      Loop
      cTempLinea = mb.getTokenAncho(clsTem.Texto, cnx.caj.tiquete_ancho)
      Do While cTempLinea <> ""
        cText.linea(cTempLinea)
        cTempLinea = mb.getTokenAncho(clsTem.Texto, cnx.caj.tiquete_ancho)
      Loop
      cText.salto()
      cText.linea(mb.repeat(cnx.caj.tiquete_ancho, "-"))
      tm.imprimeConEject(cText.Texto)
      rd.moveNext()
    Loop
    tm.Eject(cnx.caj.tiquete_eject)

  End Sub

  Private Sub botImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botImprimir.Click
    tiquete()
  End Sub

  Private Sub botFiltrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botFiltrar.Click
    ' Disabling the button while refreshing blocks repeated clicks.
    botFiltrar.Enabled = False
    refrescar()
    botFiltrar.Enabled = True
  End Sub

  Private Sub botAnular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botAnular.Click
    ' Nothing happens when the row's order is not found. The grid reloads only when anular returns
    ' True.
    If Me.cla.buscar(Me.grd.columnaValor(grd.columnaTituloPos("reparacion_numero"))) = False Then
      Return
    End If
    If Me.cla.anular = True Then
      refrescar()
    End If
  End Sub

  Private Sub grd_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grd.CurrentCellChanged
    If Me.bDataBindingComplete = False Then Return
    botones()
  End Sub
  Private Sub botones()
    ' With no rows, the four action buttons are disabled.
    If grd.registros <= 0 Then
      Me.botAnular.Enabled = False
      Me.botCliente.Enabled = False
      Me.botProductos.Enabled = False
      Me.botImprimir.Enabled = False
      Return
    End If
    ' If buscar fails, the buttons keep whatever state they had before.
    If Me.cla.buscar(Me.grd.columnaValor(grd.columnaTituloPos("reparacion_numero"))) = False Then
      Return
    End If
    Me.botAnular.Enabled = True
    Me.botCliente.Enabled = True
    Me.botProductos.Enabled = True
    Me.botImprimir.Enabled = True
    ' An annulled order disables annul, items and print. The customer button depends only on
    ' whether cliente is empty.
    If Me.cla.cliente <> "" Then
      Me.botCliente.Enabled = False
    End If
    If Me.cla.anulada = "S" Then
      Me.botAnular.Enabled = False
      Me.botProductos.Enabled = False
      Me.botImprimir.Enabled = False
    End If
  End Sub
End Class
