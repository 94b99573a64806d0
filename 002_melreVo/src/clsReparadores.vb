' Keeps one repairer record (internal id, numeric code, name) in public fields and moves it to and
' from the reparadores table by building SQL text over a Libreria.conexion. buscar fills the
' fields from the database, and nuevo, actualizar and eliminar write them back, all through the
' SET clause from getString and the WHERE clause from getWhere. A catalog grid edits a DataSet:
' validar checks each edited cell, and actualizarLote turns the DataSet's pending changes into
' UPDATE, INSERT and DELETE statements. The column captions the grid uses are looked up in
' grd_detalle by limpiar, so every read of a grid row depends on limpiar having run.
Imports Libreria.modLibreria

Public Class clsReparadores
    Private cnx As Libreria.conexion
    Public eof As Boolean

    Public Const grid_catalogo As String = "Reparadores"
    Public Const grid_tabla As String = "reparadores"

    Public Const campoCodigo As String = "reparador"
    Public Const campoDescripcion As String = "nombre"

    Public id As Integer
    Public reparador As Integer
    Public nombre As String

    ''' <summary>
    ''' Grid captions for the id, code and name columns, read from grd_detalle; actualizarLote reads
    ''' DataSet columns by these names, so a caption changed in grd_detalle changes which column is
    ''' read.
    ''' </summary>
    Private itmID As String
    Private itmCodigo As String
    Private itmDescripcion As String

    ''' <summary>
    ''' Resets the record fields and reloads the three captions with one query each, so every call
    ''' costs three round trips; cnx must already be set.
    ''' </summary>
    Public Sub limpiar()
        id = 0
        reparador = 0
        nombre = ""


        itmID = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto("id"))
        itmCodigo = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto(campoCodigo))
        itmDescripcion = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto(campoDescripcion))
    End Sub

    Sub New(con As Libreria.conexion)

        ' cnx has to be assigned before limpiar runs, because limpiar queries through it.
        cnx = con

        limpiar()
    End Sub

    Public Function buscar(iReparador As Integer) As Boolean
        Dim rs As New Libreria.clsDataTable
        Dim reg As DataRow

        ' If no row matches, limpiar below resets the code to 0, so after a miss the fields never
        ' keep the code that was searched for.
        reparador = iReparador

        rs = cnx.tabla("select * from reparadores where reparador=" & reparador)

        If rs.eof Then
            limpiar()
            Return (False)
        End If

        ' Only the first row is used; the UNIQUE KEY on reparador in estructura allows at most one
        ' match.
        reg = rs.Rows(0)

        id = reg("id")
        reparador = reg(campoCodigo)
        nombre = reg(campoDescripcion).ToString()

        Return (True)
    End Function

    ''' <summary>
    ''' Builds the SET part shared by insert and update, passing "," after each field and an empty
    ''' separator after the last so the list has no trailing comma.
    ''' </summary>
    Public Function getString() As String
        Dim sql As New Libreria.clsString

        sql.Clear()

        sql.Add(" set ")
        sql.addCampo("id", id, ",")
        sql.addCampo(campoCodigo, reparador, ",")
        sql.addCampo(campoDescripcion, nombre, "")

        Return (sql.Texto)
    End Function
    ''' <summary>
    ''' The WHERE clause matches on the code alone, so every update and delete here targets the row
    ''' whose code is in the reparador field at that moment.
    ''' </summary>
    Public Function getWhere() As String
        Dim sql As New Libreria.clsString

        sql.Clear()

        sql.Add(" where ")
        sql.addCampo(campoCodigo, reparador, "")

        Return (sql.Texto)
    End Function


    ''' <summary>
    ''' Appends a blank repairer; limpiar runs first so id and name start from zero and empty before
    ''' the new code is set.
    ''' </summary>
    Public Function nuevo() As Boolean
        Try
            limpiar()

            ' Takes the next code for the reparador column from the connection, passing 0 and 9999
            ' as the bounds.
            reparador = cnx.proximaLlave(grid_tabla, campoCodigo, True, 0, 9999, "")
            ' The placeholder name joins the field name and the code, e.g. code 7 gives
            ' "reparador7", so each new row has a distinct name as the UNIQUE KEY on nombre
            ' requires.
            nombre = campoCodigo & reparador
            If cnx.executeNonQuery("insert into reparadores" & getString()) = False Then Return (False)

            Return (True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Writes all fields back to the row whose code is currently set; to change the code itself,
    ''' the old code would have to be in place when getWhere runs.
    ''' </summary>
    Public Function actualizar() As Boolean
        Try
            If cnx.executeNonQuery("update reparadores" & getString() & getWhere()) = False Then Return (False)

            Return (True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function
    Public Function eliminar() As Boolean
        Dim bSalir As Boolean

        ' The question defaults to the No button, and answering No returns False without touching
        ' the database.
        bSalir = (MsgBox("¿Desea eliminar el registro?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No)
        If bSalir Then Return (False)

        Try
            bSalir = (cnx.executeNonQuery("delete from reparadores" & getWhere()) = False)
            If bSalir Then Return (False)

            Return (True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Saves the grid's pending changes in three passes, updates first, then inserts, then deletes.
    ''' Returns False when nothing changed, when a statement fails or on an exception; in those
    ''' cases AcceptChanges is not reached, so the DataSet keeps its pending state, while statements
    ''' already run stay in the table.
    ''' </summary>
    Public Function actualizarLote(ByVal miDataSet As System.Data.DataSet) As Boolean
        Dim miDT As System.Data.DataTable
        Dim fila As Integer

        Try
            If Not miDataSet.HasChanges Then Return (False)

            ' Modificaciones -----------------------------------------------------------------------------------
            fila = 0
            If miDataSet.HasChanges(DataRowState.Modified) Then
                ' GetChanges returns a separate table that holds only the rows in the requested
                ' state.
                miDT = miDataSet.Tables(0).GetChanges(DataRowState.Modified)

                If miDT Is Nothing = False Then
                    For fila = 0 To miDT.Rows.Count - 1
                        limpiar()
                        ' The row is found by its stored code, so an edited code is saved too.
                        reparador = mb.Valor(miDT.Rows(fila).Item(itmCodigo, DataRowVersion.Original).ToString())
                        Dim sWhere As String = getWhere()

                        ' The captured sWhere holds the original code, while the SET clause
                        ' carries the new one; e.g. a code edited from 5 to 8 updates the row with
                        ' code 5 and sets its code to 8.
                        id = mb.Valor(miDT.Rows(fila).Item(itmID).ToString())
                        reparador = mb.Valor(miDT.Rows(fila).Item(itmCodigo).ToString())
                        nombre = miDT.Rows(fila).Item(itmDescripcion).ToString()

                        If cnx.executeNonQuery("update reparadores" & getString() & sWhere) = False Then Return (False)
                    Next
                End If
            End If

            ' Adiciones -----------------------------------------------------------------------------------
            If miDataSet.HasChanges(DataRowState.Added) Then
                miDT = miDataSet.Tables(0).GetChanges(DataRowState.Added)

                If miDT Is Nothing = False Then
                    For fila = 0 To miDT.Rows.Count - 1
                        limpiar()

                        ' The id here is whatever the grid row holds in the id column.
                        id = mb.Valor(miDT.Rows(fila).Item(itmID).ToString())
                        reparador = mb.Valor(miDT.Rows(fila).Item(itmCodigo).ToString())
                        nombre = miDT.Rows(fila).Item(itmDescripcion).ToString()

                        If cnx.executeNonQuery("insert into reparadores" & getString()) = False Then Return (False)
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

                        ' A deleted row can only be read through its Original version; reading the
                        ' current values throws.
                        id = miReg.Item(itmID, DataRowVersion.Original).ToString()
                        reparador = miReg.Item(itmCodigo, DataRowVersion.Original).ToString()
                        nombre = miReg.Item(itmDescripcion, DataRowVersion.Original).ToString()

                        ' Only the code reaches getWhere, so the id and name read above don't
                        ' change which row is deleted.
                        If cnx.executeNonQuery("delete from reparadores" & getWhere()) = False Then Return (False)
                    Next
                End If
            End If

            ' Marks every change as saved so a second call finds no changes and returns False.
            miDataSet.AcceptChanges()
            Return (True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Reports whether another row of the grid's first table already holds sValor in column iCol,
    ''' comparing in upper case; e.g. "abc" in one row and "ABC" typed in another count as equal,
    ''' while row iFila itself is skipped.
    ''' </summary>
    Private Function campoExiste(ByVal miDataSet As System.Data.DataSet, ByVal sValor As String, ByVal iFila As Integer, ByVal iCol As Integer) As Boolean
        For fila As Integer = 0 To miDataSet.Tables(0).Rows.Count - 1
            ' A row deleted in the grid can't be read, and is still in the table that validar checks next.
            If miDataSet.Tables(0).Rows(fila).RowState <> DataRowState.Deleted AndAlso sValor.ToUpper.ToString() = miDataSet.Tables(0).Rows(fila).Item(iCol).ToString.ToUpper() And fila <> iFila Then Return (True)
        Next
        Return (False)
    End Function
    ''' <summary>
    ''' Checks one edited cell before the grid accepts it: column 1 is the code and column 2 the
    ''' name, each checked for blank, then against the other grid rows, then against the database.
    ''' Columns not handled by either case are always accepted.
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

                ' The count is used as a Boolean, so any nonzero count means the code is already
                ' stored.
                If cnx.executeScalar("select count(*) from reparadores where reparador=" & mb.texto(sValor)) Then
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

                ' The row that holds the code in column 1 of the edited grid row is left out, so a
                ' record isn't reported as a duplicate of its own stored name.
                If cnx.executeScalar("select count(*) from reparadores where reparador<>" & mb.texto(miDataSet.Tables(0).Rows(iFila).Item(1).ToString()) & " and " & campoDescripcion & "=" & mb.texto(sValor)) Then
                    MsgBox("El nombre ya existe", MsgBoxStyle.Critical)
                    Return (False)
                End If
        End Select

        Return (True)
    End Function

    ''' <summary>
    ''' Creates the reparadores table and registers its catalog grid, passing the catalog name both
    ''' as catalog and as title.
    ''' </summary>
    Public Sub estructura()
        Dim sql As New Libreria.clsString

        sql.Clear()

        sql.Add("CREATE TABLE `reparadores` (")
        sql.Add(" `id` bigint(20) NOT NULL AUTO_INCREMENT,")
        sql.Add(" `reparador` int(4) DEFAULT '0',")
        sql.Add(" `nombre` varchar(40) DEFAULT NULL,")
        sql.Add(" PRIMARY KEY (`id`),")
        ' These unique keys are what nuevo's placeholder names and validar's duplicate checks keep
        ' from being hit.
        sql.Add(" UNIQUE KEY (`reparador`),")
        sql.Add(" UNIQUE KEY (`nombre`)")
        sql.Add(") ENGINE=MyISAM DEFAULT CHARSET=latin1 ")

        cnx.tablaCrear(sql.Texto)
        cnx.gridCrear(grid_catalogo, grid_catalogo, grid_tabla)
    End Sub

    ''' <summary>
    ''' Opens the catalog form as a child of the given MDI parent, handing it the connection and
    ''' this object.
    ''' </summary>
    Sub mostrar(midi As Form)
        Dim f As New frmCatalogo(cnx, Me)

        f.MdiParent = midi
        f.Show()
    End Sub
End Class
