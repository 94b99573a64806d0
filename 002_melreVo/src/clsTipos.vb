' Keeps one repair type record (internal id, numeric code, description, points) in public fields
' and moves it to and from the reparaciones_tipos table by building SQL text over a
' Libreria.conexion. buscar loads a record by code, and nuevo, actualizar and eliminar write the
' fields back through the SET clause from getString and the WHERE clause from getWhere. A catalog
' grid edits a DataSet: validar checks each edited cell, and actualizarLote replays the DataSet's
' pending changes as UPDATE, INSERT and DELETE statements. The grid column captions come from
' grd_detalle through limpiar, and every read of a grid row by caption depends on them.
Imports Libreria.modLibreria

Public Class clsTipos
    Private cnx As Libreria.conexion
    Public eof As Boolean

    Public Const grid_catalogo As String = "Tipos"
    Public Const grid_tabla As String = "reparaciones_tipos"

    Public Const campoCodigo As String = "reparacion_tipo"
    Public Const campoDescripcion As String = "descripcion"

    Public id As Integer
    Public reparacion_tipo As Integer
    Public descripcion As String
    ''' <summary>
    ''' Points per repair type; validar rejects zero or negative values for it in the grid.
    ''' </summary>
    Public puntos As Integer

    ''' <summary>
    ''' Captions of the id, code and description grid columns, loaded from grd_detalle; the points
    ''' column is read from the grid by the fixed name "puntos" instead.
    ''' </summary>
    Private itmID As String
    Private itmCodigo As String
    Private itmDescripcion As String

    ''' <summary>
    ''' Resets the record fields and reloads the three captions with three queries, so cnx must be
    ''' set before the first call.
    ''' </summary>
    Public Sub limpiar()
        id = 0
        reparacion_tipo = 0
        descripcion = ""
        puntos = 0

        itmID = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto("id"))
        itmCodigo = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto(campoCodigo))
        itmDescripcion = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto(campoDescripcion))
    End Sub

    Sub New(con As Libreria.conexion)

        ' The connection is assigned before limpiar because limpiar queries through it.
        cnx = con

        limpiar()
    End Sub

    Public Function buscar(iTipo As Integer) As Boolean
        Dim rs As New Libreria.clsDataTable
        Dim reg As DataRow

        ' On a miss limpiar resets this code to 0, so a failed search leaves an empty record
        ' rather than the searched code.
        reparacion_tipo = iTipo

        rs = cnx.tabla("select * from reparaciones_tipos where reparacion_tipo=" & reparacion_tipo)

        If rs.eof Then
            limpiar()
            Return (False)
        End If

        ' Only the first row is read; the UNIQUE KEY on reparacion_tipo allows at most one match.
        reg = rs.Rows(0)

        id = reg("id")
        reparacion_tipo = reg(campoCodigo)
        descripcion = reg(campoDescripcion).ToString()
        puntos = reg("puntos")

        Return (True)
    End Function

    ''' <summary>
    ''' Builds the SET list used by both insert and update, with "," after each field and an empty
    ''' separator after puntos, the last field.
    ''' </summary>
    Public Function getString() As String
        Dim sql As New Libreria.clsString

        sql.Clear()


        sql.Add(" set ")
        sql.addCampo("id", id, ",")
        sql.addCampo(campoCodigo, reparacion_tipo, ",")
        sql.addCampo(campoDescripcion, descripcion, ",")
        sql.addCampo("puntos", puntos, "")

        Return (sql.Texto)
    End Function
    ''' <summary>
    ''' Matches on the code only, so updates and deletes affect the row whose code is currently in
    ''' reparacion_tipo.
    ''' </summary>
    Public Function getWhere() As String
        Dim sql As New Libreria.clsString

        sql.Clear()

        sql.Add(" where ")
        sql.addCampo(campoCodigo, reparacion_tipo, "")

        Return (sql.Texto)
    End Function

    ''' <summary>
    ''' limpiar runs first so the id, description and points start from 0, empty and 0 before the
    ''' new code is assigned.
    ''' </summary>
    Public Function nuevo() As Boolean
        Try
            limpiar()

            ' The next code for the reparacion_tipo column comes from the connection, with 0 and
            ' 9999 passed as bounds.
            reparacion_tipo = cnx.proximaLlave(grid_tabla, campoCodigo, True, 0, 9999, "")
            ' The placeholder description joins the field name and code, e.g. code 3 gives
            ' "reparacion_tipo3", keeping each new description distinct for the UNIQUE KEY on
            ' descripcion.
            descripcion = campoCodigo & reparacion_tipo
            If cnx.executeNonQuery("insert into reparaciones_tipos" & getString()) = False Then Return (False)

            Return (True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Saves every field to the row matched by the current code, so the code can't be changed
    ''' through this method.
    ''' </summary>
    Public Function actualizar() As Boolean
        Try
            If cnx.executeNonQuery("update reparaciones_tipos" & getString() & getWhere()) = False Then Return (False)

            Return (True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function
    Public Function eliminar() As Boolean
        Dim bSalir As Boolean

        ' The confirmation defaults to No, and a No answer returns False before any SQL runs.
        bSalir = (MsgBox("¿Desea eliminar el registro?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No)
        If bSalir Then Return (False)

        Try
            bSalir = (cnx.executeNonQuery("delete from reparaciones_tipos" & getWhere()) = False)
            If bSalir Then Return (False)

            Return (True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Writes the grid's pending changes in order: modified rows, then added rows, then deleted
    ''' rows. It returns False if nothing changed, if any statement fails or on an exception, and in
    ''' those cases AcceptChanges is skipped so the changes stay pending, even though statements
    ''' already run remain in the table.
    ''' </summary>
    Public Function actualizarLote(ByVal miDataSet As System.Data.DataSet) As Boolean
        Dim miDT As System.Data.DataTable
        Dim fila As Integer

        Try
            If Not miDataSet.HasChanges Then Return (False)

            ' Modificaciones -----------------------------------------------------------------------------------
            fila = 0
            If miDataSet.HasChanges(DataRowState.Modified) Then
                ' GetChanges gives a separate table that holds only the rows in the requested
                ' state.
                miDT = miDataSet.Tables(0).GetChanges(DataRowState.Modified)

                If miDT Is Nothing = False Then
                    For fila = 0 To miDT.Rows.Count - 1
                        limpiar()
                        ' The row is found by its stored code, so an edited code is saved too.
                        reparacion_tipo = mb.Valor(miDT.Rows(fila).Item(itmCodigo, DataRowVersion.Original).ToString())
                        Dim sWhere As String = getWhere()

                        ' sWhere already holds the original code, while the SET clause uses the
                        ' new one; e.g. a code edited from 4 to 6 updates the row with code 4 and
                        ' gives it code 6.
                        id = mb.Valor(miDT.Rows(fila).Item(itmID).ToString())
                        reparacion_tipo = mb.Valor(miDT.Rows(fila).Item(itmCodigo).ToString())
                        descripcion = miDT.Rows(fila).Item(itmDescripcion).ToString()
                        ' Points are read by the column name "puntos", not by a caption from
                        ' grd_detalle.
                        puntos = mb.Valor(miDT.Rows(fila).Item("puntos").ToString())

                        If cnx.executeNonQuery("update reparaciones_tipos" & getString() & sWhere) = False Then Return (False)
                    Next
                End If
            End If

            ' Adiciones -----------------------------------------------------------------------------------
            If miDataSet.HasChanges(DataRowState.Added) Then
                miDT = miDataSet.Tables(0).GetChanges(DataRowState.Added)

                If miDT Is Nothing = False Then
                    For fila = 0 To miDT.Rows.Count - 1
                        limpiar()

                        ' New rows go in with id 0 whatever the grid's id column holds.
                        id = 0
                        reparacion_tipo = mb.Valor(miDT.Rows(fila).Item(itmCodigo).ToString())
                        descripcion = miDT.Rows(fila).Item(itmDescripcion).ToString()
                        puntos = mb.Valor(miDT.Rows(fila).Item("puntos").ToString())

                        If cnx.executeNonQuery("insert into reparaciones_tipos" & getString()) = False Then Return (False)
                    Next
                End If
            End If

            ' Eliminaciones -----------------------------------------------------------------------------------
            If miDataSet.HasChanges(DataRowState.Deleted) Then
                miDT = miDataSet.Tables(0).GetChanges(DataRowState.Deleted)

                If miDT Is Nothing = False Then
                    Dim miReg As System.Data.DataRow

                    For fila = 0 To miDT.Rows.Count - 1
                        miReg = miDT.Rows(fila)
                        limpiar()

                        ' Values of a deleted row exist only in its Original version; reading its
                        ' current values throws.
                        id = miReg.Item(itmID, DataRowVersion.Original).ToString()
                        reparacion_tipo = miReg.Item(itmCodigo, DataRowVersion.Original).ToString()
                        descripcion = miReg.Item(itmDescripcion, DataRowVersion.Original).ToString()

                        ' Only the code is used by getWhere, so the id and description read above
                        ' don't affect which row is deleted.
                        If cnx.executeNonQuery("delete from reparaciones_tipos" & getWhere()) = False Then Return (False)
                    Next
                End If
            End If

            ' Clears every pending state so the same changes aren't sent again.
            miDataSet.AcceptChanges()
            Return (True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Tells whether some other row of the grid's first table holds sValor in column iCol, ignoring
    ''' case; e.g. "abc" typed in one row matches "ABC" in another, while row iFila is never
    ''' compared with itself.
    ''' </summary>
    Private Function campoExiste(ByVal miDataSet As System.Data.DataSet, ByVal sValor As String, ByVal iFila As Integer, ByVal iCol As Integer) As Boolean
        For fila As Integer = 0 To miDataSet.Tables(0).Rows.Count - 1
            ' A row deleted in the grid can't be read, and is still in the table that validar checks next.
            If miDataSet.Tables(0).Rows(fila).RowState <> DataRowState.Deleted AndAlso sValor.ToUpper.ToString() = miDataSet.Tables(0).Rows(fila).Item(iCol).ToString.ToUpper() And fila <> iFila Then Return (True)
        Next
        Return (False)
    End Function
    ''' <summary>
    ''' Checks one edited grid cell: column 1 is the code, column 2 the description, column 3 the
    ''' points. Code and description are checked for blank, then against other grid rows, then
    ''' against the database; any other column is accepted.
    ''' </summary>
    Public Function validar(ByVal miDataSet As System.Data.DataSet, ByVal iFila As Integer, ByVal iCol As Integer, ByVal sValor As String) As Boolean
        Select Case (iCol)
            Case 1
                If sValor = "" Then
                    MsgBox("El valor no puede dejarse en blanco", MsgBoxStyle.Critical)
                    Return (False)
                End If

                If campoExiste(miDataSet, sValor, iFila, iCol) Then
                    MsgBox("Valor(" & sValor & ") ya existe", MsgBoxStyle.Critical)
                    Return (False)
                End If

                ' The count is used as a Boolean, so any nonzero count rejects the code as already
                ' stored.
                If cnx.executeScalar("select count(*) from reparaciones_tipos where reparacion_tipo=" & mb.texto(sValor)) Then
                    MsgBox("El código ya existe", MsgBoxStyle.Critical)
                    Return (False)
                End If
            Case 2
                If sValor = "" Then
                    MsgBox("El valor no puede dejarse en blanco", MsgBoxStyle.Critical)
                    Return (False)
                End If

                If campoExiste(miDataSet, sValor, iFila, iCol) Then
                    MsgBox("Valor(" & sValor & ") ya existe", MsgBoxStyle.Critical)
                    Return (False)
                End If

                ' Rows with the code found in column 1 of the edited grid row are left out, so a
                ' record isn't flagged for its own stored description.
                If cnx.executeScalar("select count(*) from reparaciones_tipos where reparacion_tipo<>" & mb.texto(miDataSet.Tables(0).Rows(iFila).Item(1).ToString()) & " and descripcion=" & mb.texto(sValor)) Then
                    MsgBox("El descripcion ya existe", MsgBoxStyle.Critical)
                    Return (False)
                End If

            Case 3
                ' Zero or negative points are rejected, e.g. 0 fails and 1 passes.
                If mb.Valor(sValor) <= 0 Then
                    MsgBox("El valor debe ser mayor que cero", MsgBoxStyle.Critical)
                    Return (False)
                End If
        End Select

        Return (True)
    End Function

    ''' <summary>
    ''' Creates the reparaciones_tipos table and registers its catalog grid, using the catalog name
    ''' both as catalog and as title.
    ''' </summary>
    Public Sub estructura()
        Dim sql As New Libreria.clsString

        sql.Clear()

        sql.Add("CREATE TABLE `reparaciones_tipos` (")
        sql.Add(" `id` bigint(20) NOT NULL AUTO_INCREMENT,")
        sql.Add(" `reparacion_tipo` int(4) DEFAULT '0',")
        sql.Add(" `descripcion` varchar(40) DEFAULT '',")
        sql.Add(" `puntos` int(4) DEFAULT '0',")
        sql.Add(" PRIMARY KEY (`id`),")
        sql.Add(" UNIQUE KEY (`reparacion_tipo`),")
        ' The unique keys on code and description are what the duplicate checks in validar and the
        ' placeholder text in nuevo keep from being hit.
        sql.Add(" UNIQUE KEY (`descripcion`)")
        sql.Add(") ENGINE=MyISAM DEFAULT CHARSET=latin1 ")

        cnx.tablaCrear(sql.Texto)
        cnx.gridCrear(grid_catalogo, grid_catalogo, grid_tabla)
    End Sub

    ''' <summary>
    ''' Shows the catalog form as a child of the given MDI parent, passing it the connection and
    ''' this object.
    ''' </summary>
    Sub mostrar(midi As Form)
        Dim f As New frmCatalogo(cnx, Me)

        f.MdiParent = midi
        f.Show()
    End Sub
End Class
