' Keeps one row of the MySQL table reparaciones_plu, a product item within a repair number, in
' public fields, and turns those fields into SQL through getString (the set list) and getWhere
' (the filter on reparacion_numero, plu and correlativo). buscar fills the fields from a row found
' by id; nuevo, actualizar, eliminar and eliminarTodo write rows directly, while actualizarLote
' replays a grid DataSet's edits as updates, inserts and deletes. limpiar resets the fields and
' reads the grid column titles that actualizarLote needs, so it must run only once the connection
' is set. limpiar never clears reparacion_numero, so a caller sets it once and every item nuevo
' adds belongs to that repair number.
Imports Libreria
Imports Libreria.modLibreria
Public Class clsReparacionesPlu

    ''' <summary>
    ''' Every query in the class goes through this connection; the constructor assigns it before
    ''' calling limpiar, which already queries it.
    ''' </summary>
    Private cnx As Libreria.conexion

    Public eof As Boolean

    '   propiedades para el grid
    Public Const grid_descripcion As String = "Reparaciones Productos"
    ''' <summary>
    ''' Catalogue and table names select this grid's rows in grd_detalle; the three campo constants
    ''' name the columns of the table's unique key, which getWhere filters on.
    ''' </summary>
    Public Const grid_catalogo As String = "reparaciones_plu"
    Public Const grid_tabla As String = "reparaciones_plu"
    Public Const campoCodigo As String = "reparacion_numero"
    Public Const campoDescripcion As String = "plu"
    Public Const campoCorrelativo As String = "correlativo"

    '   propiedades de la tabla
    Public id As Integer
    ''' <summary>
    ''' limpiar leaves this field untouched, so it carries over between items; nuevo, eliminarTodo
    ''' and arreglos all filter by it.
    ''' </summary>
    Public reparacion_numero As Integer
    Public plu As String
    Public desclarga As String
    ''' <summary>
    ''' Dates are kept as strings, with '0000-00-00' as the empty value, matching the column
    ''' defaults in estructura; getString converts them with mb.string2Date on the way out.
    ''' </summary>
    Public entrega_fecha As String
    Public reparador As Integer
    Public recibido_fecha As String
    Public asignada_fecha As String
    Public reparada_fecha As String
    Public avisada_fecha As String
    Public recogida_fecha As String
    Public reparacion_estado As Integer
    ''' <summary>
    ''' Item number within one repair number; together with reparacion_numero and plu it must be
    ''' unique in the table.
    ''' </summary>
    Public correlativo As Integer

    '   control de itemname
    Private itmID As String
    ''' <summary>
    ''' These hold the grid column titles for id, repair number, plu and correlativo, read from
    ''' grd_detalle in limpiar; actualizarLote finds DataSet columns by these titles, because the
    ''' grid names its columns by title.
    ''' </summary>
    Private itmCodigo As String
    Private itmDescripcion As String
    Private itmCorrelativo As String
    ''' <summary>
    ''' Kept only to pass on to the form opened by mostrar.
    ''' </summary>
    Private sAnulada As String

    ''' <summary>
    ''' Resets every field except reparacion_numero, then runs four lookups against grd_detalle, so
    ''' each call costs four queries.
    ''' </summary>
    Public Sub limpiar()
        id = 0
        plu = ""
        desclarga = ""
        entrega_fecha = "0000-00-00"
        reparador = 0
        recibido_fecha = "0000-00-00"
        asignada_fecha = "0000-00-00"
        reparada_fecha = "0000-00-00"
        avisada_fecha = "0000-00-00"
        recogida_fecha = "0000-00-00"
        reparacion_estado = 0
        correlativo = 0

        ' Each lookup asks grd_detalle for the title of one field of this catalogue and table.
        itmID = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto("id"))
        itmCodigo = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto(campoCodigo))
        itmDescripcion = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto(campoDescripcion))
        itmCorrelativo = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto(grid_catalogo) & " and tabla=" & mb.texto(grid_tabla) & " and campo=" & mb.texto(campoCorrelativo))
    End Sub

    ''' <summary>
    ''' cnx must be assigned before limpiar runs, since limpiar queries through it.
    ''' </summary>
    Public Sub New(ByVal con As Libreria.conexion, ByVal Anulada As String)
        cnx = con
        sAnulada = Anulada
        limpiar()
    End Sub

    ''' <summary>
    ''' Returns False and clears the fields when no row has this id; otherwise copies the first row
    ''' into the fields and returns True.
    ''' </summary>
    Public Function buscar(ByVal iID As Integer) As Boolean
        Dim tbl As New clsDataTable
        id = iID

        tbl = cnx.tabla("select * from reparaciones_plu where id=" & iID)
        If tbl.eof Then
            limpiar()
            Return False
        End If
        With tbl.Rows(0)
            id = CInt(.Item("id"))
            reparacion_numero = CInt(mb.Valor(.Item(campoCodigo)))
            plu = .Item(campoDescripcion).ToString
            desclarga = .Item("desclarga").ToString
            ' Each date column is read as a date and stored back as a string through
            ' mb.date2String.
            entrega_fecha = mb.date2String(CDate(.Item("entrega_fecha")))
            reparador = CInt(.Item("reparador").ToString)
            recibido_fecha = mb.date2String(CDate(.Item("recibido_fecha").ToString))
            asignada_fecha = mb.date2String(CDate(.Item("asignada_fecha").ToString))
            reparada_fecha = mb.date2String(CDate(.Item("reparada_fecha").ToString))
            avisada_fecha = mb.date2String(CDate(.Item("avisada_fecha").ToString))
            recogida_fecha = mb.date2String(CDate(.Item("recogida_fecha").ToString))
            reparacion_estado = CInt(mb.Valor(.Item("reparacion_estado").ToString))
            correlativo = CInt(mb.Valor(.Item(campoCorrelativo).ToString))
        End With
        Return True
    End Function

    ''' <summary>
    ''' Builds " set col=value, …" for every column, for use after "insert into" or "update"; the
    ''' final call passes an empty separator so no comma trails.
    ''' </summary>
    Public Function getString() As String
        Dim tmp As New clsString
        tmp.Clear()
        tmp.Add(" set ")
        ' id is written too, so on insert the value left by limpiar (0) is sent.
        tmp.addCampo("id", CStr(id), ",")
        tmp.addCampo(campoCodigo, CStr(reparacion_numero), ",")
        tmp.addCampo(campoDescripcion, plu, ",")
        tmp.addCampo("desclarga", desclarga, ",")
        tmp.addCampo("entrega_fecha", mb.string2Date(entrega_fecha), ",")
        tmp.addCampo("reparador", CStr(reparador), ",")
        tmp.addCampo("recibido_fecha", mb.string2Date(recibido_fecha), ",")
        tmp.addCampo("asignada_fecha", mb.string2Date(asignada_fecha), ",")
        tmp.addCampo("reparada_fecha", mb.string2Date(reparada_fecha), ",")
        tmp.addCampo("avisada_fecha", mb.string2Date(avisada_fecha), ",")
        tmp.addCampo("recogida_fecha", mb.string2Date(recogida_fecha), ",")
        tmp.addCampo("reparacion_estado", CStr(reparacion_estado), ",")
        tmp.addCampo(campoCorrelativo, CStr(correlativo), "")
        Return tmp.Texto
    End Function

    ''' <summary>
    ''' Filters on the same three columns as the table's unique key, so it picks out at most one
    ''' row.
    ''' </summary>
    Public Function getWhere() As String
        Dim tmp As New clsString
        tmp.Clear()
        tmp.Add(" where ")
        tmp.addCampo(campoCodigo, CStr(reparacion_numero), " and ")
        tmp.addCampo(campoDescripcion, plu, " and ")
        tmp.addCampo(campoCorrelativo, CStr(correlativo), "")
        Return tmp.Texto
    End Function

    ''' <summary>
    ''' Adds items one after another to the current reparacion_numero until the product prompt comes
    ''' back empty, asking for the repair types of each item after it is saved. Returns True when
    ''' the user stops, even if nothing was added, and False on a cancelled date, a failed insert or
    ''' an exception; items saved before that stay in the table.
    ''' </summary>
    Public Function nuevo() As Boolean
        Try
            Do
                limpiar()

                plu = cnx.getCombo("Ingrese el código del producto o [ABIERTO]", "Reparaciones", "select plu as Codigo,desclarga as Descripcion from maeplu", "Producto", "C")
                ' An empty product code ends the loop and the whole entry.
                If plu = "" Then Exit Do
                ' The word ABIERTO, in any letter case, stands for a product outside maeplu, so
                ' its description is typed in, up to 255 characters like the desclarga column.
                If plu.ToLower = "abierto" Then
                    desclarga = CStr(mb.InputBox("Ingrese la Descripción del Producto", "Reparaciones", "", "C", "", 255, False, 20, 0))
                Else
                    desclarga = cnx.executeString("select desclarga from maeplu where plu=" & mb.texto(plu))
                End If
                entrega_fecha = CStr(mb.InputBox("Ingrese la Fecha de Entrega", "Reparaciones", CStr(cnx.fecha()), "F", "", 0, True, 0, 0))
                ' The input box returns 1900-01-01 when cancelled, which stops nuevo with False.
                If CDate(entrega_fecha) = DateSerial(1900, 1, 1) Then
                    MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
                    Return False
                End If

                ' The receive date is the connection's current date, not one typed in.
                recibido_fecha = CStr(cnx.fecha())
                ' The item number is the highest one already under this repair number plus one.
                ' For example, items 1 and 3 give correlativo 4.
                correlativo = CInt(1 + cnx.executeScalar("select ifnull(max(correlativo),0) from reparaciones_plu where reparacion_numero=" & reparacion_numero))
                reparacion_estado = 1 ' recibido en tienda
                ' The insert must come before arreglos, which links the repair types by
                ' reparacion_numero and the correlativo just computed.
                If Not cnx.executeNonQuery("insert into reparaciones_plu" & getString()) Then Return False
                ' Its result is ignored, so declining to remove a type still goes on to the next
                ' product.
                arreglos()
            Loop
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The where clause is built from the same fields as the set list, so the key columns cannot be
    ''' changed this way; the old key would no longer be matched.
    ''' </summary>
    Public Function actualizar() As Boolean
        Try
            If Not cnx.executeNonQuery("update reparaciones_plu" & getString() & getWhere()) Then Return False
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every item of the current repair number from reparaciones_plu only; rows in
    ''' reparaciones_arreglos are not touched here.
    ''' </summary>
    Public Function eliminarTodo() As Boolean
        Try
            If Not cnx.executeNonQuery("delete from reparaciones_plu where reparacion_numero=" & reparacion_numero) Then Return False
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Public Function eliminar() As Boolean
        ' The No button is the default, so pressing Enter cancels the deletion.
        If MsgBox("¿Desea eliminar el registro?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then Return False
        Try
            If Not cnx.executeNonQuery("delete from reparaciones_plu" & getWhere()) Then Return False
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replays the changes of the first table in the DataSet: modified rows, then added rows, then
    ''' deleted rows. Returns False when there is nothing to save, when any statement fails or on an
    ''' exception; statements already run in this call stay applied, and the DataSet keeps its
    ''' pending changes, since AcceptChanges is reached only when all passes succeed.
    ''' </summary>
    Public Function actualizarLote(ByVal miDataSet As DataSet) As Boolean
        Try
            If Not miDataSet.HasChanges() Then Return False
            Dim tbl As DataTable
            Dim i As Integer = 0

            If miDataSet.HasChanges(DataRowState.Modified) Then
                tbl = miDataSet.Tables(0).GetChanges(DataRowState.Modified)
                If Not tbl Is Nothing Then
                    For i = 0 To tbl.Rows.Count - 1
                        limpiar()
                        ' The row is found by its stored key, so edited key fields are saved too.
                        reparacion_numero = CInt(mb.Valor(tbl.Rows(i).Item(itmCodigo, DataRowVersion.Original).ToString))
                        plu = tbl.Rows(i).Item(campoDescripcion, DataRowVersion.Original).ToString
                        correlativo = CInt(mb.Valor(tbl.Rows(i).Item(campoCorrelativo, DataRowVersion.Original).ToString))
                        ' The where clause must be built from the original key before the fields
                        ' are overwritten with the edited values below.
                        Dim sWhere As String = getWhere()
                        ' id and the repair number are read through the grid titles held in itmID
                        ' and itmCodigo; the other columns are read by field name.
                        id = CInt(mb.Valor(tbl.Rows(i).Item(itmID).ToString))
                        reparacion_numero = CInt(mb.Valor(tbl.Rows(i).Item(itmCodigo).ToString))
                        plu = tbl.Rows(i).Item(campoDescripcion).ToString
                        desclarga = tbl.Rows(i).Item("desclarga").ToString
                        entrega_fecha = mb.string2Date(tbl.Rows(i).Item("entrega_fecha").ToString)
                        reparador = CInt(mb.Valor(tbl.Rows(i).Item("reparador").ToString))
                        recibido_fecha = mb.string2Date(tbl.Rows(i).Item("recibido_fecha").ToString)
                        asignada_fecha = mb.string2Date(tbl.Rows(i).Item("asignada_fecha").ToString)
                        reparada_fecha = mb.string2Date(tbl.Rows(i).Item("reparada_fecha").ToString)
                        avisada_fecha = mb.string2Date(tbl.Rows(i).Item("avisada_fecha").ToString)
                        recogida_fecha = mb.string2Date(tbl.Rows(i).Item("recogida_fecha").ToString)
                        reparacion_estado = CInt(mb.Valor(tbl.Rows(i).Item("reparacion_estado").ToString))
                        correlativo = CInt(mb.Valor(tbl.Rows(i).Item(campoCorrelativo).ToString))

                        If Not cnx.executeNonQuery("update reparaciones_plu" & getString() & sWhere) Then Return False
                    Next
                End If
            End If

            ' Added rows go in with their grid values, including correlativo, which is not
            ' recomputed as in nuevo.
            If miDataSet.HasChanges(DataRowState.Added) Then
                tbl = miDataSet.Tables(0).GetChanges(DataRowState.Added)
                If Not tbl Is Nothing Then
                    For i = 0 To tbl.Rows.Count - 1
                        limpiar()
                        id = CInt(mb.Valor(tbl.Rows(i).Item(itmID).ToString))
                        reparacion_numero = CInt(mb.Valor(tbl.Rows(i).Item(itmCodigo).ToString))
                        plu = tbl.Rows(i).Item(campoDescripcion).ToString
                        desclarga = tbl.Rows(i).Item("desclarga").ToString
                        entrega_fecha = mb.string2Date(tbl.Rows(i).Item("entrega_fecha").ToString)
                        reparador = CInt(mb.Valor(tbl.Rows(i).Item("reparador").ToString))
                        recibido_fecha = mb.string2Date(tbl.Rows(i).Item("recibido_fecha").ToString)
                        asignada_fecha = mb.string2Date(tbl.Rows(i).Item("asignada_fecha").ToString)
                        reparada_fecha = mb.string2Date(tbl.Rows(i).Item("reparada_fecha").ToString)
                        avisada_fecha = mb.string2Date(tbl.Rows(i).Item("avisada_fecha").ToString)
                        recogida_fecha = mb.string2Date(tbl.Rows(i).Item("recogida_fecha").ToString)
                        reparacion_estado = CInt(mb.Valor(tbl.Rows(i).Item("reparacion_estado").ToString))
                        correlativo = CInt(mb.Valor(tbl.Rows(i).Item(campoCorrelativo).ToString))

                        If Not cnx.executeNonQuery("insert into reparaciones_plu" & getString()) Then Return False
                    Next
                End If
            End If

            If miDataSet.HasChanges(DataRowState.Deleted) Then
                tbl = miDataSet.Tables(0).GetChanges(DataRowState.Deleted)
                If Not tbl Is Nothing Then
                    For i = 0 To tbl.Rows.Count - 1
                        With tbl.Rows(i)
                            limpiar()
                            ' Deleted rows have no current version, so only the original values
                            ' can be read; all four key columns are looked up by grid title here.
                            id = CInt(.Item(itmID, DataRowVersion.Original).ToString)
                            reparacion_numero = CInt(.Item(itmCodigo, DataRowVersion.Original).ToString)
                            plu = .Item(itmDescripcion, DataRowVersion.Original).ToString
                            correlativo = CInt(.Item(itmCorrelativo, DataRowVersion.Original).ToString)

                            If Not cnx.executeNonQuery("delete from reparaciones_plu" & getWhere()) Then Return False
                        End With
                    Next
                End If

            End If
            ' Marks the DataSet as saved so the same edits are not sent again.
            miDataSet.AcceptChanges()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tells whether any row other than iFila holds sValor in column iCol, comparing in upper case;
    ''' for example "ab" matches "AB" on another row but not on row iFila itself.
    ''' </summary>
    Private Function campoExiste(ByVal miDataSet As DataSet, ByVal sValor As String, ByVal iFila As Integer, ByVal iCol As Integer) As Boolean
        Dim i As Integer

        For i = 0 To miDataSet.Tables(0).Rows.Count - 1
            If sValor.ToUpper.ToString = miDataSet.Tables(0).Rows(i).Item(iCol).ToString.ToUpper And Not i = iFila Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True for every column, so no cell edit is rejected.
    ''' </summary>
    Public Function validar(ByVal miDataSet As DataSet, ByVal iFila As Integer, ByVal iCol As Integer, ByVal sValor As String) As Boolean
        Select Case iCol
            Case 1

        End Select
        Return True
    End Function

    ''' <summary>
    ''' Creates the table, whose unique key on reparacion_numero, plu and correlativo matches
    ''' getWhere, and then registers its grid.
    ''' </summary>
    Public Sub estructura()
        Dim texto As New clsString

        texto.Clear()
        texto.Add("CREATE TABLE `reparaciones_plu` (")
        texto.Add(" `id` bigint(20) NOT NULL AUTO_INCREMENT,")
        texto.Add(" `reparacion_numero` int(10) DEFAULT '0',")
        texto.Add(" `plu` varchar(10) DEFAULT '',")
        texto.Add(" `desclarga` varchar(255) DEFAULT '',")
        texto.Add(" `entrega_fecha` date DEFAULT '0000-00-00',")
        texto.Add(" `reparador` int(4) DEFAULT '0',")
        texto.Add(" `recibido_fecha` date DEFAULT '0000-00-00',")
        texto.Add(" `asignada_fecha` date DEFAULT '0000-00-00',")
        texto.Add(" `reparada_fecha` date DEFAULT '0000-00-00',")
        texto.Add(" `avisada_fecha` date DEFAULT '0000-00-00',")
        texto.Add(" `recogida_fecha` date DEFAULT '0000-00-00',")
        texto.Add(" `reparacion_estado` int(4) DEFAULT '0',")
        texto.Add(" `correlativo` int(4) DEFAULT '0',")
        texto.Add(" PRIMARY KEY (`id`),")
        texto.Add(" UNIQUE KEY (`reparacion_numero`,`plu`,`correlativo`)")
        texto.Add(") ENGINE=MyISAM DEFAULT CHARSET=latin1 ")
        cnx.tablaCrear(texto.Texto)

        ' The grid reads the table joined with reparadores and reparaciones_estado through their
        ' shared columns.
        If Not cnx.gridCrear("reparaciones_plu", grid_descripcion, "reparaciones_plu left join reparadores using(reparador) left join reparaciones_estado using(reparacion_estado)") Then Exit Sub

    End Sub

    ''' <summary>
    ''' Opens the editing form as a modal dialog over midi, handing it this object and sAnulada.
    ''' </summary>
    Public Sub mostrar(ByVal midi As Form)
        Dim forma As New frmReparacionesPLU(cnx, Me, sAnulada)
        forma.StartPosition = FormStartPosition.CenterScreen
        forma.ShowDialog(midi)
        ' A dialog is not disposed by closing it; left to the finalizer, Mono's toolbar text boxes fail there.
        forma.Dispose()
    End Sub

    ''' <summary>
    ''' Repeatedly asks for a repair type for the current item (reparacion_numero and correlativo)
    ''' and links it in reparaciones_arreglos. A type already linked can be removed instead, and
    ''' that ends the prompting.
    ''' </summary>
    Public Function arreglos() As Boolean
        Do
            Dim miarreglo As Integer = CInt(mb.Valor(cnx.getCombo("Ingrese el Tipo de Arreglo", "Arreglos", "select reparacion_tipo,descripcion from reparaciones_tipos", "Arreglos", "N")))
            ' A choice that yields 0 ends the loop with True.
            If miarreglo = 0 Then Exit Do
            ' A type already linked to this item is offered for removal rather than added twice.
            If cnx.executeScalar("select count(*) from reparaciones_arreglos where reparacion_numero=" & reparacion_numero & " and correlativo=" & correlativo & " and reparacion_tipo=" & miarreglo) <> 0 Then
                If MsgBox("Arreglo ya ha sido asignado. ¿Desea eliminarlo?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then Return False
                If Not cnx.executeNonQuery("delete from reparaciones_arreglos where reparacion_numero=" & reparacion_numero & " and correlativo=" & correlativo & " and reparacion_tipo=" & miarreglo) Then

                End If
                ' After a removal the method returns at once, so no further types are asked for.
                Return True
            End If
            ' A new type is linked and the loop asks for another.
            If Not cnx.executeNonQuery("insert into reparaciones_arreglos set reparacion_numero=" & reparacion_numero & ",correlativo=" & correlativo & ",reparacion_tipo=" & miarreglo) Then

            End If
        Loop
        Return True
    End Function

End Class
