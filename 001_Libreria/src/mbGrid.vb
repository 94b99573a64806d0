Imports MySql.Data.MySqlClient
Imports modLibreria
''' <summary>
''' Wraps the grid `grd` in a control. Column definitions are added first, each carrying a qualified
''' field name and a title. `mostrar` turns those columns into a SELECT and `refrescar` fills
''' `miDataSet` from MySQL. The result is bound through `bindingSource`. The late-bound `clase`
''' object validates edits and saves batches, and `catalogo` rebuilds the columns from the
''' `grd_maestro`, `grd_detalle` and `grd_usuario` tables.
''' </summary>
Public Class mbGrid
    ''' <summary>
    ''' `cnx` must be assigned, through `conexion` or `catalogo`, before `refrescar` or
    ''' `colComboAdd` run. `modoGrid` starts at 0, which `refrescar` and `grd_KeyDown` treat as
    ''' `esConsulta` until `modoAsignar` is called.
    ''' </summary>
    Private cnx As conexion, modoGrid As modo
    ''' <summary>
    ''' `sSQL` keeps the statement without ORDER BY or LIMIT. `refrescar` appends them on every
    ''' call, so a new limit applies without rebuilding the columns.
    ''' </summary>
    Dim sFrom As String, sWhere As String, sHaving As String, sOrderBy As String, sSQL As String
    Dim da As MySqlDataAdapter
    Dim frm As New clsForma
    ''' <summary>
    ''' `refrescar` replaces this set on every fetch. `registros`, `columnaValor`, `botFiltrar` and
    ''' validation all read `Tables(0)`, which exists only after a successful fill.
    ''' </summary>
    Dim miDataSet As New DataSet
    ''' <summary>
    ''' Created in `setupThePrinting` and read page by page in `MyPrintDocument_PrintPage`, so
    ''' printing always uses the grid as it was when the dialog was accepted.
    ''' </summary>
    Dim MyDataGridViewPrinter As clsGrdImprimir 'clase para imprimir el grid
    Dim bDistinct As Boolean
    ''' <summary>
    ''' Indexes of the code and description columns reported by `Seleccion`. They index both result
    ''' columns (in `refrescar`) and grid cells (in `seleccionEvento`). The two agree because the
    ''' SELECT lists fields in grid column order.
    ''' </summary>
    Dim iCodigoCol, iDescripcionCol As Integer
    ''' <summary>
    ''' The mode decides which edit buttons show, whether cells are editable, what Enter does, and
    ''' whether a fetch can raise `Seleccion` without binding.
    ''' </summary>
    Enum modo
        esConsulta = 0
        esCatalogo = 1
        esCombo = 2
        esCatalogoSinAgregar = 3
    End Enum
    ''' <summary>
    ''' Raised with empty strings when a combo-mode fetch returns no rows.
    ''' </summary>
    Event Seleccion(ByVal sCodigo As String, ByVal sDescripcion As String) 'Evento para el combobox
    Event CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Event CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Event CellContentDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Event DataBindingComplete(ByVal sender As Object, ByVal e As System.EventArgs)
    Event RowEnter(ByVal sender As Object, ByVal e As System.EventArgs)


    Public WriteOnly Property conexion() As conexion
        Set(ByVal value As conexion)
            cnx = value
        End Set
    End Property
    Public ReadOnly Property currentCell() As DataGridViewCell
        Get
            Return grd.CurrentCell
        End Get
    End Property
    ''' <summary>
    ''' `fila`, `columna` and `lineaActual` read `grd.CurrentCell`, so they need a current cell to
    ''' exist.
    ''' </summary>
    Public ReadOnly Property fila() As Integer
        Get
            Return grd.CurrentCell.RowIndex
        End Get
    End Property
    Public ReadOnly Property filas() As Integer
        Get
            Return grd.Rows.Count
        End Get
    End Property
    Public ReadOnly Property columnas() As Integer
        Get
            Return grd.ColumnCount
        End Get
    End Property
    Public ReadOnly Property grid() As DataGridView
        Get
            Return grd
        End Get
    End Property
    Public ReadOnly Property columna() As Integer
        Get
            Return grd.CurrentCell.ColumnIndex
        End Get
    End Property
    ''' <summary>
    ''' `mostrar` builds its SELECT only from the columns present, so after clearing, the columns
    ''' must be added again before the next `mostrar`.
    ''' </summary>
    Sub estructuraBorrar()
        grd.Columns.Clear()
    End Sub
    Public Property codigoCol() As Integer
        Get
            Return iCodigoCol
        End Get
        Set(ByVal value As Integer)
            iCodigoCol = value
        End Set
    End Property
    Public Property descripcionCol() As Integer
        Get
            Return iDescripcionCol

        End Get
        Set(ByVal value As Integer)
            iDescripcionCol = value
        End Set
    End Property
    ''' <summary>
    ''' Setting moves to row `value` while keeping the current column. Getting and setting both need
    ''' an existing current cell.
    ''' </summary>
    Public Property lineaActual As Integer
        Get
            Return grd.CurrentCell.RowIndex
        End Get
        Set(ByVal value As Integer)
            grd.CurrentCell = grd.Item(grd.CurrentCell.ColumnIndex, value)
        End Set
    End Property
    ''' <summary>
    ''' Counts rows of the fetched table, including rows hidden by a `bindingSource` filter, so it
    ''' can differ from `filas`.
    ''' </summary>
    Public ReadOnly Property registros As Integer
        Get
            Return miDataSet.Tables(0).Rows.Count
        End Get
    End Property
    Public Property distinct() As Boolean
        Get
            Return bDistinct
        End Get
        Set(ByVal value As Boolean)
            bDistinct = value
        End Set
    End Property
    ''' <summary>
    ''' `esConsulta` and `esCombo` get identical settings here. They differ only in `refrescar` and
    ''' `grd_KeyDown`.
    ''' </summary>
    Public Sub modoAsignar(ByVal modo As modo)
        modoGrid = modo
        If modoGrid = mbGrid.modo.esConsulta Then
            botBorrar.Visible = False
            botGrabar.Visible = False
            botNuevo.Visible = False
            grd.ReadOnly = True
            grd.AllowUserToAddRows = False
            grd.AllowUserToDeleteRows = False
        ElseIf modoGrid = mbGrid.modo.esCombo Then
            botBorrar.Visible = False
            botGrabar.Visible = False
            botNuevo.Visible = False
            grd.ReadOnly = True
            grd.AllowUserToAddRows = False
            grd.AllowUserToDeleteRows = False
        ElseIf modoGrid = mbGrid.modo.esCatalogo Then 'Catalogo
            botBorrar.Visible = True
            botGrabar.Visible = True
            botNuevo.Visible = True
            grd.ReadOnly = False
            ' Mono's grid fails on its own new row (bound through the BindingSource): rows are added with botNuevo.
            grd.AllowUserToAddRows = False
            grd.AllowUserToDeleteRows = True
        ElseIf modoGrid = mbGrid.modo.esCatalogoSinAgregar Then 'Catalogo
            botBorrar.Visible = False
            botGrabar.Visible = False
            botNuevo.Visible = False
            grd.ReadOnly = False
            grd.AllowUserToAddRows = False
            grd.AllowUserToDeleteRows = False
        End If
    End Sub
    ''' <summary>
    ''' With 0 rows it returns "". With one row it returns that row regardless of the current cell.
    ''' Otherwise it reads the current grid row's bound `DataRow`, so sorting or filtering still
    ''' yields the row the user sees. `iCol` indexes result columns, which follow grid column order.
    ''' </summary>
    Public Function columnaValor(ByVal iCol As Integer) As String
        If miDataSet.Tables(0).Rows.Count = 0 Then
            Return ""
        ElseIf miDataSet.Tables(0).Rows.Count = 1 Then
            Return miDataSet.Tables(0).Rows(0).Item(iCol).ToString
        Else
            If grd.CurrentCell Is Nothing Then
                Return miDataSet.Tables(0).Rows(0).Item(iCol).ToString
            Else
                Return CType(grd.CurrentRow.DataBoundItem, DataRowView).Row.Item(iCol).ToString
            End If

        End If
    End Function
    ''' <summary>
    ''' Compares titles case-insensitively and returns the first match, or -1 when none matches.
    ''' </summary>
    Public Function columnaTituloPos(ByVal sTitulo As String) As Integer
        For i As Integer = 0 To grd.Columns.Count - 1
            If grd.Columns(i).HeaderText.ToLower = sTitulo.ToLower Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Matches the "base.tabla.campo" name built by the `col*Add` methods, case-insensitively.
    ''' Returns -1 for none, including query columns and number columns added without a table.
    ''' </summary>
    Public Function columnaCampoPos(ByVal sBase As String, ByVal sTabla As String, ByVal sCampo As String) As Integer
        For i As Integer = 0 To grd.Columns.Count - 1
            If grd.Columns(i).Name.ToLower = (sBase & "." & sTabla & "." & sCampo).ToLower Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' The name carries the qualified field that `campoGet` writes into the SELECT, and the title
    ''' becomes both its alias and `DataPropertyName`, so binding finds the result column. Example:
    ''' ("ventas","clientes","nombre","Nombre") yields "ventas.clientes.nombre as Nombre", bound to
    ''' column "Nombre".
    ''' </summary>
    Sub colTextoAdd(ByVal sBase As String, ByVal sTabla As String, ByVal sCampo As String, ByVal sTitulo As String, Optional ByVal bReadOnly As Boolean = False, Optional ByVal bVisible As Boolean = True)
        Dim colTextoDg As New DataGridViewTextBoxColumn
        colTextoDg.Name = sBase & "." & sTabla & "." & sCampo
        colTextoDg.HeaderText = sTitulo
        colTextoDg.DataPropertyName = sTitulo
        colTextoDg.ReadOnly = bReadOnly
        colTextoDg.Visible = bVisible
        grd.Columns.Add(colTextoDg)
    End Sub
    ''' <summary>
    ''' The option list is fetched through `cnx` at once, so the connection must be set before this
    ''' call. `sDisplay` and `sValue` must be columns of `sQuery`'s result.
    ''' </summary>
    Sub colComboAdd(ByVal sBase As String, ByVal sTabla As String, ByVal sCampo As String, ByVal sTitulo As String, ByVal sDisplay As String, ByVal sValue As String, ByVal sQuery As String, Optional ByVal bReadOnly As Boolean = False, Optional ByVal bVisible As Boolean = True)
        Dim colComboDg As New DataGridViewComboBoxColumn
        colComboDg.Name = sBase & "." & sTabla & "." & sCampo
        colComboDg.HeaderText = sTitulo
        colComboDg.DataPropertyName = sTitulo
        colComboDg.DisplayMember = sDisplay
        colComboDg.ValueMember = sValue
        Dim data As clsDataTable = cnx(sQuery)
        colComboDg.DataSource = data
        colComboDg.ReadOnly = bReadOnly
        colComboDg.Visible = bVisible
        grd.Columns.Add(colComboDg)
    End Sub
    ''' <summary>
    ''' The name is the SQL expression itself and goes verbatim into the SELECT before " as " and
    ''' the title. The column is always read-only because its value is computed by the query.
    ''' </summary>
    Sub colQueryAdd(ByVal sSQL As String, ByVal sTitulo As String, Optional ByVal bVisible As Boolean = True)
        Dim colTextoDg As New DataGridViewTextBoxColumn
        colTextoDg.Name = sSQL
        colTextoDg.HeaderText = sTitulo
        colTextoDg.DataPropertyName = sTitulo
        colTextoDg.ReadOnly = True
        colTextoDg.Visible = bVisible
        grd.Columns.Add(colTextoDg)
    End Sub
    ''' <summary>
    ''' The "d" format is also the marker that `grd_CellFormatting` and `validar_Keypress` use to
    ''' recognise a date column.
    ''' </summary>
    Sub colFechaAdd(ByVal sBase As String, ByVal sTabla As String, ByVal sCampo As String, ByVal sTitulo As String, Optional ByVal bReadOnly As Boolean = False, Optional ByVal bVisible As Boolean = True)
        Dim colFechaDg As New grdColumnaFecha
        colFechaDg.Name = sBase & "." & sTabla & "." & sCampo
        colFechaDg.HeaderText = sTitulo
        colFechaDg.DataPropertyName = sTitulo
        colFechaDg.ReadOnly = bReadOnly
        colFechaDg.DefaultCellStyle.Format = "d"
        colFechaDg.DefaultCellStyle.NullValue = ""
        colFechaDg.Visible = bVisible
        grd.Columns.Add(colFechaDg)
    End Sub
    ''' <summary>
    ''' `sFormato` is expected as a letter followed by a decimal count, such as "N2", because
    ''' `validar_Keypress` reads the characters after the first as the allowed decimals. With an
    ''' empty `sTabla` the name is `sCampo` alone, written as is into the SELECT.
    ''' </summary>
    Sub colNumeroAdd(ByVal sBase As String, ByVal sTabla As String, ByVal sCampo As String, ByVal sTitulo As String, ByVal sFormato As String, Optional ByVal bReadOnly As Boolean = False, Optional ByVal bVisible As Boolean = True)
        Dim colNumeroDg As New DataGridViewTextBoxColumn
        If sTabla = "" Then
            colNumeroDg.Name = sCampo
        Else
            colNumeroDg.Name = sBase & "." & sTabla & "." & sCampo
        End If
        colNumeroDg.HeaderText = sTitulo
        colNumeroDg.DataPropertyName = sTitulo
        colNumeroDg.DefaultCellStyle.Format = sFormato
        colNumeroDg.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        colNumeroDg.ReadOnly = bReadOnly
        colNumeroDg.Visible = bVisible
        grd.Columns.Add(colNumeroDg)
    End Sub
    ''' <summary>
    ''' Stores the clauses and lists every grid column in the SELECT, then fetches. Example: one
    ''' column "a.t.id" titled "Id", with FROM "T" and WHERE "x&gt;1", gives "SELECT  a.t.id as Id
    ''' FROM t WHERE (x&gt;1)". Parentheses keep an OR in the condition separate from anything
    ''' appended later. ORDER BY and LIMIT are left to `refrescar`.
    ''' </summary>
    Public Sub mostrar(ByVal New_From As String, ByVal New_Where As String, ByVal sNew_Having As String, ByVal New_OrderBy As String)
        'Crea instruccion SQL
        sFrom = LCase(New_From)
        sWhere = New_Where
        sHaving = sNew_Having
        sOrderBy = New_OrderBy
        'Agrega las columnas al SQL
        sSQL = ""
        For I = 0 To grd.ColumnCount - 1
            If sSQL = "" Then
                sSQL = "SELECT " & IIf(distinct = True, "distinct ", " ") & campoGet(I)
            Else
                sSQL = sSQL & "," & campoGet(I)
            End If
        Next

        sSQL = sSQL & " FROM " & sFrom & IIf(sWhere = "", "", " WHERE (" & sWhere & ")") & IIf(sHaving = "", "", " HAVING (" & sHaving & ")")
        refrescar()

    End Sub
    ''' <summary>
    ''' Rebuilds the final statement from `sSQL` on each call and does nothing until `mostrar` has
    ''' set it. A `numLimite` value of 50 appends " limit 50", while 0 or less appends no limit.
    ''' </summary>
    Sub refrescar()
        Dim iLimite As Integer = 0
        iLimite = mb.Valor(numLimite.Text)
        If sSQL = "" Then
            Exit Sub
        Else
            Dim sSQL1 As String = sSQL
            ' Without an order of its own, the query is sorted by id only when the text contains
            ' ".ID " (as in "a.t.id as Id"). Otherwise only the limit is added, because the table
            ' may have no id column.
            If sOrderBy = "" And InStr(UCase(sSQL), "ORDER BY") = 0 And InStr(UCase(sSQL), ".ID ") <> 0 Then
                sSQL1 = sSQL1 & " order by id" & IIf(iLimite > 0, " limit " & iLimite, "")
            ElseIf sOrderBy = "" And InStr(UCase(sSQL), "ORDER BY") = 0 And InStr(UCase(sSQL), ".ID ") = 0 Then
                sSQL1 = sSQL1 & IIf(iLimite > 0, " limit " & iLimite, "")
            ElseIf sOrderBy = "" Then
                sSQL1 = sSQL1 & " order by id" & IIf(iLimite > 0, " limit " & iLimite, "")
            Else
                sSQL1 = sSQL1 & " order by " & sOrderBy & IIf(iLimite > 0, " limit " & iLimite, "")
            End If
            ' A new set replaces the old one. On a failed fill the error is shown and the grid
            ' stays bound to the previous table.
            miDataSet = New DataSet


            Try
                da = New MySqlDataAdapter(sSQL1, cnx.conexionTexto)
                da.Fill(miDataSet)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error en Consulta", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
            ' In combo mode, a single match is reported straight away through `Seleccion` without
            ' showing it. No match reports empty strings. Only two or more rows are bound for the
            ' user to choose from.
            If modoGrid = modo.esCombo Then 'combo o consulta
                If miDataSet.Tables(0).Rows.Count = 0 Then
                    RaiseEvent Seleccion("", "")
                ElseIf miDataSet.Tables(0).Rows.Count = 1 Then
                    RaiseEvent Seleccion(miDataSet.Tables(0).Rows(0).Item(iCodigoCol).ToString, miDataSet.Tables(0).Rows(0).Item(iDescripcionCol).ToString)
                Else
                    gridAsignarDatos()
                End If

            Else
                gridAsignarDatos()
            End If

        End If
    End Sub


    ''' <summary>
    ''' Binding matches result columns by `DataPropertyName`, which is the title, so the alias
    ''' produced here must name the column with that title. A title containing a space and no
    ''' apostrophe goes through `mb.texto` first.
    ''' </summary>
    Private Function campoGet(ByVal iCol As Integer) As String
        Dim s As String = grd.Columns(iCol).HeaderText
        If Not InStr(s, " ") = 0 And InStr(s, "'") = 0 Then
            Return grd.Columns(iCol).Name & " as " & mb.texto(grd.Columns(iCol).HeaderText)
        Else
            Return grd.Columns(iCol).Name & " as " & grd.Columns(iCol).HeaderText
        End If
    End Function
    ''' <summary>
    ''' Turning off `AutoGenerateColumns` keeps only the defined columns, bound by
    ''' `DataPropertyName`. `cboCols` is refilled in column order, so its `SelectedIndex` equals the
    ''' grid column index that `buscar` uses.
    ''' </summary>
    Private Sub gridAsignarDatos()
        Me.grd.Dock = DockStyle.Fill
        Me.grd.AutoGenerateColumns = False
        Me.grd.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        ' The new table may have fewer rows than the current row's position, where Mono's grid throws.
        bindingSource.Position = 0
        bindingSource.DataSource = miDataSet.Tables(0)
        grd.DataSource = bindingSource
        bindingNavigator.BindingSource = bindingSource
        cboCols.Items.Clear()
        cboCols.Sorted = False
        For I = 0 To grd.Columns.Count - 1
            cboCols.Items.Add(grd.Columns(I).HeaderText)
        Next
    End Sub
    ''' <summary>
    ''' Late-bound call on `clase`, which must be set. On success the data is fetched again, so rows
    ''' show what the database now holds; on failure the pending changes stay in `miDataSet`.
    ''' </summary>
    Public Sub actualizar()
        If clase.actualizarLote(miDataSet) Then
            refrescar()
        End If
    End Sub
    ''' <summary>
    ''' Runs as the control is disposed, so unsaved edits get one last chance to be saved through
    ''' `actualizar`.
    ''' </summary>
    Private Sub mbGrid_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        If miDataSet.HasChanges Then
            If MessageBox.Show("¿Desea guardar los cambios?", "Productos", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                actualizar()
            End If
        End If

    End Sub
    Private Sub grd_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grd.CellBeginEdit
        'Para que no modifique el codigo del renglon
        If grd.CurrentCell.ColumnIndex = 0 And grd.CurrentRow.IsNewRow = False Then
            e.Cancel = True
        End If
    End Sub

    Private Sub grd_CellContentDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grd.CellContentDoubleClick
        RaiseEvent CellContentDoubleClick(sender, e)
    End Sub

    ''' <summary>
    ''' `SendKeys` queues the keys to the active window. Up then Tab take focus back to the edited
    ''' row and on to the next cell, so committing moves across rather than down.
    ''' </summary>
    Private Sub grd_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grd.CellEndEdit
        SendKeys.Send("{UP}")
        SendKeys.Send("{TAB}")
    End Sub

    Private Sub grd_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles grd.CellFormatting
        ' Only affects display: a null date shows as today, and a value at or below
        ' `DateTime.MinValue` shows blank with a salmon selection colour. The underlying data is
        ' unchanged.
        If grd.Columns(e.ColumnIndex).DefaultCellStyle.Format = "d" Then 'Formato de fecha
            If e.Value Is DBNull.Value Then
                e.Value = DateTime.Now.Date
            End If
            If e.Value <= DateTime.MinValue Then
                e.Value = ""
                e.CellStyle.SelectionBackColor = Color.LightSalmon
            End If
        End If
    End Sub

    Private Sub grd_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grd.CellMouseDoubleClick
        RaiseEvent CellMouseDoubleClick(sender, e)
    End Sub

    ' Under Mono the main window, active again once the refusal's message box closes, validates the cell again:
    ' the value just refused is refused again without a new message.
    Private sRechazado As String = ""
    Private Sub grd_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles grd.CellValidating
        ' The key joins row, column and typed text, for example "3|2|abc". A repeat validation of
        ' exactly that value in that cell is refused silently.
        Dim sCelda As String = e.RowIndex & "|" & e.ColumnIndex & "|" & CStr(e.FormattedValue)
        e.Cancel = (sCelda = sRechazado)
        If e.Cancel Then Exit Sub
        sRechazado = ""
        ' validar reads the row by its place in the table, which differs from the grid's once sorted or filtered.
        Dim iFila As Integer = miDataSet.Tables(0).Rows.IndexOf(CType(grd.Rows(e.RowIndex).DataBoundItem, DataRowView).Row)
        ' Mono's grid never marks the cell dirty while typing: a changed value counts as dirty.
        Dim bSucio As Boolean = grd.IsCurrentCellDirty Or CStr(e.FormattedValue) <> CStr(grd.Rows(e.RowIndex).Cells(e.ColumnIndex).FormattedValue)
        ' New and existing rows go through the same check, and a value left unchanged is never
        ' sent to `clase.validar`. A False result keeps the editor open on the refused value.
        If grd.CurrentRow.IsNewRow And bSucio Then
            If Not clase.validar(miDataSet, iFila, e.ColumnIndex, e.FormattedValue) Then
                e.Cancel = True
            End If
        ElseIf bSucio Then
            If Not clase.validar(miDataSet, iFila, e.ColumnIndex, e.FormattedValue) Then
                e.Cancel = True
            End If
        End If
        ' Remembered only when refused. Any validation that passes clears it earlier in the
        ' method.
        If e.Cancel Then sRechazado = sCelda
    End Sub
    Private Sub grd_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd.CurrentCellChanged
        ' Without a current cell, reading its column throws, and the box is cleared instead.
        ' `Finally` makes sure `CurrentCellChanged` is raised on both paths.
        Try

            cboCols.Text = "" & grd.Columns(grd.CurrentCell.ColumnIndex).HeaderText
        Catch ex As Exception
            cboCols.Text = ""
        Finally
            RaiseEvent CurrentCellChanged(sender, e)
        End Try

    End Sub
    ''' <summary>
    ''' Reads the code and description from the current grid row by the column indexes set in
    ''' `codigoCol` and `descripcionCol`.
    ''' </summary>
    Sub seleccionEvento()
        RaiseEvent Seleccion(grd.Rows(grd.CurrentCell.RowIndex).Cells(iCodigoCol).Value.ToString, grd.Rows(grd.CurrentCell.RowIndex).Cells(iDescripcionCol).Value.ToString)
    End Sub
    Private Sub grd_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles grd.DataBindingComplete
        RaiseEvent DataBindingComplete(sender, e)
    End Sub
    ''' <summary>
    ''' A double-click raises `Seleccion` in every mode, not only in `esCombo`.
    ''' </summary>
    Private Sub grd_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd.DoubleClick
        seleccionEvento()
    End Sub

    Private Sub grd_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grd.EditingControlShowing
        ' Only text boxes are checked as they are typed; a combo column edits in a combo box.
        If TypeOf e.Control Is TextBox Then
            ' The handler is attached to the editing control each time editing starts.
            AddHandler e.Control.KeyPress, AddressOf validar_Keypress
        End If
    End Sub
    ''' <summary>
    ''' The allowed decimals come from the column format, so "N2" gives 2. Refused keys are replaced
    ''' with `Chr(0)` rather than marked handled. Decimals are counted in the whole text, wherever
    ''' the caret is: "12.3" has 1, which is not above 2, so another digit is accepted.
    ''' </summary>
    Private Sub validar_Keypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim tb As TextBox = CType(sender, TextBox)
        Dim sFormato As String = grd.Columns(grd.CurrentCell.ColumnIndex).DefaultCellStyle.Format
        ' A date column ("d"), which Mono edits in a text box, holds no count of decimals.
        If sFormato = "" Or sFormato = "d" Then
            Return
        End If
        Dim maxDecimales As Integer
        maxDecimales = CType(sFormato.Substring(1), Integer)

        Dim nDecimales As Integer = 0
        Dim tecla = e.KeyChar
        ' Only digits, Backspace and a single point get through. Signs and group separators are
        ' refused.
        If Not Char.IsNumber(tecla) And tecla <> ChrW(Keys.Back) And tecla <> "." Then
            e.KeyChar = Chr(0)
            e.Handled = False
        ElseIf tecla = ChrW(Keys.Back) Then
            e.Handled = False
        ElseIf tecla = "." And tb.Text.Contains(".") Then
            e.KeyChar = Chr(0)
            e.Handled = False
        ElseIf tecla = "." Then
            e.Handled = False
        Else
            If tb.Text.IndexOf(".") = -1 Then
                nDecimales = 0
            Else
                nDecimales = tb.Text.Substring(tb.Text.IndexOf(".") + 1).Length
            End If
            If nDecimales > maxDecimales Then
                e.KeyChar = Chr(0)
                e.Handled = False
            Else
                e.Handled = False
            End If
        End If
    End Sub
    Private Sub botGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botGrabar.Click
        actualizar()
    End Sub

    Private Sub botRefrescar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles botRefrescar.Click
        ' `EndEdit` commits the cell being edited so `HasChanges` sees it. Declining the save
        ' discards every pending change, and the data is fetched again either way.
        grd.EndEdit()
        If miDataSet.HasChanges Then
            If MessageBox.Show("¿Desea guardar los cambios?", "Productos", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                actualizar()
            Else
                miDataSet.RejectChanges()
            End If
        End If
        refrescar()
    End Sub
    Private Sub txtBuscar_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuscar.GotFocus
        txtBuscar.SelectAll()
    End Sub
    ''' <summary>
    ''' Searches one column for text, case-insensitively, inside each cell's formatted value. The
    ''' first hit becomes the current cell; with no hit the position stays. `NewRowIndex` above 0
    ''' means the last row is the new-row placeholder, which is skipped.
    ''' </summary>
    Private Sub buscar(ByVal iTipo As Integer)
        'buscar 0-primero,1-siguiente,2-anteior
        Dim iFin As Integer = 0, iIni As Integer = 0, iInc As Integer = 1, iCol As Integer = 0, iFila As Integer = 0
        Dim sValor As String = ""
        iIni = 0
        iCol = cboCols.SelectedIndex
        sValor = ""

        If iCol < 0 Then
            Exit Sub
        End If
        If iTipo = 0 Then
            iInc = 1
            iIni = 0
            ' Example: 10 rows and no placeholder (`NewRowIndex` -1) search rows 0 to 9.
            If grd.NewRowIndex <= 0 Then
                iFin = grd.Rows.Count - 1
            Else
                iFin = grd.Rows.Count - 2
            End If
        ElseIf iTipo = 1 Then
            iInc = 1
            ' Starts after the current row, wrapping to the top when near the end. With 10 rows
            ' and current row 9, 10 >= 9 restarts at row 0.
            If grd.CurrentCell.RowIndex + 1 >= grd.Rows.Count - 1 Then
                iIni = 0
            Else
                iIni = grd.CurrentCell.RowIndex + 1
            End If
            If grd.NewRowIndex <= 0 Then
                iFin = grd.Rows.Count - 1
            Else
                iFin = grd.Rows.Count - 2
            End If
        ElseIf iTipo = 2 Then
            iInc = -1
            ' Searches upward from the row above. From row 0 or 1 it starts at the last real row
            ' instead.
            If grd.CurrentCell.RowIndex <= 1 Then
                If grd.NewRowIndex <= 0 Then
                    iIni = grd.Rows.Count - 1
                Else
                    iIni = grd.Rows.Count - 2
                End If
            Else
                iIni = grd.CurrentCell.RowIndex - 1
            End If
            iFin = 0
        End If
        For iFila = iIni To iFin Step iInc
            sValor = grd(iCol, iFila).FormattedValue.ToString
            ' Empty search text is contained in every value, so it matches the first row searched.
            If sValor.ToUpper.Contains(txtBuscar.Text.ToUpper) Then 'se encontro
                grd.CurrentCell = grd.Item(iCol, iFila)
                grd.CurrentCell.Selected = True
                Exit For
            End If
        Next
    End Sub
    Private Sub mnuPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrimero.Click
        buscar(0)
    End Sub

    Private Sub txtBuscar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBuscar.KeyPress
        If e.KeyChar = Chr(13) Then
            buscar(0)
        End If
    End Sub

    Private Sub mnuAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAnterior.Click
        buscar(2)
    End Sub

    Private Sub mnuSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSiguiente.Click
        buscar(1)
    End Sub

    Private Sub botFiltrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botFiltrar.Click
        ' The column is found by the title shown in `cboCols`, and its `DataPropertyName` (the
        ' result column's alias) names it in the filter. Index `I` also picks the table column for
        ' its data type, which works because table and grid columns share their order.
        Dim I As Integer = 0, iColActual As Integer = 0, sColNombre As String = ""
        For I = 0 To grd.Columns.Count - 1
            If cboCols.Text = grd.Columns(I).HeaderText Then
                sColNombre = grd.Columns(I).DataPropertyName
                Exit For
            End If
        Next
        ' An empty search text removes any filter, even when no column is selected.
        If txtBuscar.Text = "" Then
            bindingSource.Filter = ""
            Exit Sub
        End If
        If sColNombre = "" Then
            Exit Sub
        End If
        iColActual = I
        'Validación 
        Dim sType As String = ""
        sType = miDataSet.Tables(0).Columns(I).DataType.Name.ToLower
        If sType = "double" Or sType.StartsWith("int") Then
            If Not IsNumeric(txtBuscar.Text) Then
                Exit Sub
            End If
            ' Numbers compare for equality, dates compare against their short date text, and
            ' strings match anywhere with doubled apostrophes. Example: "O'Hara" on "Nombre" gives
            ' "Nombre like '%O''Hara%'". An unrecognised type leaves the current filter in place.
            bindingSource.Filter = sColNombre & "=" & txtBuscar.Text

        ElseIf sType = "date" Or sType = "datetime" Then 'date
            If Not IsDate(txtBuscar.Text) Then
                Exit Sub
            End If
            bindingSource.Filter = sColNombre & "=" & "'" & FormatDateTime(CDate(txtBuscar.Text), DateFormat.ShortDate) & "'"
        ElseIf sType = "string" Then 'varchar
            bindingSource.Filter = sColNombre & " like '%" & txtBuscar.Text.Replace("'", "''") & "%'"
        Else
            MessageBox.Show("Tipo de dato " & miDataSet.Tables(0).Columns(I).DataType.Name.ToLower & ", no reconocido", "Filtrar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        ' After filtering, the first visible row of the searched column becomes current.
        If grd.Rows.Count > 0 Then
            grd.CurrentCell = grd.Item(iColActual, 0)
        End If
    End Sub


    Private Sub botImprimir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles botImprimir.Click
        ' Nothing is shown if the print dialog is cancelled. The preview draws through
        ' `MyPrintDocument_PrintPage`.
        If setupThePrinting() Then
            Dim MyPrintPreviewDialog As PrintPreviewDialog = New PrintPreviewDialog
            MyPrintPreviewDialog.Document = MyPrintDocument
            MyPrintPreviewDialog.ShowDialog()
        End If
    End Sub
    ''' <summary>
    ''' Returns False on cancel, leaving `MyDataGridViewPrinter` as it was. On OK the chosen
    ''' printer's settings are copied into `MyPrintDocument`, with 40 hundredths of an inch on every
    ''' margin.
    ''' </summary>
    Private Function setupThePrinting() As Boolean
        'crear objeto para imprimir el grid
        Dim MyPrintDialog As PrintDialog = New PrintDialog
        MyPrintDialog.AllowCurrentPage = False
        MyPrintDialog.AllowPrintToFile = False
        MyPrintDialog.AllowSelection = False
        MyPrintDialog.AllowSomePages = False
        MyPrintDialog.PrintToFile = False
        MyPrintDialog.ShowHelp = False
        MyPrintDialog.ShowNetwork = False

        If MyPrintDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            Return False
        End If

        MyPrintDocument.DocumentName = "Reporte de Tabla"
        MyPrintDocument.PrinterSettings = MyPrintDialog.PrinterSettings
        MyPrintDocument.DefaultPageSettings = MyPrintDialog.PrinterSettings.DefaultPageSettings
        MyPrintDocument.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(40, 40, 40, 40)

        'Nota: con esto decide si centrara o no el grid a imprimir
        If MessageBox.Show("Desea Centrar el Reporte", "Imprimir", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = _
                Windows.Forms.DialogResult.Yes Then
            MyDataGridViewPrinter = New clsGrdImprimir(grd, MyPrintDocument, True, True, "Tabla", New  _
                                Font("Tahoma", 18, FontStyle.Bold, GraphicsUnit.Point), Color.Black, True)
        Else
            MyDataGridViewPrinter = New clsGrdImprimir(grd, MyPrintDocument, False, True, "Tabla", New  _
                                Font("Tahoma", 18, FontStyle.Bold, GraphicsUnit.Point), Color.Black, True)
        End If
        Return True
    End Function

    Private Sub MyPrintDocument_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles MyPrintDocument.PrintPage
        ' `HasMorePages` starts False on each page, so it only needs setting when the printer
        ' reports more to draw.
        Dim more As Boolean = MyDataGridViewPrinter.DrawDataGridView(e.Graphics)
        If more = True Then
            e.HasMorePages = True
        End If
    End Sub
    ''' <summary>
    ''' Copies any given grid into a new Excel worksheet through Office interop. Titles fill row 1
    ''' and data starts at row 2, because Excel cells are 1-based: grid cell (row 0, column 0) lands
    ''' in `Cells(2,1)`. Excel is made visible at the end and left open for the user. Any error
    ''' shows a message and returns False.
    ''' </summary>
    Public Function gridAExcel(ByVal ElGrid As DataGridView) As Boolean
        Dim Exc As Microsoft.Office.Interop.Excel.Application
        Dim XLS As Microsoft.Office.Interop.Excel.Worksheet
        Dim Book As Microsoft.Office.Interop.Excel.Workbook
        Dim NC As Integer
        Dim NR As Integer
        ' creando el libro
        Exc = New Microsoft.Office.Interop.Excel.Application
        'Inicializar variable Exc
        Try
            Book = Exc.Workbooks.Add
            XLS = CType(Book.Worksheets.Add, Microsoft.Office.Interop.Excel.Worksheet)

            NC = ElGrid.ColumnCount
            NR = ElGrid.RowCount

            'Enviar Titulos
            For I = 1 To NC
                XLS.Cells(1, I) = ElGrid.Columns(I - 1).HeaderText
            Next
            pb.Maximum = ElGrid.Rows.Count
            'Enviar Datos
            For I = 0 To NR - 1
                pb.Value = I
                For J = 0 To NC - 1
                    XLS.Cells(I + 2, J + 1) = ElGrid.Rows(I).Cells(J).Value
                Next
            Next
            pb.Value = 0
            'Dar Formato
            XLS.Rows(1).Font.Bold = 1
            XLS.Columns.AutoFit() 'modificar ancho de las columnas
            Exc.Application.Visible = True
            XLS = Nothing
            Book = Nothing
            Exc = Nothing
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error al exportar a Excel")
            Return False
        End Try
        Return True
    End Function
    Private Sub botExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botExportar.Click
        gridAExcel(grd)
    End Sub

    Private Sub botCopiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botCopiar.Click
        ' Copies the selected cells in the formats the grid provides.
        Dim dataObj As DataObject = grd.GetClipboardContent()
        Clipboard.SetDataObject(dataObj)
    End Sub

    Private Sub mnuOcultar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOcultar.Click
        ' Hides the current column. `mnuMostrar` shows all columns again, including those defined
        ' as not visible in the catalogue.
        grd.Columns.Item(grd.CurrentCell.ColumnIndex).Visible = False
    End Sub

    Private Sub mnuMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMostrar.Click
        For I = 0 To grd.Columns.Count - 1
            grd.Columns.Item(I).Visible = True
        Next
    End Sub
    Private Sub grd_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grd.KeyDown
        ' In `esCombo`, Enter confirms the choice through `Seleccion`. In other modes the key
        ' press is suppressed and a Tab sent, so Enter moves to the next cell.
        If e.KeyCode = Keys.Return Then
            If modoGrid = mbGrid.modo.esCombo Then 'combo
                seleccionEvento()
            Else
                e.SuppressKeyPress = True
                SendKeys.Send("{TAB}")
            End If
        End If
    End Sub

    Private Sub grd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles grd.KeyPress
        ' Only read-only grids (`esConsulta` and `esCombo`) turn Enter here into a `Seleccion`.
        If e.KeyChar = Convert.ToChar(Keys.Enter) And grd.ReadOnly = True Then
            seleccionEvento()
        End If
    End Sub
    Private Sub numLimite_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles numLimite.KeyPress
        ' Enter fetches again with the new limit, using the stored `sSQL` and order.
        If e.KeyChar = Convert.ToChar(Keys.Enter) Then
            refrescar()
        End If
    End Sub

    Private Sub grd_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grd.RowEnter
        ' Checked on each row change, so Grabar is enabled only while `miDataSet` holds unsaved
        ' changes.
        If miDataSet.HasChanges Then
            botGrabar.Enabled = True
        Else
            botGrabar.Enabled = False
        End If
        RaiseEvent RowEnter(sender, e)
    End Sub

    Private Sub botBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles botBorrar.Click
        ' `DefaultButton2` makes "No" the default answer.
        If MsgBox("¿Desea eliminar el registro?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
            Exit Sub
        End If
        ' Removing through `bindingSource` deletes the bound `DataRow`, which `actualizar` can
        ' then send to the database.
        bindingSource.RemoveCurrent()
    End Sub

    Private Sub botNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles botNuevo.Click
        ' The new row gets the table's default values and is added to the table directly, then
        ' located in the grid.
        Dim r As DataRow = miDataSet.Tables(0).NewRow()
        miDataSet.Tables(0).Rows.Add(r)
        ' Once sorted the new row need not be the last one.
        For Each renglon As DataGridViewRow In grd.Rows
            If CType(renglon.DataBoundItem, DataRowView).Row Is r Then grd.CurrentCell = renglon.Cells.Item(0)
        Next
    End Sub
    ''' <summary>
    ''' Builds a catalogue grid. It reads the catalogue's `grd_maestro` row and copies any
    ''' `grd_detalle` field this user lacks into `grd_usuario`. It then makes repeated titles
    ''' unique, creates one column per user field in the user's order, and fetches with the master's
    ''' FROM clause. `cla` must expose `grid_catalogo` and `grid_tabla`.
    ''' </summary>
    Sub catalogo(ByVal cla As Object, ByVal m_modo As modo, ByVal sWhere As String, ByVal sHaving As String, ByVal sOrderBy As String)
        Dim grdmaestro As New clsDataTable
        Dim dtDetalle As clsDataTable
        With Me
            .estructuraBorrar()
            .modoAsignar(m_modo)
            .clase = cla
            grdmaestro = cnx("select * from grd_maestro where catalogo=" & mb.texto(cla.grid_catalogo))
            If grdmaestro.recordCount = 0 Then
                MsgBox("No existe la definición del catálogo " & cla.grid_tabla, MsgBoxStyle.Critical, Nothing)
                Return
            End If
            Me.Text = grdmaestro("descripcion")
            Dim iSufijo As Integer
            iSufijo = 0
            ' Counts, per detail field, the matching `grd_usuario` rows of this user. `HAVING` on
            ' the `existe` alias keeps only fields the user has no row for yet.
            Dim SQL As String = "select d.*,(select count(*) from grd_usuario where catalogo=d.catalogo and base=d.base and tabla=d.tabla and campo=d.campo and usuario=" & cnx.usr.codigo & ") as existe from grd_detalle as d where catalogo=" & mb.texto(cla.grid_catalogo) & " having(existe = 0)"
            dtDetalle = cnx(SQL)
            While Not dtDetalle.eof
                ' New user rows copy the detail's order and visibility, so a user starts from the
                ' catalogue's own layout.
                If Not cnx.executeNonQuery("insert into grd_usuario set usuario=" & cnx.usr.codigo & ",catalogo=" & mb.texto(clase.grid_catalogo) & ",base=" & mb.texto(dtDetalle("Base")) & ",tabla=" & mb.texto(dtDetalle("Tabla")) & ",campo=" & mb.texto(dtDetalle("Campo")) & ",orden=" & dtDetalle("orden") & ",visible=" & mb.texto(dtDetalle("visible"))) Then
                End If
                dtDetalle.moveNext()
            End While
            Dim tituloDet As clsDataTable
            Dim dt As New clsDataTable
            ' Titles become SQL aliases and binding names, so repeats must differ. The first keeps
            ' its title and later ones get 1, 2 and so on: "Precio", "Precio", "Precio" become
            ' "Precio", "Precio1", "Precio2".
            dt = cnx("select titulo,count(*) as cuenta from grd_detalle where catalogo=" & mb.texto(cla.grid_catalogo) & " group by titulo having cuenta>1")
            iSufijo = 0
            While Not dt.eof
                tituloDet = cnx("select id,titulo from grd_detalle where catalogo=" & mb.texto(cla.grid_catalogo) & " and titulo=" & mb.texto(dt("titulo")))
                iSufijo = 0
                While Not tituloDet.eof
                    If iSufijo > 0 Then
                        If Not cnx.executeNonQuery("update grd_detalle set titulo=" & mb.texto(tituloDet("titulo") & iSufijo) & " where id=" & tituloDet("id")) Then
                        End If
                    End If
                    iSufijo += 1
                    tituloDet.moveNext()
                End While
                dt.moveNext()
            End While
            ' Joins the user's order and visibility with the detail's title, type, format,
            ' read-only flag and formula, sorted by the user's order.
            dt = cnx("select grd_usuario.*,titulo,tipo,formato,sololectura,formula from grd_usuario inner join grd_detalle using(catalogo,base,tabla,campo) where grd_usuario.catalogo=" & mb.texto(cla.grid_catalogo) & " and grd_usuario.usuario=" & cnx.usr.codigo & " order by grd_usuario.orden")
            If dt.recordCount = 0 Then
                MsgBox("El catálogo " & cla.grid_catalogo & ",no tiene definición de campos", MsgBoxStyle.Critical, Nothing)
                Return
            End If
            .estructuraBorrar()
            While Not dt.eof
                Dim bVisible As Boolean
                ' Visibility accepts "S" in either case, while the read-only flag must be exactly
                ' "S".
                bVisible = IIf(dt("visible").ToUpper = "S", True, False)
                Dim sTitulo As String = dt("titulo")
                ' Type N makes a number column, C text, F date and Q a query column from the
                ' formula. Any other type is skipped.
                If dt("tipo") = "N" Then
                    .colNumeroAdd(dt("base"), dt("tabla"), dt("campo"), sTitulo, dt("formato"), IIf(dt("sololectura") = "S", True, False), bVisible)
                ElseIf dt("tipo") = "C" Then
                    .colTextoAdd(dt("base"), dt("tabla"), dt("campo"), sTitulo, IIf(dt("sololectura") = "S", True, False), bVisible)
                ElseIf dt("tipo") = "F" Then
                    .colFechaAdd(dt("base"), dt("tabla"), dt("campo"), sTitulo, IIf(dt("sololectura") = "S", True, False), bVisible)
                ElseIf dt("tipo") = "Q" Then
                    .colQueryAdd(dt("formula"), sTitulo, bVisible)
                End If
                dt.moveNext()
            End While
            .conexion = cnx
            .mostrar(grdmaestro("from"), sWhere, sHaving, sOrderBy)
        End With
    End Sub
    ''' <summary>
    ''' Saves each field column's order and visibility for this user, inserting a `grd_usuario` row
    ''' if missing or updating the existing one. `catalogo` later sorts by that `orden`. `clase`
    ''' must already be set, as `catalogo` does.
    ''' </summary>
    Private Sub catalogoGuardarOrden()
        For I = 0 To grd.ColumnCount - 1
            Dim s() As String
            s = Split(grd.Columns(I).Name, ".")
            ' A query column (named by its formula) or a number column without table names has no
            ' base.tabla.campo to keep its order under.
            If UBound(s) <> 2 Or InStr(grd.Columns(I).Name, " ") > 0 Then
                Continue For
            End If
            Dim sBase, sTabla, sCampo As String
            sBase = s(0)
            sTabla = s(1)
            sCampo = s(2)
            Dim grd_usuario_id As Integer
            grd_usuario_id = 0
            'Si ya existe el campo en la tabla grd_usuario, cambiar su orden y visibilidad
            If cnx.executeScalar("select count(*) from grd_usuario where usuario=" & cnx.usr.codigo & " and catalogo=" & mb.texto(clase.grid_catalogo) & " and base=" & mb.texto(sBase) & " and tabla=" & mb.texto(sTabla) & " and campo=" & mb.texto(sCampo)) = 0 Then
                ' An inserted row takes the column's collection position `I`, while an update uses
                ' `DisplayIndex`, the position the user sees after dragging.
                If Not cnx.executeNonQuery("insert into grd_usuario set usuario=" & cnx.usr.codigo & ",catalogo=" & mb.texto(clase.grid_catalogo) & ",base=" & mb.texto(sBase) & ",tabla=" & mb.texto(sTabla) & ",campo=" & mb.texto(sCampo) & ",orden=" & I & ",visible=" & mb.texto(IIf(grd.Columns(I).Visible, "S", "N"))) Then
                End If
            Else
                'update 
                grd_usuario_id = cnx.executeScalar("select id from grd_usuario where usuario=" & cnx.usr.codigo & " and catalogo=" & mb.texto(clase.grid_catalogo) & " and base=" & mb.texto(sBase) & " and tabla=" & mb.texto(sTabla) & " and campo=" & mb.texto(sCampo))
                If Not cnx.executeNonQuery("update grd_usuario set orden=" & grd.Columns(I).DisplayIndex & ",visible=" & mb.texto(IIf(grd.Columns(I).Visible, "S", "N")) & " where id=" & grd_usuario_id) Then
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same save as `catalogoGuardarOrden`, but a grid shown without a catalogue class is skipped,
    ''' which `esConsulta` and `esCombo` grids may be.
    ''' </summary>
    Private Sub comboConsultaGuardarOrden()
        ' A list without a catalogue class (clase) has no catalogue to keep its order under.
        If clase Is Nothing Then
            Exit Sub
        End If
        For I = 0 To grd.ColumnCount - 1
            Dim s() As String
            s = Split(grd.Columns(I).Name, ".")
            ' A query column (named by its formula) or a number column without table names has no
            ' base.tabla.campo to keep its order under.
            If UBound(s) <> 2 Or InStr(grd.Columns(I).Name, " ") > 0 Then
                Continue For
            End If
            Dim sBase, sTabla, sCampo As String
            sBase = s(0)
            sTabla = s(1)
            sCampo = s(2)
            Dim grd_usuario_id As Integer
            grd_usuario_id = 0
            'Si ya existe el campo en la tabla grd_usuario, cambiar su orden y visibilidad
            If cnx.executeScalar("select count(*) from grd_usuario where usuario=" & cnx.usr.codigo & " and catalogo=" & mb.texto(clase.grid_catalogo) & " and base=" & mb.texto(sBase) & " and tabla=" & mb.texto(sTabla) & " and campo=" & mb.texto(sCampo)) = 0 Then
                If Not cnx.executeNonQuery("insert into grd_usuario set usuario=" & cnx.usr.codigo & ",catalogo=" & mb.texto(clase.grid_catalogo) & ",base=" & mb.texto(sBase) & ",tabla=" & mb.texto(sTabla) & ",campo=" & mb.texto(sCampo) & ",orden=" & I & ",visible=" & mb.texto(IIf(grd.Columns(I).Visible, "S", "N"))) Then
                End If
            Else
                'update 
                grd_usuario_id = cnx.executeScalar("select id from grd_usuario where usuario=" & cnx.usr.codigo & " and catalogo=" & mb.texto(clase.grid_catalogo) & " and base=" & mb.texto(sBase) & " and tabla=" & mb.texto(sTabla) & " and campo=" & mb.texto(sCampo))
                If Not cnx.executeNonQuery("update grd_usuario set orden=" & grd.Columns(I).DisplayIndex & ",visible=" & mb.texto(IIf(grd.Columns(I).Visible, "S", "N")) & " where id=" & grd_usuario_id) Then
                End If

            End If
        Next
    End Sub

    Private Sub mnuGuardarOrden_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGuardarOrden.Click
        ' The `Else` branch is reached only if `modoGrid` holds a value outside the enum.
        If modoGrid = modo.esCatalogo Or modoGrid = mbGrid.modo.esCatalogoSinAgregar Then
            catalogoGuardarOrden()
        ElseIf modoGrid = modo.esCombo Or modoGrid = modo.esConsulta Then
            comboConsultaGuardarOrden()
        Else
            MsgBox("Modo no definido en mbGrid", MsgBoxStyle.Critical, Nothing)
        End If

    End Sub

    Private Sub mnuTitulos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTitulos.Click

    End Sub
    ''' <summary>
    ''' `InitializeComponent` builds the child controls every other member uses, so it must run
    ''' before any of them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Moving `bindingSource` moves the bound grid's current row with it.
    ''' </summary>
    Public Sub moveFirst()
        bindingSource.MoveFirst()
    End Sub
    Public Sub moveLast()
        bindingSource.MoveLast()
    End Sub
    Public Sub moveNext()
        bindingSource.MoveNext()
    End Sub
    Public Sub movePrevious()
        bindingSource.MovePrevious()
    End Sub

    ''' <summary>
    ''' Late-bound. Used for `actualizarLote`, `validar`, `grid_catalogo` and `grid_tabla`; it is
    ''' Nothing until `catalogo` or outside code sets it.
    ''' </summary>
    Public clase As Object 'Guarda el valor de la clase Entity asociada al grid
End Class
