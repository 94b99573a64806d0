' Keeps one row of reparaciones_maestro in public fields and moves it between the database, the
' user and an editable grid. buscar loads a row by repair number and limpiar resets the fields,
' while getString and getWhere turn the fields into the SET and WHERE parts that the insert,
' update and delete statements append. nuevo and modificar both end in grabar, which collects
' client, phone and seller through dialogs and then inserts or updates depending on whether the
' number already exists. actualizarLote replays a DataSet's pending grid edits, finding columns by
' the titles that limpiar reads from grd_detalle. All queries go through the conexion passed to
' the constructor.
Imports System.Windows.Forms
Imports Libreria
Imports Libreria.modLibreria

Public Class clsReparaciones
    ''' <summary>
    ''' Connection passed to the constructor; every method here, including limpiar, queries through
    ''' it, so it must be set before anything else runs.
    ''' </summary>
    Private cnx As conexion
    Public eof As Boolean

    'grid reparaciones_maestro
    Public Const grid_descripcion As String = "Reparaciones"
    Public Const grid_catalogo As String = "reparaciones_maestro"
    Public Const grid_tabla As String = "reparaciones_maestro"
    ''' <summary>
    ''' Key column: getWhere filters on it, buscar reads it back, and nuevo asks proximaLlave for
    ''' its next value.
    ''' </summary>
    Public Const campoCodigo As String = "reparacion_numero"
    ''' <summary>
    ''' The cliente field is stored in this column, and actualizarLote finds it in the grid through
    ''' itmDescripcion.
    ''' </summary>
    Public Const campoDescripcion As String = "cliente"
    'variables reparaciones_maestro

    Public id As Integer
    Public reparacion_numero As Integer
    Public cliente As String
    Public nombre As String
    Public telefono As String
    Public codvendedor As String
    Public anulada As String
    ''' <summary>
    ''' Kept as text: limpiar sets "0000-00-00", buscar fills it through mb.date2String, and
    ''' getString passes it through mb.string2Date before writing.
    ''' </summary>
    Public fecha As String

    ''' <summary>
    ''' Grid column titles read from grd_detalle in limpiar; actualizarLote looks up id, number and
    ''' client in DataSet rows by these titles rather than by field name.
    ''' </summary>
    Private itmID As String
    Private itmCodigo As String
    Private itmDescripcion As String


    ''' <summary>
    ''' Queries vvendedores on every read, so it follows the current codvendedor and costs one round
    ''' trip each time it is used.
    ''' </summary>
    Public ReadOnly Property vendedor() As String
        Get
            vendedor = cnx.executeString("select nombre from vvendedores where codvendedor=" & mb.texto(codvendedor))
        End Get
    End Property


    ''' <summary>
    ''' Defaults match the column defaults in estructura ('' text, 'N', '0000-00-00'); the three
    ''' title lookups run again on every call, so each reset costs three queries.
    ''' </summary>
    Public Sub limpiar()
        id = 0
        reparacion_numero = 0
        cliente = ""
        nombre = ""
        telefono = ""
        codvendedor = ""
        fecha = "0000-00-00"
        anulada = "N"

        itmID = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto("reparaciones_maestro") & " and tabla=" & mb.texto("reparaciones_maestro") & " and campo=" & mb.texto("id"))
        itmCodigo = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto("reparaciones_maestro") & " and tabla=" & mb.texto("reparaciones_maestro") & " and campo=" & mb.texto(campoCodigo))
        itmDescripcion = cnx.executeString("select titulo from grd_detalle where catalogo=" & mb.texto("reparaciones_maestro") & " and tabla=" & mb.texto("reparaciones_maestro") & " and campo=" & mb.texto(campoDescripcion))

    End Sub
    ''' <summary>
    ''' cnx is assigned first because limpiar already queries through it.
    ''' </summary>
    Public Sub New(ByVal con As conexion)
        cnx = con
        limpiar()
    End Sub
    ''' <summary>
    ''' Stores the requested number before querying; on no row, limpiar resets everything, including
    ''' reparacion_numero back to 0, and the function returns False.
    ''' </summary>
    Public Function buscar(ByVal iNumero As Integer) As Boolean
        Dim dtmReg As New clsDataTable

        reparacion_numero = iNumero
        dtmReg = cnx.tabla("select * from reparaciones_maestro where reparacion_numero=" & reparacion_numero)
        If dtmReg.eof Then
            limpiar()
            Return False
        End If
        With dtmReg.Rows(0)
            id = CInt(.Item("id"))
            reparacion_numero = CInt(mb.Valor(.Item(campoCodigo)))
            cliente = .Item(campoDescripcion).ToString
            nombre = .Item("nombre").ToString
            telefono = .Item("telefono").ToString
            codvendedor = .Item("codvendedor").ToString
            anulada = .Item("anulada").ToString
            ' The date column is read as text, turned into a Date with CDate, then back into the
            ' string form the fecha field keeps.
            fecha = mb.date2String(CDate(.Item("fecha").ToString))
        End With
        Return True
    End Function
    ''' <summary>
    ''' Builds a SET clause from all eight fields, with "," after each and " " after the last;
    ''' insert and update both use it, so id is written as well.
    ''' </summary>
    Public Function getString() As String
        Dim cad As New clsString

        cad.Clear()
        cad.Add(" set ")
        cad.addCampo("id", CStr(id), ",")
        cad.addCampo(campoCodigo, CStr(reparacion_numero), ",")
        cad.addCampo(campoDescripcion, cliente, ",")
        cad.addCampo("nombre", nombre, ",")
        cad.addCampo("telefono", telefono, ",")
        cad.addCampo("codvendedor", codvendedor, ",")
        cad.addCampo("fecha", mb.string2Date(fecha), ",")
        cad.addCampo("anulada", anulada, " ")
        Return cad.Texto
    End Function
    ''' <summary>
    ''' Filters only on reparacion_numero, so every statement that appends it affects just the row
    ''' with the current number.
    ''' </summary>
    Public Function getWhere() As String
        Dim cad As New clsString
        cad.Clear()
        cad.Add(" where ")
        cad.addCampo(campoCodigo, CStr(reparacion_numero), "")
        Return cad.Texto
    End Function
    ''' <summary>
    ''' Expects reparacion_numero to be set already (by nuevo or through buscar in modificar);
    ''' cancelling either combo returns False before any write.
    ''' </summary>
    Private Function grabar() As Boolean
        Try
            cliente = cnx.getCombo("Ingrese el código del cliente o [CF]", grid_descripcion, "select tarjeta as Codigo,Nombre from maecli", "Cliente", "C")
            If cliente = "" Then
                MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
                Return False
            End If
            ' Compared in lower case, so "CF" or "cf" asks for a typed name, while any other code
            ' takes the name from maecli.
            If cliente.ToLower = "cf" Then
                nombre = CStr(mb.InputBox("Ingrese el Nombre del Cleinte", grid_descripcion, "", "C", "", 255, False, 20, 0))
            Else
                nombre = cnx.executeString("select nombre from maecli where tarjeta=" & mb.texto(cliente))
            End If
            ' Looked up even for "cf", then offered as the default in the phone dialog.
            telefono = cnx.executeString("select telefono from maecli where tarjeta=" & mb.texto(cliente))
            telefono = CStr(mb.InputBox("Ingrese el Teléfono", grid_descripcion, telefono, "C", "", 50, False, 8, 0))
            codvendedor = cnx.getCombo("Ingrese el Vendedor", grid_descripcion, "select codvendedor,nombre from vvendedores", "Vendedor", "C")
            If codvendedor = "" Then
                MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
                Return False
            End If
            ' Overwritten with cnx.fecha() on every save, so modificar also replaces the stored
            ' date.
            fecha = CStr(cnx.fecha())

            ' A count of zero means the number is new, so it is inserted; otherwise the existing
            ' row is updated with the same SET clause.
            If cnx.executeScalar("select count(*) from reparaciones_maestro" & getWhere()) = 0 Then
                If Not cnx.executeNonQuery("insert into reparaciones_maestro" & getString()) Then
                    Return False
                End If
                Return True
            End If
            If Not cnx.executeNonQuery("update reparaciones_maestro" & getString() & getWhere()) Then
                Return False
            End If
            Return True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reloads from the database first, so id and anulada, which grabar does not ask for, keep
    ''' their stored values; a missing number returns False.
    ''' </summary>
    Public Function modificar() As Boolean
        If Not buscar(reparacion_numero) Then Return False

        Return grabar()
    End Function
    ''' <summary>
    ''' Takes the next key between 0 and 99999999; after limpiar, id stays 0 and anulada stays "N"
    ''' in the insert.
    ''' </summary>
    Public Function nuevo() As Boolean
        limpiar()
        reparacion_numero = CInt(cnx.proximaLlave("reparaciones_maestro", campoCodigo, True, 0, 99999999, ""))

        Return grabar()
    End Function
    ''' <summary>
    ''' Writes the current field values without prompting; the row to change is chosen by
    ''' reparacion_numero.
    ''' </summary>
    Public Function actualizar() As Boolean
        Try
            If Not cnx.executeNonQuery("update reparaciones_maestro" & getString() & getWhere()) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' DefaultButton2 makes No the default. The master row is deleted first, and
    ''' clsReparacionesPlu.eliminarTodo runs for the same number only if that delete succeeds.
    ''' </summary>
    Public Function eliminar() As Boolean
        If MsgBox("¿Desea eliminar el registro?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then Return False
        Try
            If Not cnx.executeNonQuery("delete from reparaciones_maestro" & getWhere()) Then
                Return False
            End If

            Dim r As New clsReparacionesPlu(cnx, anulada)
            r.reparacion_numero = reparacion_numero
            r.eliminarTodo()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Only the database column is set to 'S'; the anulada field in memory keeps its old value.
    ''' </summary>
    Public Function anular() As Boolean
        If MsgBox("¿Desea anular la reparación " & reparacion_numero & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then Return False
        Try
            If Not cnx.executeNonQuery("update reparaciones_maestro set anulada='S'" & getWhere()) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when nothing changed. It handles modified, then added, then deleted rows of
    ''' Tables(0) and stops at the first failed statement; earlier statements stay applied and
    ''' AcceptChanges is not reached.
    ''' </summary>
    Public Function actualizarLote(miDataSet As DataSet) As Boolean
        Dim vTb As DataTable
        Dim fila As Integer
        Dim oFila As DataRow
        Try
            If Not miDataSet.HasChanges Then
                Return False
            End If
            fila = 0
            If miDataSet.HasChanges(DataRowState.Modified) Then
                vTb = miDataSet.Tables(0).GetChanges(DataRowState.Modified)
                If Not vTb Is Nothing Then
                    For fila = 0 To vTb.Rows.Count - 1
                        limpiar()
                        ' The row is found by its stored number, so an edited number is saved too.
                        reparacion_numero = CInt(mb.Valor(vTb.Rows(fila).Item(itmCodigo, DataRowVersion.Original).ToString))
                        ' The WHERE clause is built here, before the edited number from the
                        ' current version overwrites reparacion_numero.
                        Dim sWhere As String = getWhere()
                        id = CInt(mb.Valor(vTb.Rows(fila).Item(itmID).ToString))
                        reparacion_numero = CInt(mb.Valor(vTb.Rows(fila).Item(itmCodigo).ToString))
                        cliente = vTb.Rows(fila).Item(itmDescripcion).ToString
                        nombre = vTb.Rows(fila).Item("nombre").ToString
                        telefono = vTb.Rows(fila).Item("telefono").ToString
                        codvendedor = vTb.Rows(fila).Item("codvendedor").ToString
                        anulada = vTb.Rows(fila).Item("anulada").ToString
                        fecha = mb.string2Date(vTb.Rows(fila).Item("fecha").ToString)

                        If Not cnx.executeNonQuery("update reparaciones_maestro" & getString() & sWhere) Then
                            Return False
                        End If
                    Next
                End If
            End If
            If miDataSet.HasChanges(DataRowState.Added) Then
                vTb = miDataSet.Tables(0).GetChanges(DataRowState.Added)
                If Not vTb Is Nothing Then
                    For fila = 0 To vTb.Rows.Count - 1
                        limpiar()
                        id = CInt(mb.Valor(vTb.Rows(fila).Item(itmID).ToString))
                        reparacion_numero = CInt(mb.Valor(vTb.Rows(fila).Item(itmCodigo).ToString))
                        cliente = vTb.Rows(fila).Item(itmDescripcion).ToString
                        nombre = vTb.Rows(fila).Item("nombre").ToString
                        telefono = vTb.Rows(fila).Item("telefono").ToString
                        codvendedor = vTb.Rows(fila).Item("codvendedor").ToString
                        anulada = vTb.Rows(fila).Item("anulada").ToString
                        fecha = mb.string2Date(vTb.Rows(fila).Item("fecha").ToString)

                        If Not cnx.executeNonQuery("insert into reparaciones_maestro" & getString()) Then
                            Return False
                        End If
                    Next
                End If
            End If
            If miDataSet.HasChanges(DataRowState.Deleted) Then
                vTb = miDataSet.Tables(0).GetChanges(DataRowState.Deleted)
                If Not vTb Is Nothing Then
                    For fila = 0 To vTb.Rows.Count - 1
                        oFila = vTb.Rows(fila)
                        limpiar()
                        ' Deleted rows only expose their original values, so each read here asks
                        ' for DataRowVersion.Original.
                        id = CInt(oFila(itmID, DataRowVersion.Original).ToString)
                        reparacion_numero = CInt(oFila(itmCodigo, DataRowVersion.Original).ToString)
                        cliente = oFila(itmDescripcion, DataRowVersion.Original).ToString

                        If Not cnx.executeNonQuery("delete from reparaciones_maestro" & getWhere()) Then
                            Return False
                        End If
                    Next
                End If
            End If
            ' Marks every row unchanged, so calling again with the same DataSet returns False
            ' instead of replaying the statements.
            miDataSet.AcceptChanges()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Compares without regard to case against the same column in every row except iFila. For
    ''' example, with "ab" in row 1 (iFila=1) and "AB" in row 3, the result is True.
    ''' </summary>
    Private Function campoExiste(miDataSet As DataSet, ByVal sValor As String, ByVal iFila As Integer, ByVal iCol As Integer) As Boolean
        For x As Integer = 0 To miDataSet.Tables(0).Rows.Count - 1
            If sValor.ToUpper.ToString = miDataSet.Tables(0).Rows(x).Item(iCol).ToString.ToUpper And x <> iFila Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Checks by column index: columns 1 and 2 must be non-blank and not already used in the grid
    ''' or the table, and column 3 must be greater than zero. Any other column passes.
    ''' </summary>
    Public Function validar(miDataSet As System.Data.DataSet, ByVal iFila As Integer, ByVal iCol As Integer, ByVal sValor As String) As Boolean
        Select Case iCol
            Case 1
                If sValor = "" Then
                    MsgBox("El valor no puede dejarse en blanco", MsgBoxStyle.Critical)
                    Return False
                End If
                If campoExiste(miDataSet, sValor, iFila, iCol) Then
                    MsgBox("Valor(" & sValor & ") ya existe", MsgBoxStyle.Critical)
                    Return False
                End If
                If cnx.executeScalar("select count(*) from reparaciones_maestro where reparacion_numero=" & mb.texto(sValor)) <> 0 Then
                    MsgBox("El código ya existe", MsgBoxStyle.Critical)
                    Return False
                End If
            Case 2
                If sValor = "" Then
                    MsgBox("El valor no puede dejarse en blanco", MsgBoxStyle.Critical)
                    Return False
                End If
                If campoExiste(miDataSet, sValor, iFila, iCol) Then
                    MsgBox("Valor(" & sValor & ") ya existe", MsgBoxStyle.Critical)
                    Return False
                End If
                If cnx.executeScalar("select count(*) from reparaciones_maestro where descripcion=" & mb.texto(sValor)) <> 0 Then
                    MsgBox("El descripcion ya existe", MsgBoxStyle.Critical)
                    Return False
                End If
            Case 3
                If mb.Valor(sValor) <= 0 Then
                    MsgBox("El valor debe ser mayor que cero", MsgBoxStyle.Critical)
                    Return False
                End If
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Creates the table, then registers its grid over a left join with vvendedores using
    ''' codvendedor.
    ''' </summary>
    Public Sub estructura()
        Dim cad As New clsString
        cad.Clear()

        cad.Add("CREATE TABLE `reparaciones_maestro` (")
        cad.Add(" `id` bigint(20) NOT NULL AUTO_INCREMENT,")
        cad.Add(" `reparacion_numero` int(10) DEFAULT '0',")
        cad.Add(" `cliente` varchar(24) DEFAULT '',")
        cad.Add(" `nombre` varchar(255) DEFAULT '',")
        cad.Add(" `telefono` varchar(50) DEFAULT '',")
        cad.Add(" `codvendedor` varchar(24) DEFAULT '',")
        cad.Add(" `fecha` date DEFAULT '0000-00-00',")
        cad.Add(" `anulada` char(1) DEFAULT 'N',")
        cad.Add(" PRIMARY KEY (`id`),")
        ' The unique key on reparacion_numero is why grabar and validar count existing numbers
        ' before inserting.
        cad.Add(" UNIQUE KEY (`reparacion_numero`)")
        cad.Add(") ENGINE=MyISAM DEFAULT CHARSET=latin1 ")

        cnx.tablaCrear(cad.Texto)
        If Not cnx.gridCrear("reparaciones_maestro", grid_descripcion, _
        "reparaciones_maestro left join vvendedores using(codvendedor)") Then
        End If
    End Sub
    ''' <summary>
    ''' Opens frmReparaciones as a child of the given MDI form and passes it this same instance
    ''' together with the connection.
    ''' </summary>
    Public Sub mostrar(ByVal midi As Form)
        Dim f As New frmReparaciones(cnx, Me)
        f.MdiParent = midi
        f.Show()
    End Sub
End Class
