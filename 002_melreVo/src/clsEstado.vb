Imports Libreria.modLibreria

''' <summary>
''' Estados de los productos en reparación (reparaciones_estado), mantenidos como sus hermanos clsTipos y clsReparadores.
''' </summary>
Public Class clsEstado
    ''' <summary>
    ''' Used by every query in the class. New sets it before calling limpiar, which reads from the
    ''' database.
    ''' </summary>
    Private cnx As Libreria.conexion

    Public Const grid_catalogo As String = "Estado"
    Public Const grid_tabla As String = "reparaciones_estado"

    Public Const campoCodigo As String = "reparacion_estado"
    Public Const campoDescripcion As String = "descripcion"

    Public id As Integer
    Public reparacion_estado As Integer
    Public descripcion As String

    ''' <summary>
    ''' Grid column titles read from grd_detalle for this catalog and table. Rows in the DataSet are
    ''' indexed by these titles, not by the table's column names.
    ''' </summary>
    Private itmID As String
    Private itmCodigo As String
    Private itmDescripcion As String

    ''' <summary>
    ''' Besides clearing the fields, this re-reads the three titles with three queries on every
    ''' call, and actualizarLote calls it once per changed row.
    ''' </summary>
    Public Sub limpiar()
        id = 0
        reparacion_estado = 0
        descripcion = ""

        itmID = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto("id"))
        itmCodigo = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto(campoCodigo))
        itmDescripcion = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto(campoDescripcion))
    End Sub

    Sub New(con As Libreria.conexion)

        cnx = con

        ' limpiar must run after cnx is assigned, since it queries grd_detalle.
        limpiar()
    End Sub

    ''' <summary>
    ''' Builds " set id=…,reparacion_estado=…,descripcion=…", with addCampo given a comma after the
    ''' first two and nothing after the last. Inserts therefore also send the id held in the grid
    ''' row.
    ''' </summary>
    Public Function getString() As String
        Dim sql As New Libreria.clsString

        sql.Clear()

        sql.Add(" set ")
        sql.addCampo("id", id, ",")
        sql.addCampo(campoCodigo, reparacion_estado, ",")
        sql.addCampo(campoDescripcion, descripcion, "")

        Return (sql.Texto)
    End Function
    ''' <summary>
    ''' Matches only on the code, which estructura declares a unique key, so each statement touches
    ''' at most one row.
    ''' </summary>
    Public Function getWhere() As String
        Dim sql As New Libreria.clsString

        sql.Clear()

        sql.Add(" where ")
        sql.addCampo(campoCodigo, reparacion_estado, "")

        Return (sql.Texto)
    End Function

    Public Function actualizarLote(ByVal miDataSet As System.Data.DataSet) As Boolean
        Dim miDT As System.Data.DataTable
        Dim fila As Integer

        Try
            If Not miDataSet.HasChanges Then Return (False)

            fila = 0
            ' Updates run first, then inserts, then deletes. A failed statement returns False
            ' before AcceptChanges, so the DataSet keeps its pending changes while the statements
            ' already run stay in the table.
            If miDataSet.HasChanges(DataRowState.Modified) Then
                miDT = miDataSet.Tables(0).GetChanges(DataRowState.Modified)

                If miDT Is Nothing = False Then
                    For fila = 0 To miDT.Rows.Count - 1
                        limpiar()
                        ' The row is found by its stored code, so an edited code is saved too.
                        reparacion_estado = mb.Valor(miDT.Rows(fila).Item(itmCodigo, DataRowVersion.Original).ToString())
                        ' The where is taken from the original code before the fields get the new
                        ' values. For example, code 3 edited to 5 gives "update … set
                        ' …`reparacion_estado`=5… where `reparacion_estado`=3".
                        Dim sWhere As String = getWhere()

                        id = mb.Valor(miDT.Rows(fila).Item(itmID).ToString())
                        reparacion_estado = mb.Valor(miDT.Rows(fila).Item(itmCodigo).ToString())
                        descripcion = miDT.Rows(fila).Item(itmDescripcion).ToString()

                        If cnx.executeNonQuery("update reparaciones_estado" & getString() & sWhere) = False Then Return (False)
                    Next
                End If
            End If

            If miDataSet.HasChanges(DataRowState.Added) Then
                miDT = miDataSet.Tables(0).GetChanges(DataRowState.Added)

                If miDT Is Nothing = False Then
                    For fila = 0 To miDT.Rows.Count - 1
                        limpiar()

                        id = mb.Valor(miDT.Rows(fila).Item(itmID).ToString())
                        reparacion_estado = mb.Valor(miDT.Rows(fila).Item(itmCodigo).ToString())
                        descripcion = miDT.Rows(fila).Item(itmDescripcion).ToString()

                        If cnx.executeNonQuery("insert into reparaciones_estado" & getString()) = False Then Return (False)
                    Next
                End If
            End If

            If miDataSet.HasChanges(DataRowState.Deleted) Then
                miDT = miDataSet.Tables(0).GetChanges(DataRowState.Deleted)

                If miDT Is Nothing = False Then
                    Dim miReg As System.Data.DataRow

                    For fila = 0 To miDT.Rows.Count - 1
                        miReg = miDT.Rows(fila)
                        limpiar()

                        ' Deleted rows only allow reading their Original version. The strings are
                        ' converted implicitly into the Integer fields.
                        id = miReg.Item(itmID, DataRowVersion.Original).ToString()
                        reparacion_estado = miReg.Item(itmCodigo, DataRowVersion.Original).ToString()
                        descripcion = miReg.Item(itmDescripcion, DataRowVersion.Original).ToString()

                        If cnx.executeNonQuery("delete from reparaciones_estado" & getWhere()) = False Then Return (False)
                    Next
                End If
            End If

            ' Runs only after every statement succeeds. It marks all rows unchanged, so the next
            ' call does not resend them.
            miDataSet.AcceptChanges()
            Return (True)
        Catch ex As Exception
            ' Any exception, such as a title not found among the grid columns, is shown and
            ' reported as False.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Compares sValor, ignoring case, with the same column in every other row of the grid; fila
    ''' &lt;&gt; iFila skips the row being edited.
    ''' </summary>
    Private Function campoExiste(ByVal miDataSet As System.Data.DataSet, ByVal sValor As String, ByVal iFila As Integer, ByVal iCol As Integer) As Boolean
        For fila As Integer = 0 To miDataSet.Tables(0).Rows.Count - 1
            ' A row deleted in the grid can't be read, and is still in the table that validar checks next.
            If miDataSet.Tables(0).Rows(fila).RowState <> DataRowState.Deleted AndAlso sValor.ToUpper.ToString() = miDataSet.Tables(0).Rows(fila).Item(iCol).ToString.ToUpper() And fila <> iFila Then Return (True)
        Next
        Return (False)
    End Function
    ''' <summary>
    ''' Column 1 is treated as the code and column 2 as the description, by grid position. Any other
    ''' column is accepted without checks.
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

                ' The count converts to True when nonzero, so a code already stored in the table
                ' is refused even if the grid does not show it.
                If cnx.executeScalar("select count(*) from reparaciones_estado where reparacion_estado=" & mb.texto(sValor)) Then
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

                ' The row's own current code in column 1 is excluded, so the description it
                ' already holds in the table does not count as a duplicate.
                If cnx.executeScalar("select count(*) from reparaciones_estado where reparacion_estado<>" & mb.texto(miDataSet.Tables(0).Rows(iFila).Item(1).ToString()) & " and " & campoDescripcion & "=" & mb.texto(sValor)) Then
                    MsgBox("La descripción ya existe", MsgBoxStyle.Critical)
                    Return (False)
                End If
        End Select

        Return (True)
    End Function

    ''' <summary>
    ''' Creates the table and its grid definition. The unique keys on code and description back up
    ''' the checks made in validar.
    ''' </summary>
    Public Sub estructura()
        Dim sql As New Libreria.clsString

        sql.Clear()

        sql.Add("CREATE TABLE `reparaciones_estado` (")
        sql.Add(" `id` bigint(20) NOT NULL AUTO_INCREMENT,")
        sql.Add(" `reparacion_estado` int(4) DEFAULT '0',")
        sql.Add(" `descripcion` varchar(40) DEFAULT NULL,")
        sql.Add(" PRIMARY KEY (`id`),")
        sql.Add(" UNIQUE KEY (`reparacion_estado`),")
        sql.Add(" UNIQUE KEY (`descripcion`)")
        sql.Add(") ENGINE=MyISAM DEFAULT CHARSET=latin1 ")

        cnx.tablaCrear(sql.Texto)
        cnx.gridCrear(grid_catalogo, grid_catalogo, grid_tabla)
    End Sub

    Sub mostrar(midi As Form)
        ' The catalog form gets the connection and this object, and opens without blocking as a
        ' child of midi.
        Dim f As New frmCatalogo(cnx, Me)

        f.MdiParent = midi
        f.Show()
    End Sub
End Class
