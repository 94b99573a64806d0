' Lets staff manage the items of one repair order and move each one through assignment, repaired,
' customer notified and picked up. The main grid lists the order's items. Each stage button
' reloads the selected row into cla, asks for a date, sets a fixed state number, saves and
' refreshes the grid. arreglosRefrescar runs whenever the current cell changes, but only after the
' first Activated event sets bDataBindingComplete; it enables or disables the buttons from the
' stored dates and reloads the lower grid of the item's repair jobs.
Imports Libreria

Public Class frmReparacionesPLU
    Public cnx As Libreria.conexion
    ''' <summary>
    ''' Holds whichever item row was last loaded by buscar; every button handler reuses it, so it
    ''' reflects the most recent selection.
    ''' </summary>
    Public cla As clsReparacionesPlu
    ''' <summary>
    ''' Stays False until the first activation, so CurrentCellChanged events fired while the grid
    ''' binds do not run arreglosRefrescar against a half-loaded grid.
    ''' </summary>
    Public bDataBindingComplete As Boolean = False
    ''' <summary>
    ''' "S" marks a cancelled order and leaves every action button disabled.
    ''' </summary>
    Public sAnulada As String
    Public Sub New(ByVal con As Libreria.conexion, ByVal clase As Object, ByVal Anulada As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' clase is typed Object, so grid_descripcion and later members are resolved at run time.
        Me.Text = clase.grid_descripcion
        sAnulada = Anulada
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        cnx = con
        cla = clase
        grd.conexion = con
        ' Read-only listing restricted to the order number already held by the class object.
        grd.catalogo(cla, Libreria.mbGrid.modo.esConsulta, "reparacion_numero=" & cla.reparacion_numero, "", "")

    End Sub

    Private Sub botNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botNuevo.Click
        cla.nuevo()
        grd.refrescar()
    End Sub

    Private Sub botSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botSalir.Click
        ' Saves the form's layout before closing; Load restores it.
        mb.forma.guardarParametros(Me)
        Me.Close()
    End Sub

    Private Sub botAsignacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botAsignacion.Click
        Dim dfecha As Date
        ' Finds the grid column of the "id" field, reads its value in the current row and loads
        ' that record into cla; on failure the click does nothing.
        If cla.buscar(mb.Valor(grd.columnaValor(grd.columnaCampoPos(cnx.base, "reparaciones_plu", "id")))) = False Then
            Exit Sub
        End If
        ' Assignment requires at least one repair job recorded for this exact item (order number
        ' plus correlativo).
        If cnx.executeScalar("select count(*) from reparaciones_arreglos where reparacion_numero=" & cla.reparacion_numero & _
                             " and correlativo=" & cla.correlativo) = 0 Then
            MsgBox("No se han asignado los arreglos que se van a hacer al producto", MsgBoxStyle.Critical)
            Exit Sub
        End If

        Dim iReparador As Integer = cnx.getCombo("Ingrese el Sastre", "Reparaciones", "select reparador as Codigo,Nombre from reparadores", "Sastres", "N")
        ' A returned 0 is treated as cancellation.
        If iReparador = 0 Then
            MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
            Exit Sub
        Else
            cla.reparador = iReparador
        End If

        ' A stored date on or before 1900-01-01 counts as unset; the received date is asked for
        ' only then, while the delivery and assignment dates are always asked for.
        If CDate(cla.recibido_fecha) <= DateSerial(1900, 1, 1) Then
            dfecha = cnx.fecha
            dfecha = mb.InputBox("Ingrese la Fecha en que fue Recibida", "Reparaciones", dfecha, "F", "", 0, True, 0, 0)
            ' The input box result 1900-01-01 is treated as cancellation, so nothing is saved.
            If dfecha = DateSerial(1900, 1, 1) Then
                MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
                Exit Sub
            Else
                ' Dates are kept as "yyyy-MM-dd" text in the class.
                cla.recibido_fecha = Format(dfecha, "yyyy-MM-dd")
            End If
        End If

        If CDate(cla.entrega_fecha) <= DateSerial(1900, 1, 1) Then
            dfecha = cnx.fecha
        Else
            dfecha = cla.entrega_fecha
        End If
        dfecha = mb.InputBox("Ingrese la Fecha de Entrega", "Reparaciones", dfecha, "F", "", 0, True, 0, 0)
        If dfecha = DateSerial(1900, 1, 1) Then
            MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
            Exit Sub
        Else
            cla.entrega_fecha = Format(dfecha, "yyyy-MM-dd")
        End If

        If CDate(cla.asignada_fecha) <= DateSerial(1900, 1, 1) Then
            dfecha = cnx.fecha
        Else
            dfecha = cla.asignada_fecha
        End If
        dfecha = mb.InputBox("Ingrese la Fecha de Asignación", "Reparaciones", dfecha, "F", "", 0, True, 0, 0)
        If dfecha = DateSerial(1900, 1, 1) Then
            MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
            Exit Sub
        Else
            cla.asignada_fecha = Format(dfecha, "yyyy-MM-dd")
        End If

        ' Each stage writes its own fixed state (2 assigned, 3 repaired, 4 notified, 5 picked up)
        ' regardless of the current one, so pressing Reparada on a state-4 item sets it back to 3.
        cla.reparacion_estado = 2
        cla.reparador = iReparador
        cla.actualizar()
        grd.refrescar()
    End Sub

    Private Sub botReparada_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botReparada.Click
        Dim dfecha As Date
        If cla.buscar(mb.Valor(grd.columnaValor(grd.columnaCampoPos(cnx.base, "reparaciones_plu", "id")))) = False Then
            Exit Sub
        End If

        ' Offers the stored date if one exists, otherwise the connection's current date.
        If CDate(cla.reparada_fecha) <= DateSerial(1900, 1, 1) Then
            dfecha = cnx.fecha
        Else
            dfecha = cla.reparada_fecha
        End If

        dfecha = mb.InputBox("Ingrese la Fecha de Reparada", "Reparaciones", dfecha, "F", "", 0, True, 0, 0)

        If dfecha = DateSerial(1900, 1, 1) Then
            MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
            Exit Sub
        Else
            cla.reparada_fecha = Format(dfecha, "yyyy-MM-dd")
        End If

        cla.reparacion_estado = 3
        ' Saves the loaded record, then reloads the grid so the new state and date show.
        cla.actualizar()
        grd.refrescar()
    End Sub

    Private Sub botAvisada_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botAvisada.Click
        Dim dfecha As Date
        If cla.buscar(mb.Valor(grd.columnaValor(grd.columnaCampoPos(cnx.base, "reparaciones_plu", "id")))) = False Then
            Exit Sub
        End If

        If CDate(cla.avisada_fecha) <= DateSerial(1900, 1, 1) Then
            dfecha = cnx.fecha
        Else
            dfecha = cla.avisada_fecha
        End If

        dfecha = mb.InputBox("Ingrese la Fecha en que se Avisó al Cliente", "Reparaciones", dfecha, "F", "", 0, True, 0, 0)

        If dfecha = DateSerial(1900, 1, 1) Then
            MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
            Exit Sub
        Else
            cla.avisada_fecha = Format(dfecha, "yyyy-MM-dd")
        End If

        cla.reparacion_estado = 4
        cla.actualizar()
        grd.refrescar()
    End Sub

    Private Sub botRecogida_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botRecogida.Click
        Dim dfecha As Date
        If cla.buscar(mb.Valor(grd.columnaValor(grd.columnaCampoPos(cnx.base, "reparaciones_plu", "id")))) = False Then
            Exit Sub
        End If


        If CDate(cla.recogida_fecha) <= DateSerial(1900, 1, 1) Then
            dfecha = cnx.fecha
        Else
            dfecha = cla.recogida_fecha
        End If

        dfecha = mb.InputBox("Ingrese la Fecha en que la Recogió el Cliente", "Reparaciones", dfecha, "F", "", 0, True, 0, 0)

        If dfecha = DateSerial(1900, 1, 1) Then
            MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
            Exit Sub
        Else
            cla.recogida_fecha = Format(dfecha, "yyyy-MM-dd")
        End If

        cla.reparacion_estado = 5
        cla.actualizar()
        grd.refrescar()
    End Sub

    Public bPrimero As Boolean = True
    Private Sub frmReparacionesPLU_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Runs once: enables the refresh logic, applies it to the first row, and starts a new item
        ' straight away when the order has none.
        If bPrimero = True Then
            bPrimero = False
            bDataBindingComplete = True
            arreglosRefrescar()
            If grd.registros = 0 Then botNuevo.PerformClick()
        End If
    End Sub

    Private Sub frmReparacionesPLU_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        mb.forma.obtenerParametros(Me)
    End Sub

    Private Sub frmReparacionesPLU_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        mb.forma.guardarParametros(Me)
    End Sub

    Private Sub botArreglos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botArreglos.Click
        If cla.buscar(mb.Valor(grd.columnaValor(grd.columnaCampoPos(cnx.base, "reparaciones_plu", "id")))) = False Then
            Exit Sub
        End If
        ' The class method records the jobs; only the lower grid is reloaded afterwards.
        cla.arreglos()
        grdArr.refrescar()
    End Sub

    Private Sub grd_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd.CurrentCellChanged
        ' Keeps the buttons and the job list in step with the selected row.
        arreglosRefrescar()
    End Sub
    Private Sub grd_RowEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd.RowEnter

    End Sub
    Private Sub arreglosRefrescar()
        Dim dato As Integer
        If bDataBindingComplete = False Then Exit Sub
        dato = mb.Valor(grd.columnaValor(grd.columnaCampoPos(cnx.base, "reparaciones_plu", "id")))
        ' A cancelled order with no items still goes on, so its buttons are disabled below.
        If cla.buscar(dato) = False And sAnulada <> "S" Then
            Exit Sub
        End If
        ' Once any stage date is set, or the order is cancelled, every button is disabled; the
        ' checks below then re-enable only the stages still unset. botNuevo is never re-enabled
        ' here.
        If cla.asignada_fecha <> "0001-01-01" Or _
            cla.avisada_fecha <> "0001-01-01" Or _
            cla.recogida_fecha <> "0001-01-01" Or _
            cla.reparada_fecha <> "0001-01-01" Or sAnulada = "S" Then
            botArreglos.Enabled = False
            botAsignacion.Enabled = False
            botAvisada.Enabled = False
            botNuevo.Enabled = False
            botRecogida.Enabled = False
            botReparada.Enabled = False
        End If
        If sAnulada = "S" Then Exit Sub

        ' These comparisons read the unset value as the literal text "0001-01-01", unlike the
        ' handlers, which compare parsed dates against 1900-01-01.
        If cla.asignada_fecha = "0001-01-01" Then
            botAsignacion.Enabled = True
        End If
        If cla.avisada_fecha = "0001-01-01" Then
            botAvisada.Enabled = True
        End If
        If cla.recogida_fecha = "0001-01-01" Then
            botRecogida.Enabled = True
        End If
        If cla.reparada_fecha = "0001-01-01" Then
            botReparada.Enabled = True
        End If

        ' Jobs can be set only before the item is repaired and while it has no jobs yet.
        If cla.reparada_fecha = "0001-01-01" And cnx.executeScalar("select count(*) from reparaciones_arreglos where reparacion_numero=" & cla.reparacion_numero & _
                             " and correlativo=" & cla.correlativo) = 0 Then
            botArreglos.Enabled = True
        End If
        ' The job grid is rebuilt on every refresh: structure cleared, one "Arreglo" description
        ' column, rows joined to their job type and filtered to this item.
        With grdArr
            .estructuraBorrar()
            .conexion = cnx
            .modoAsignar(mbGrid.modo.esConsulta)
            .colTextoAdd(cnx.base, "reparaciones_tipos", "descripcion", "Arreglo", True, True)
            .mostrar("reparaciones_arreglos inner join reparaciones_tipos using(reparacion_tipo)", "reparacion_numero=" & cla.reparacion_numero & " and correlativo=" & cla.correlativo, "", "")
        End With
    End Sub
End Class
