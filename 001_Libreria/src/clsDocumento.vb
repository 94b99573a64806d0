' Keeps one inventory document: the header in mae and the current detail line in det, written
' through the shared connection cnx. Usually nuevo numbers and saves a header through getProximo,
' then grabarDetalle runs Validar for each line before writing the header, the line, its serial
' numbers and its recipe explosion. Recipe lines are exploded into entry and exit documents
' numbered as the source number followed by its type, nested recipes included; consignacion makes
' a similar split between the store and its consignment warehouse. explosion and consignacion
' rebuild those documents and lock the header. Most checks report in a message box and return
' False.
Imports MySql.Data.MySqlClient
Public Class clsDocumento
    ''' <summary>
    ''' Connection shared with every helper built in New; it supplies the server date and time, the
    ''' signed-in user, global settings and all queries.
    ''' </summary>
    Dim cnx As conexion
    ''' <summary>
    ''' Header of the current document; most methods read its tienda, tipodoc and documento as the
    ''' document key, so it must be set or read before they run.
    ''' </summary>
    Public mae As clsMaeDoc
    ''' <summary>
    ''' Current detail line; grabarDetalle, validarEliminar and eliminarDetalle act on whatever it
    ''' holds, and explosion and consignacion reload it row by row.
    ''' </summary>
    Public det As clsDetMov
    ''' <summary>
    ''' Product helper used by getUnidad to load a PLU and check that the chosen unit has prices.
    ''' </summary>
    Public PLU As clsProducto
    ''' <summary>
    ''' Client helper; nuevo asks for a header client with it and grabarDetalle asks for a per-line
    ''' client.
    ''' </summary>
    Public cte As clsCliente
    ''' <summary>
    ''' Serial numbers for the current line, replaced by grabarDetalle on each call for a PLU that
    ''' uses serials and then written to detser.
    ''' </summary>
    Public ser As New Collection
    ''' <summary>
    ''' Consignment warehouse and transfer type, filled by consignacion and read by
    ''' consignacionDetalle, so the latter depends on consignacion having run first.
    ''' </summary>
    Public bodegaConsignacion As Double
    Public TipoConsignacion As Integer
    ''' <summary>
    ''' Flags from the document type, loaded by nuevo; grabarDetalle picks a client per line only
    ''' when all three are "S".
    ''' </summary>
    Public pideCliente As String
    Public usaMAECLI As String
    Public clienteDetalle As String
    ''' <summary>
    ''' When True, Validar lets an exit through without the stock check and only logs stock events,
    ''' and validarExplosion skips the component stock test.
    ''' </summary>
    Public noValidarExistencias As Boolean
    ''' <summary>
    ''' Setting any of the key properties writes the value to both header and line so they point at
    ''' the same document; the getters read the header only.
    ''' </summary>
    Public Property tienda() As Integer
        Get
            Return mae.tienda
        End Get
        Set(ByVal value As Integer)
            mae.tienda = value
            det.tienda = value
        End Set
    End Property

    Public Property tipoDoc() As Integer
        Get
            Return mae.tipodoc
        End Get
        Set(ByVal value As Integer)
            mae.tipodoc = value
            det.tipodoc = value
        End Set
    End Property
    Public Property documento() As String
        Get
            Return mae.documento
        End Get
        Set(ByVal value As String)
            mae.documento = value
            det.documento = value
        End Set
    End Property
    Public Property fecha() As Date
        Get
            Return mae.fecha
        End Get
        Set(ByVal value As Date)
            mae.fecha = value
            det.fecha = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the result of mae.leer for the key already in mae; explosion and consignacion call
    ''' it again after deleting derived documents to reload the header.
    ''' </summary>
    Public Function leerMaestro() As Boolean
        Return mae.leer
    End Function

    ''' <summary>
    ''' Saves the header after validarMaestro and returns False only when that validation fails. The
    ''' header is always written locked (bloqueo "S"). The creation or last-change date and time
    ''' are taken from the server, and the user is the signed-in one.
    ''' </summary>
    Public Function grabarMaestro() As Boolean
        Dim bRes As Boolean = False

        If Me.validarMaestro = False Then Return False

        mae.bloqueo = "S"
        ' mae.existe picks update or insert by the key in mae; the ingreso fields are filled only
        ' on the insert path and the ult fields only on the update path.
        If mae.existe = True Then
            mae.fechault = cnx.fecha
            mae.horault = cnx.hora
            mae.usuarioult = cnx.usr.codigo
            mae.actualizar()
        Else
            mae.fechaing = cnx.fecha
            mae.horaing = cnx.hora
            mae.usuarioing = cnx.usr.codigo
            mae.insertar()
        End If

        bRes = True
        Return bRes
    End Function
    ''' <summary>
    ''' True when at least one detmov row matches the key clause that det.getdocumento builds.
    ''' </summary>
    Public Function detalleExiste() As Boolean
        If cnx.executeScalar("select count(*) from detmov where " & det.getdocumento) = 0 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Saves the current line: Validar first, then the client, serial numbers, the header, the line
    ''' itself, its serial rows and its recipe explosion, in that order. It returns False when
    ''' validation fails, serials are missing or validarEliminar refuses an edit; a failed explosion
    ''' only shows a warning and the result is still True.
    ''' </summary>
    Public Function grabarDetalle() As Boolean
        Dim bRes As Boolean = False
        Dim nTipo As Integer
        Dim dExistAnt As Double

        If Me.Validar = False Then Return False

        ' All three type flags must be "S" for the line to get its own client from the picker;
        ' otherwise the line's idcliente is emptied.
        If pideCliente = "S" And usaMAECLI = "S" And clienteDetalle = "S" Then
            cte.demeCliente()
            det.idcliente = cte.getcodigo.text
        Else
            det.idcliente = ""
        End If

        'verificando que exista el numero de series, para ello obtengo un flag comparando la cantidad con la cuenta de series
        Dim serie As New clsSeries(cnx)

        ' Serial handling applies only to PLUs for which usaSerie returns True; for others ser is
        ' left as it was and is not used below, since the later loop repeats the same test.
        If serie.usaSerie(det.plu) = True Then
            'si entra es porque maneja serie y existen series
            If det.movimiento = "E" Then
                ' Entries go through setSeries and other movements through getSeries, each given
                ' the line's key, PLU and quantity; the returned collection replaces ser.
                ser = serie.setSeries(tienda, tipoDoc, documento, det.plu, det.cantidad)
            Else
                ser = serie.getSeries(tienda, tipoDoc, documento, det.plu, det.cantidad)
            End If
            ' An empty collection stops the save before the header or the line is written.
            If ser.Count = 0 Then
                MsgBox("Error, no se han ingresado las series", vbCritical)
                Return False
            End If
        End If

        ' Same header upsert as grabarMaestro, done again so each line save also refreshes the
        ' header's change stamp; bloqueo is not set on this path.
        If Me.mae.existe() Then
            mae.fechault = cnx.fecha
            mae.horault = cnx.hora
            mae.usuarioult = cnx.usr.codigo
            mae.actualizar()
        Else
            mae.fechaing = cnx.fecha
            mae.horaing = cnx.hora
            mae.usuarioing = cnx.usr.codigo
            mae.insertar()
        End If

        ' A line id of 0 is a new line and is inserted. A non-zero id is updated only when that
        ' row still exists, after validarEliminar has checked physical counts and stock for the
        ' change; otherwise it is inserted as new.
        If det.id = 0 Then
            det.insertar()
        Else
            If det.existe = True Then
                If validarEliminar() = False Then Return False
                dExistAnt = getCantidadAnterior(det.id)
                det.actualizar()
            Else
                det.insertar()
            End If
        End If

        'ahora grabo las series del detalle
        If serie.usaSerie(det.plu) = True Then

            ' One detser row per serial, keyed by the header and PLU; replace into overwrites a
            ' row that clashes on a unique key instead of failing, and the result of each write is
            ' ignored.
            Dim registroSerie As New clsRegistro
            For Each sTmp In ser
                registroSerie.limpiar()
                registroSerie.Add("TIENDA", Me.mae.tienda)
                registroSerie.Add("TIPODOC", Me.mae.tipodoc)
                registroSerie.Add("DOCUMENTO", Me.mae.documento)
                registroSerie.Add("PLU", det.plu)
                registroSerie.Add("SERIE", sTmp)
                ' Entries are stored as 1 and other movements as -1; detmovEliminar deletes
                ' serials using the same sign.
                registroSerie.Add("MOVIMIENTO", IIf(det.movimiento = "E", 1, -1))
                registroSerie.Add("correl", det.correl)
                If cnx.executeNonQuery("replace into detser " & registroSerie.getString) = True Then
                End If
            Next
        End If
        'ahora hay que grabar la explosión de materiales

        If explosionDetalle(mae, det) = False Then
            MsgBox("La explosión de materiales no se realizó", vbCritical)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Checks the header and gathers every problem into one message instead of stopping at the
    ''' first. With no problems it stamps mae.SERVER_ID from the connection and returns True;
    ''' otherwise it shows the list and returns False.
    ''' </summary>
    Public Function validarMaestro() As Boolean
        Dim msg As New clsString, r As clsDataTable
        Dim bRes As Boolean = False

        msg.Clear()

        If mae.tienda = 0 Then
            msg.Add("Tienda tiene valor cero" & vbCrLf)
        End If

        If mae.tipodoc = 0 Then
            msg.Add("Tipodoc tiene valor cero" & vbCrLf)
        End If

        If mae.documento = "" Then
            msg.Add("Documento tiene valor blanco" & vbCrLf)
        End If
        ' The zero-date placeholder, a date before the lower bound and a date after the server's
        ' current date each add a message; the server-date test keeps headers from being
        ' post-dated.
        If mae.fecha = "0000-00-00" Then
            msg.Add("Fecha tiene un valor nulo" & vbCrLf)
        Else
            If mae.fecha < DateSerial(1900, 0, 0) Then
                msg.Add("Fecha es menor que la permitida" & vbCrLf)
            Else
                If mae.fecha > cnx.fecha Then
                    msg.Add("Fecha es mayor que la fecha actual del servidor" & vbCrLf)
                End If
            End If

        End If

        ' A supplier reference number must not already belong to another document of the same
        ' supplier. The series joins the match only when filled: reference 123 with no series for
        ' supplier 7 matches any other document with reference 123 for supplier 7, whatever its
        ' series.
        If Trim(mae.facnumero) <> "" Then
            If Trim(mae.facserie) = "" Then
                r = cnx("select tienda,tipodoc,documento from maedoc where documento<>" & mb.texto(mae.documento) & " and facnumero=" & mb.texto(mae.facnumero) & " and proveedor=" & mae.proveedor)
            Else
                r = cnx("select tienda,tipodoc,documento from maedoc where documento<>" & mb.texto(mae.documento) & " and facserie=" & mb.texto(mae.facserie) & " and facnumero=" & mb.texto(mae.facnumero) & " and proveedor=" & mae.proveedor)
            End If
            If Not r.eof Then
                ' Only the first match is tested; a match with this same key is ignored and any
                ' other is reported with its store, type and number.
                If r.valor("Tienda") = mae.tienda And r.valor("TipoDoc") = mae.tipodoc And r("Documento") = mae.documento Then
                Else
                    msg.Add("El documento de referencia ya existe en el documento [" & r.valor("Tienda") & "-" & r.valor("TipoDoc") & "-" & r("Documento") & "]")
                End If

            End If
        End If
        If msg.Texto <> "" Then
            msg.Texto = "Errores:" & vbCrLf & msg.Texto
            MsgBox(msg.Texto, MsgBoxStyle.OkOnly)
        Else
            mae.SERVER_ID = cnx.serverId
            bRes = True
        End If
        Return bRes
    End Function

    ''' <summary>
    ''' Fills the line's missing key and context fields from the header, locks it, resolves its unit
    ''' and content, then checks it. Like validarMaestro it lists every problem at once and stamps
    ''' SERVER_ID only on success. The header must be set before calling it.
    ''' </summary>
    Public Function validarDetalle() As Boolean
        Dim msg As New clsString
        Dim bRes As Boolean = False

        ' A line with no store is treated as blank and takes the store, key, date and the caja,
        ' corte, tipo, serie, transac, origen and destino fields from the header.
        If det.tienda = 0 Then
            det.tienda = mae.tienda
            det.tipodoc = mae.tipodoc
            det.documento = mae.documento
            det.fecha = mae.fecha
            det.caja = mae.caja
            det.corte = mae.corte
            det.tipo = mae.tipo
            det.serie = mae.serie
            det.transac = mae.transac
            det.origen = mae.origen
            det.destino = mae.destino
        End If

        If det.tipodoc = 0 Then
            det.tipodoc = mae.tipodoc
        End If

        If det.documento = "" Then
            det.documento = mae.documento
        End If

        ' A null or zero-date line date is replaced by the header date.
        If IsDBNull(det.fecha) Or det.fecha = "0000-00-00" Then
            det.fecha = mae.fecha
        End If
        ' Lines that pass through here are marked locked before they are saved.
        det.bloqueo = "S"

        If det.tienda = 0 Then
            msg.Add("Tienda tiene valor cero" & vbCrLf)
        End If

        If det.tipodoc = 0 Then
            msg.Add("Tipodoc tiene valor cero" & vbCrLf)
        End If

        If det.documento = "" Then
            msg.Add("Documento tiene valor blanco" & vbCrLf)
        End If
        ' The date tests below use the header date, not the line date.
        If mae.fecha = "0000-00-00" Then
            msg.Add("Fecha tiene un valor nulo" & vbCrLf)
        Else
            If mae.fecha < DateSerial(1900, 0, 0) Then
                msg.Add("Fecha es menor que la permitida" & vbCrLf)
            Else
                If mae.fecha > cnx.fecha Then
                    msg.Add("Fecha es mayor que la fecha actual del servidor" & vbCrLf)
                End If
            End If

        End If

        If det.plu = "" Then
            msg.Add("PLU tiene valor blanco" & vbCrLf)
        End If

        If det.movimiento = "" Then
            msg.Add("Movimiento tiene valor blanco" & vbCrLf)
        End If
        ' A missing unit is taken from the PLU's base unit, and a missing content is then looked
        ' up from that unit, so the unit must be resolved before the content.
        If det.unidad = 0 Then
            det.unidad = cnx.getUnidadBase(det.plu)
            If det.unidad = 0 Then
                msg.Add("Unidad tiene valor cero" & vbCrLf)
            End If
        End If
        If det.contenido = 0 Then
            det.contenido = cnx.getUnidadContenido(det.unidad)
        End If

        ' Base and package quantities must be both zero or both set; cantidad 24 with cantidadue 0
        ' is rejected, as is the reverse. Prices follow the same rule below.
        If det.cantidad <> 0 And det.cantidadue = 0 Then
            msg.Add("La cantidad de la unidad de empaque no ha sido asignada" & vbCrLf)
        End If

        If det.cantidadue <> 0 And det.cantidad = 0 Then
            msg.Add("La cantidad de la unidad base no ha sido asignada " & det.documento & vbCrLf)
        End If

        If det.precio <> 0 And det.precioue = 0 Then
            msg.Add("El precio de la unidad de empaque no ha sido asignado" & vbCrLf)
        End If

        If det.precioue <> 0 And det.precio = 0 Then
            msg.Add("El precio de la unidad base no ha sido asignado" & vbCrLf)
        End If

        If msg.Texto <> "" Then
            msg.Texto = "Errores:" & vbCrLf & msg.Texto
            MsgBox(msg.Texto, vbCritical)
        Else
            det.SERVER_ID = cnx.serverId
            bRes = True
        End If
        Return bRes
    End Function
    ''' <summary>
    ''' Checks, recursively, that a recipe PLU can be exploded for nCantidad in store iTienda. For
    ''' each formula component it finds the unit content, works out the needed base quantity,
    ''' requires a covering lot for traced components and, for exit lines with stock control on,
    ''' enough stock; then it repeats the check for the component itself. The first failure shows a
    ''' message and returns False.
    ''' </summary>
    Public Function validarExplosion(ByVal iTienda As Integer, ByVal sPLU As String, ByVal nCantidad As Double) As Boolean
        Dim r As New clsDataTable, r2 As New clsDataTable, r3 As New clsDataTable

        Dim nExistencia As Double, nCantidadVendida As Double, nCantidadFinalPosible As Double

        Dim bRes As Boolean = False
        ' Non-recipe PLUs pass at once, which also ends the recursion at plain components.
        If cnx.esFormula(sPLU) = False Then Return True

        Dim nFactorFormula As Double = cnx.factorFormula(sPLU)

        r2 = cnx("SELECT * from detfor WHERE PLU = " & mb.texto(sPLU))

        While r2.eof = False

            'buscando contenido de la unidad
            r3 = cnx("SELECT maeuni.contenido from maeplu INNER join detuni USING(PLU) INNER join maeuni ON detuni.UNIDAD=maeuni.UNIDAD WHERE maeplu.PLU = " & mb.texto(r2("ENVPLU")) & " AND detuni.UNIDAD = " & r2.valor("unidad"))
            ' A component whose unit is not among its units has no content, so its quantity cannot
            ' be converted and the whole check fails.
            If r3.eof Then
                MsgBox("No Existe el plu(" & r2("ENVPLU") & ") con unidad (" & r2.valor("unidad") & ") en la fórmula del plu(" & r2("PLU") & ")", MsgBoxStyle.Critical)
                Return False
            End If
            ' Needed base quantity: nCantidad times the component quantity, divided by the formula
            ' factor, times the unit content; for example 10 × 2 / 4 × 12 = 60.
            nCantidadFinalPosible = ((nCantidad * r2.valor("cantidad") / nFactorFormula) * r3.valor("contenido"))

            ' For traced components the query groups the store's net stock by lot and keeps lots
            ' holding at least the needed quantity; a zero result means no single lot covers it.
            If cnx.executeString("select trazabilidad from maeplu where plu=" & mb.texto(r2("ENVPLU"))) = "S" Then
                If cnx.executeScalar("select count(*) from detmov where tienda=" & iTienda & " and plu=" & mb.texto(r2("ENVPLU")) & " group by codtrazabilidad having sum(if(movimiento='E',cantidad,-cantidad))>=" & nCantidadFinalPosible) = 0 Then
                    MsgBox("No se encontró lote para la explosión del material (" & r2("ENVPLU") & "-" & cnx.executeString("select desclarga from maeplu where plu=" & mb.texto(r2("ENVPLU"))) & ")", MsgBoxStyle.Critical)
                    Return False
                End If
            End If
            ' The movement tested is that of the current line det, at nested levels too, so
            ' components are checked for stock only when det is an exit.
            If det.movimiento = "S" Then
                If cnx.glb.activarexistencias And noValidarExistencias = False Then
                    nExistencia = cnx.getExistencia(iTienda, r2("ENVPLU"), cnx.fecha, False)
                    ' For a line already saved as an exit, the net sum is negative, so what that
                    ' line already took, converted the same way, is credited back. Stock 50
                    ' against a need of 60 fails, but if the saved line already took 20 the test
                    ' becomes 50 < 40 and passes.
                    nCantidadVendida = cnx.executeScalar("select sum(if(movimiento='E',cantidad,-cantidad)) as can from detmov where id=" & det.id) * r2("cantidad") / nFactorFormula * r3("contenido")
                    If nExistencia < (nCantidadFinalPosible + nCantidadVendida) Then
                        MsgBox("El componente(" & r2("ENVPLU") & "), no tiene suficiente existencia(" & nExistencia & ")", MsgBoxStyle.Critical)
                        Return False
                    End If
                End If
            End If
            ' Nested recipes are walked with the component's converted quantity. A failure there
            ' fails the whole check.
            If validarExplosion(iTienda, r2("ENVPLU"), nCantidadFinalPosible) = False Then Return False
            r2.moveNext()
        End While

        bRes = True
        Return bRes

    End Function

    ''' <summary>
    ''' Checks whether the current line may be changed or deleted: a physical count of the PLU on or
    ''' after the line date blocks it, and for entries with stock control a reduction that would
    ''' leave negative stock blocks it. Problems are listed together in one message.
    ''' </summary>
    Public Function validarEliminar() As Boolean
        Dim dFisico As DateTime
        Dim msg As New clsString, nExistencia As Double
        Dim bRes As Boolean = False
        msg.Clear()


        dFisico = cnx.ultimoFisicoPLU(det.tienda, det.plu)
        ' A result of 1 January 1900 is treated as no physical count on record. A count on the
        ' same day is allowed when this document's own type is a physical count; otherwise a count
        ' on or after the line date blocks.
        If dFisico = DateSerial(1900, 1, 1) Then
        Else
            'si el movimiento es en el día y es fisica si es valido
            If dFisico = det.fecha And esFisico() Then
            Else
                If dFisico >= det.fecha Then
                    msg.Add("No se puede hacer la operación. Existe un fisico posterior para el plu(" & det.plu & ")")
                End If
            End If
        End If

        ' Only entry lines are tested for stock, since lowering an entry is what can take stock
        ' below zero.
        If det.movimiento = "E" Then
            If cnx.glb.activarexistencias Then
                Dim nCantimov As Double
                If det.id = 0 Then
                    nCantimov = cnx.executeScalar("select cantidad from detmov where " & det.getdocumento)
                Else
                    nCantimov = cnx.executeScalar("select cantidad from detmov where id=" & det.id)
                End If

                nExistencia = cnx.getExistencia(det.tienda, det.plu, cnx.fecha, False)
                ' Stock after the change is current stock minus the saved quantity plus the new
                ' one, and only reductions are refused. Stock 3, saved entry 10 and new quantity 5
                ' give 3 - 10 + 5 = -2 with 10 > 5, so it is refused.
                If nExistencia - nCantimov + det.cantidad < 0 And nCantimov > det.cantidad Then
                    msg.Add("No se puede hacer la operación en el PLU(" & det.plu & ") porque generaría una existencia negativa")
                End If

            End If
        End If


        If msg.Texto <> "" Then
            msg.Texto = "Errores:" & vbCrLf & msg.Texto
            MsgBox(msg.Texto, MsgBoxStyle.Critical)
        Else
            bRes = True
        End If
        Return bRes
    End Function
    ''' <summary>
    ''' Sends a stock-arrival notice by mail with the sender and message template stored for the
    ''' cash register's store. Without those parameters it shows a message and sends nothing.
    ''' </summary>
    Private Sub nohayAvisar(ByVal sDestinatario As String, ByVal sDestinatarioCorreo As String, ByVal sAsunto As String, ByVal sPLU As String)
        Dim r As New clsDataTable, sMensaje As String
        cnx.abrir(r, "select * from parametros_nohay where tienda=" & cnx.caj.tienda, False, True)
        If r.eof Then
            MsgBox("No existen parámetros para esta tienda en nohay_parametros", MsgBoxStyle.Critical)
            Exit Sub
        End If
        Dim sEmisorNombre As String = "" & r("emisornombre")
        Dim sEmisorCorreo As String = "" & r("emisorcorreo")
        ' The template's [producto] marker is replaced below by the product's long description
        ' before sending.
        sMensaje = "" & r("aviso")

        'reemplazos
        sMensaje = Replace(sMensaje, "[producto]", cnx.executeString("select desclarga from maeplu where plu=" & mb.texto(sPLU)))

        mb.correoEnviar(sEmisorNombre, sEmisorCorreo, sDestinatario, sDestinatarioCorreo, sAsunto, sMensaje)

    End Sub
    ''' <summary>
    ''' Builds an HTML table of each store's non-zero stock for sPLU, ordered by store. The row for
    ''' iTienda shows its stock minus nCantidad, the stock left after the current line: 10 on hand
    ''' and a line of 3 shows 7. With no rows it returns a single line of text instead of a table.
    ''' </summary>
    Public Function existenciasTiendas(ByVal sPLU As String, ByVal iTienda As Integer, ByVal nCantidad As Double) As String
        Dim sRes As String, r As New clsDataTable, r2 As New clsDataTable
        Dim sMsg As New clsString
        Dim bRes As Boolean

        ' On a remote branch the rows go through a table named after the user, filled with the
        ' other stores and then this store; whenever a step there returns False the direct query
        ' used in the other branches is run instead.
        If cnx.esSucursalRemota = True Then
            If cnx.bodegaCrearTabla("select maetie.tienda,maetie.descripcion,existencia from existencias_tienda inner join maetie using(tienda) where existencia<>0 and plu=" & mb.texto(sPLU) & " and tienda<>" & iTienda, "tmp_exi_tda" & cnx.usr.codigo) = True Then
                If cnx.executeNonQuery("insert into tmp_exi_tda" & cnx.usr.codigo & " select maetie.tienda,maetie.descripcion,existencia from existencias_tienda inner join maetie using(tienda) where existencia<>0 and plu=" & mb.texto(sPLU) & " and tienda=" & iTienda) = True Then
                    bRes = cnx.abr(r, "select maetie.tienda,maetie.descripcion,existencia from tmp_exi_tda" & cnx.usr.codigo & " inner join maetie using(tienda) where existencia<>0 order by tienda")
                    If bRes = False Then
                        cnx.abrir(r, "select maetie.tienda,maetie.descripcion,existencia from existencias_tienda inner join maetie using(tienda) where existencia<>0 and plu=" & mb.texto(sPLU) & " order by tienda", False, True)
                    End If
                Else
                    cnx.abrir(r, "select maetie.tienda,maetie.descripcion,existencia from existencias_tienda inner join maetie using(tienda) where existencia<>0 and plu=" & mb.texto(sPLU) & " order by tienda", False, True)
                End If

            Else
                cnx.abrir(r, "select maetie.tienda,maetie.descripcion,existencia from existencias_tienda inner join maetie using(tienda) where existencia<>0 and plu=" & mb.texto(sPLU) & " order by tienda", False, True)
            End If
        Else
            cnx.abrir(r, "select maetie.tienda,maetie.descripcion,existencia from existencias_tienda inner join maetie using(tienda) where existencia<>0 and plu=" & mb.texto(sPLU) & " order by tienda", False, True)
        End If


        sMsg.Clear()
        If r.eof Then
            sMsg.linea(mb.htmlFont("No hay existencia en tiendas/bodegas", "Courier New", "1", "black"))
            sRes = sMsg.Texto
            r = Nothing
            r2 = Nothing
            Return sRes
        End If

        sMsg.linea(mb.htmlCelda("Existencia", "Courier New", "1", "100", True, "black", "right", ""))
        sMsg.linea(mb.htmlCelda("Tienda/Bodega", "Courier New", "1", "200", True, "black", "", ""))

        While r.eof = False
            If r("Tienda") = iTienda Then
                sMsg.linea("<tr>")
                sMsg.linea(mb.htmlCelda(Format(r("Existencia") - nCantidad, cnx.glb.mascaracantidad), "Courier New", "1", "100", False, "black", "right", ""))
                sMsg.linea(mb.htmlCelda(r("descripcion"), "Courier New", "1", "200", False, "black", "", ""))
                sMsg.linea("</tr>")
            Else
                sMsg.linea("<tr>")
                sMsg.linea(mb.htmlCelda(Format(r("Existencia"), cnx.glb.mascaracantidad), "Courier New", "1", "100", False, "black", "right", ""))
                sMsg.linea(mb.htmlCelda(r("descripcion"), "Courier New", "1", "200", False, "black", "", ""))
                sMsg.linea("</tr>")
            End If

            r.moveNext()
        End While
        r = Nothing
        r2 = Nothing
        Return mb.htmlTabla(sMsg.Texto, "1")
    End Function
    ''' <summary>
    ''' Full check run by grabarDetalle before a line is saved: header, line and recipe components
    ''' first, stopping at the first failure, then the physical-count date and the stock rules.
    ''' Entries may send pending stock-arrival notices; exits of non-recipe products with stock
    ''' control on are checked against stock and log stock events.
    ''' </summary>
    Public Function Validar() As Boolean
        Dim msg As New clsString
        Dim descr As New clsString, r As New clsDataTable, nExistencia As Double, nExistMin As Double, nExistAnt As Double
        Dim bRes As Boolean = False
        msg.Clear()

        If Me.validarMaestro() = False Then Return False
        If Me.validarDetalle() = False Then Return False
        If Me.validarExplosion(det.tienda, det.plu, det.cantidad) = False Then Return False

        ' Unlike validarEliminar there is no same-day exception: any physical count on or after
        ' the line date blocks the save.
        If cnx.ultimoFisicoPLU(det.tienda, det.plu) >= det.fecha Then
            msg.Add("No se puede agregar. Existe un fisico posterior para el plu(" & det.plu & ")")
        End If
        If det.movimiento = "E" Then
            ' Notices go out only when stock after this entry is positive. Each pending request
            ' (estado 0, not annulled) for this PLU and store with an address is mailed and moved
            ' to estado 1, so it is not mailed again; this happens during validation, before the
            ' line is written.
            If cnx.getExistencia(det.tienda, det.plu, cnx.fecha, False) + (det.cantidad) > 0 Then
                cnx.abrir(r, "select * from nohay_detalle where estado=0 and anulado='N' and plu=" & mb.texto(det.plu) & " and tienda=" & det.tienda, False, True)
                While r.eof = False
                    If "" & r("avisar_al_correo") <> "" Then
                        nohayAvisar(r("avisar_a"), r("avisar_al_correo"), "Aviso de Ingreso de Mercadería", det.plu)
                        If cnx.executeNonQuery("update nohay_detalle set estado=1 where id=" & r("id")) = True Then
                        End If
                    End If
                    r.moveNext()
                End While
            End If
        Else
            ' Recipe products skip this block; their components were checked by validarExplosion
            ' above.
            If cnx.glb.activarexistencias And cnx.esFormula(det.plu) = False Then
                Dim nCantimov As Double
                If det.id = 0 Then
                    ' A new line is inserted beside any saved one, so it has taken nothing yet.
                    nCantimov = 0
                Else
                    nCantimov = cnx.executeScalar("select cantidad from detmov where id=" & det.id)
                End If

                ' Stock left after the save: current stock plus what this line took before, minus
                ' the new quantity; stock 5, saved 2 and new 4 leave 3.
                nExistencia = cnx.getExistencia(det.tienda, det.plu, cnx.fecha, False) + nCantimov - det.cantidad
                ' A minimum of 0 disables the below-minimum event.
                nExistMin = cnx.executeScalar("select existmin from maeexi where tienda=" & det.tienda & " and plu=" & mb.texto(det.plu))
                ' With the stock check off nothing is refused here; only events are logged, and
                ' consignment products log none.
                If noValidarExistencias = True Then
                    descr.Clear()

                    descr.linea("Documento...: " & det.documento & mb.htmlBR)
                    descr.linea("Tipo Docto..: " & cnx.executeString("select descripcion from maetdc where tipodoc=" & det.tipodoc) & mb.htmlBR)

                    descr.linea("Producto....: " & det.plu & " " & cnx.executeString("select desclarga from maeplu where plu=" & mb.texto(det.plu)) & mb.htmlBR)

                    descr.Texto = mb.htmlFont(descr.Texto, "Courier New", "1", "black")
                    If cnx.executeString("select consigna from maeplu where plu=" & mb.texto(det.plu)) = "S" Then
                        'no hace nada
                    Else
                        ' Events, first match only: negative stock, zero, exactly one, or below a
                        ' non-zero minimum; each carries the document description and the
                        ' per-store stock table.
                        If nExistencia < 0 Then
                            descr.linea(existenciasTiendas(det.plu, det.tienda, det.cantidad))
                            cnx.msg.evento("existencia negativa", det.tienda, det.caja, descr.Texto, cnx.usr.codigo)
                        ElseIf nExistencia = 0 Then
                            descr.linea(existenciasTiendas(det.plu, det.tienda, det.cantidad))
                            cnx.msg.evento("existencia a cero", det.tienda, det.caja, descr.Texto, cnx.usr.codigo)
                        ElseIf nExistencia = 1 Then
                            descr.linea(existenciasTiendas(det.plu, det.tienda, det.cantidad))
                            cnx.msg.evento("existencia queda uno", det.tienda, det.caja, descr.Texto, cnx.usr.codigo)
                        Else
                            If nExistencia < nExistMin And nExistMin <> 0 Then
                                descr.linea(existenciasTiendas(det.plu, det.tienda, det.cantidad))
                                cnx.msg.evento("existencia bajo el minimo", det.tienda, det.caja, descr.Texto, cnx.usr.codigo)
                            End If
                        End If
                    End If
                Else
                    ' With the check on, a positive quantity larger than stock plus what the line
                    ' took before is refused. Otherwise the same events are logged, except that
                    ' negative stock has no event of its own here.
                    If (cnx.getExistencia(det.tienda, det.plu, cnx.fecha, False) + nCantimov) < det.cantidad And det.cantidad > 0 Then
                        msg.Add("No hay existencia suficiente para esta operación")
                    Else
                        descr.Clear()


                        descr.linea("Documento...: " & det.documento & mb.htmlBR)
                        descr.linea("Tipo Docto..: " & cnx.executeString("select descripcion from maetdc where tipodoc=" & det.tipodoc) & mb.htmlBR)

                        descr.linea("Producto....: " & det.plu & " " & cnx.executeString("select desclarga from maeplu where plu=" & mb.texto(det.plu)) & mb.htmlBR)

                        descr.Texto = mb.htmlFont(descr.Texto, "Courier New", "1", "black")
                        If nExistencia = 0 Then
                            descr.linea(existenciasTiendas(det.plu, det.tienda, det.cantidad))
                            cnx.msg.evento("existencia a cero", det.tienda, det.caja, descr.Texto, cnx.usr.codigo)
                        ElseIf nExistencia = 1 Then
                            descr.linea(existenciasTiendas(det.plu, det.tienda, det.cantidad))
                            cnx.msg.evento("existencia queda uno", det.tienda, det.caja, descr.Texto, cnx.usr.codigo)
                        Else
                            If nExistencia < nExistMin And nExistMin <> 0 Then
                                descr.linea(existenciasTiendas(det.plu, det.tienda, det.cantidad))
                                cnx.msg.evento("existencia bajo el minimo", det.tienda, det.caja, descr.Texto, cnx.usr.codigo)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If msg.Texto <> "" Then
            msg.Texto = "Errores:" & vbCrLf & msg.Texto
            MsgBox(msg.Texto, MsgBoxStyle.Critical)
        Else
            bRes = True
        End If
        Return bRes
    End Function
    ''' <summary>
    ''' Has no effect and returns True.
    ''' </summary>
    Public Function ver() As Boolean
        Dim bRes As Boolean = False

        bRes = True

        Return bRes
    End Function
    ''' <summary>
    ''' Rebuilds the recipe explosions of the saved header: deletes the explosion lines and headers
    ''' stored under the plain number and under the number followed by the type, rereads the header,
    ''' explodes each saved line again and locks the document. Returns False when the header cannot
    ''' be read.
    ''' </summary>
    Public Function explosion() As Boolean
        Dim r As New clsDataTable
        Dim bRes As Boolean = False

        If Me.leerMaestro() = False Then Return False

        ' Both number forms are cleared; explosionDetalle writes under number plus type, so number
        ' 0050000012 of type 7 becomes 00500000127.
        cnx.detmovEliminar("select * from detmov where tienda=" & mae.tienda & " and tipodoc=" & cnx.getExplosionEntrada & " and documento=" & mb.texto(mae.documento))
        cnx.detmovEliminar("select * from detmov where tienda=" & mae.tienda & " and tipodoc=" & cnx.getExplosionEntrada & " and documento=" & mb.texto(mae.documento & mae.tipodoc))

        cnx.detmovEliminar("select * from detmov where tienda=" & mae.tienda & " and tipodoc=" & cnx.getExplosionSalida & " and documento=" & mb.texto(mae.documento))
        cnx.detmovEliminar("select * from detmov where tienda=" & mae.tienda & " and tipodoc=" & cnx.getExplosionSalida & " and documento=" & mb.texto(mae.documento & mae.tipodoc))

        cnx.maeDocEliminar(mae.tienda, cnx.getExplosionEntrada, mae.documento)
        cnx.maeDocEliminar(mae.tienda, cnx.getExplosionEntrada, mae.documento & mae.tipodoc)
        cnx.maeDocEliminar(mae.tienda, cnx.getExplosionSalida, mae.documento)
        cnx.maeDocEliminar(mae.tienda, cnx.getExplosionSalida, mae.documento & mae.tipodoc)

        ' The header is read again after the deletes, and eof then means the document is not on
        ' file.
        Me.leerMaestro()
        If mae.eof Then
            MsgBox("Documento no existe", MsgBoxStyle.Critical)
            Return False
        End If

        ' det is reloaded by id for each saved line, so it holds the last line when the loop ends;
        ' explosionDetalle's result is ignored here.
        cnx.abrir(r, "select id from detmov where " & mae.getPRIMARY, False, True)
        While r.eof = False
            det.id = r("id")
            det.leer()
            If det.eof = False Then
                explosionDetalle(mae, det)
            End If
            r.moveNext()
        End While

        ' The document is locked whatever the explosions returned.
        bloquear(True)

        bRes = True
        Return bRes
    End Function
    ''' <summary>
    ''' Writes the explosion of one recipe line: in the entry-explosion document, a line for the
    ''' recipe product with the opposite movement; in the exit-explosion document, one line per
    ''' component with the source movement, then the same for each component that is itself a
    ''' recipe. Both documents are numbered as the source number followed by its type. Non-recipe
    ''' lines return True at once; a lot dialog ending without Ok returns False before anything is
    ''' written.
    ''' </summary>
    Private Function explosionDetalle(ByVal maeORI As clsMaeDoc, ByVal detORI As clsDetMov) As Boolean
        Dim maeExp As New clsMaeDoc(cnx), detExp As New clsDetMov(cnx), maeProd As New clsMaeDoc(cnx), detProd As New clsDetMov(cnx)
        Dim bTrazabilidad As Boolean

        Dim r As New clsDataTable, r3 As New clsDataTable

        Dim bRes As Boolean = False
        If cnx.esFormula(detORI.plu) = False Then Return True

        Dim nFactorFormula As Double = cnx.factorFormula(detORI.plu)

        ' Lots are asked for when at least one component is traced; bTrazabilidad then also makes
        ' the component lines come from the lots chosen for this user and document instead of the
        ' formula.
        If (cnx.executeString("select count(*) from detfor inner join maeplu on detfor.envplu=maeplu.plu where detfor.plu=" & mb.texto(detORI.plu) & " and maeplu.trazabilidad='S'") = 0) = True Then
            bTrazabilidad = False
        Else
            bTrazabilidad = True
        End If
        If (cnx.executeString("select count(*) from detfor inner join maeplu on detfor.envplu=maeplu.plu where detfor.plu=" & mb.texto(detORI.plu) & " and maeplu.trazabilidad='S'") = 0) = False Then
            Dim frm As New frmLotes(cnx)

            With frm
                .tienda = maeORI.tienda
                .tipodoc = maeORI.tipodoc
                .documento = maeORI.documento
                .plu = detORI.plu
                ' The dialog is given the source quantity times the formula factor.
                .cantidad = (detORI.cantidad * nFactorFormula)
                .ShowDialog()
                If .Ok = False Then
                    .Close()
                    frm = Nothing
                    Exit Function
                End If
                .Close()
                frm = Nothing
            End With
        End If

        maeExp.tienda = maeORI.tienda
        maeExp.tipodoc = cnx.getExplosionEntrada
        maeExp.documento = maeORI.documento & maeORI.tipodoc
        ' Reading an existing header first keeps the fields not set here; the date and context
        ' fields are then copied from the source.
        If maeExp.existe = True Then
            maeExp.leer()
        End If
        maeExp.fecha = maeORI.fecha
        maeExp.caja = maeORI.caja
        maeExp.corte = maeORI.corte
        maeExp.tipo = maeORI.tipo
        maeExp.serie = maeORI.serie
        maeExp.transac = maeORI.transac
        maeExp.origen = maeORI.origen
        maeExp.destino = maeORI.destino

        detExp.tienda = maeORI.tienda
        detExp.tipodoc = maeExp.tipodoc
        detExp.documento = maeORI.documento & maeORI.tipodoc
        detExp.fecha = maeORI.fecha
        detExp.caja = maeORI.caja
        detExp.corte = maeORI.corte
        detExp.tipo = maeORI.tipo
        detExp.serie = maeORI.serie
        detExp.transac = maeORI.transac
        detExp.origen = maeORI.origen
        detExp.destino = maeORI.destino
        detExp.terminal = detORI.terminal
        detExp.pedido = detORI.pedido
        detExp.plu = detORI.plu

        ' The product line reverses the source movement, so an exit of a recipe product is offset
        ' by an entry of the same product while its components go out instead.
        detExp.movimiento = IIf(detORI.movimiento = "E", "S", "E")
        detExp.unidad = detORI.unidad
        detExp.contenido = detORI.contenido
        detExp.cantidad = detORI.cantidad
        detExp.cantidadue = detORI.cantidadue
        detExp.precio = detORI.precio
        detExp.precioue = detORI.precioue
        detExp.bloqueo = "S"
        detExp.total = detORI.total
        detExp.codtrazabilidad = detORI.codtrazabilidad
        ' These three fields link the line to its source; detmovEliminar finds and deletes
        ' exploded lines through them.
        detExp.explosion_tipodoc = detORI.tipodoc
        detExp.explosion_documento = detORI.documento
        detExp.explosion_correl = detORI.correl

        detExp.SERVER_ID = cnx.serverId

        If maeExp.existe() = False Then
            maeExp.insertar()
        Else
            maeExp.actualizar()
        End If

        ' An earlier product line for the same source correl is removed first, so saving a line
        ' again replaces its explosion instead of adding a second one.
        cnx.detmovEliminar("select * from detmov where " & detExp.getdocumento & " and explosion_correl=" & detExp.explosion_correl)
        detExp.insertar()

        ' Component rows come from formula_lote for this user, store, type, number and PLU with a
        ' non-zero lot quantity, or straight from the formula when nothing is traced.
        If bTrazabilidad = True Then
            cnx.abrir(r, "SELECT formula_lote.*,detfor.unidad,detfor.precio from formula_lote inner join detfor using(plu,envplu) WHERE formula_lote.usuario=" & cnx.usr.codigo & " and formula_lote.tienda=" & maeORI.tienda & " and formula_lote.tipodoc=" & maeORI.tipodoc & " and formula_lote.documento=" & mb.texto(maeORI.documento) & " and formula_lote.plu=" & mb.texto(detORI.plu) & " and formula_lote.lote_cantidad<>0", False, False)
        Else
            cnx.abrir(r, "SELECT * from detfor WHERE PLU = " & mb.texto(detORI.plu), False, False)
        End If


        While r.eof = False
            maeProd.tienda = maeORI.tienda
            maeProd.tipodoc = cnx.getExplosionSalida
            maeProd.documento = maeORI.documento & maeORI.tipodoc

            ' The exit-explosion header is upserted once per component row with the same fields
            ' each time.
            If maeProd.existe = True Then
                maeProd.leer()
            End If
            maeProd.fecha = maeORI.fecha
            maeProd.caja = maeORI.caja
            maeProd.corte = maeORI.corte
            maeProd.tipo = maeORI.tipo
            maeProd.serie = maeORI.serie
            maeProd.transac = maeORI.transac
            maeProd.origen = maeORI.origen
            maeProd.destino = maeORI.destino

            If maeProd.existe() = False Then
                maeProd.insertar()
            Else
                maeProd.actualizar()
            End If

            ' Content of the component's unit, passed through mb.Valor below before it is used in
            ' the quantities.
            cnx.abrir(r3, "SELECT maeuni.contenido from maeplu INNER join detuni USING(PLU) INNER join maeuni ON detuni.UNIDAD=maeuni.UNIDAD WHERE maeplu.PLU = " & mb.texto(r("ENVPLU")) & " AND detuni.UNIDAD = " & r("unidad"), False, False)

            detProd.tienda = maeORI.tienda
            detProd.tipodoc = maeProd.tipodoc
            detProd.documento = maeORI.documento & maeORI.tipodoc
            detProd.fecha = maeORI.fecha
            detProd.caja = maeORI.caja
            detProd.corte = maeORI.corte
            detProd.tipo = maeORI.tipo
            detProd.serie = maeORI.serie
            detProd.transac = maeORI.transac
            detProd.origen = maeORI.origen
            detProd.destino = maeORI.destino
            detProd.terminal = detORI.terminal
            detProd.pedido = detORI.pedido
            detProd.plu = r("ENVPLU")
            detProd.movimiento = detORI.movimiento
            detProd.unidad = r("unidad")
            detProd.contenido = mb.Valor(r3("contenido"))

            ' Traced lines take the lot code and the lot quantity as the package quantity, times
            ' content for the base quantity; precio is the formula price times content.
            If bTrazabilidad = True Then
                detProd.codtrazabilidad = "" & r("Lote")
                detProd.cantidad = (r("lote_Cantidad") * detProd.contenido)
                detProd.cantidadue = r("lote_Cantidad")
                detProd.precio = (r("precio") * detProd.contenido)
                detProd.precioue = r("precio")
            Else
                ' Untraced quantities scale the formula by the source quantity and factor: source
                ' 10, formula quantity 2, factor 4 and content 12 give cantidadue 5 and cantidad
                ' 60; precioue is the formula price over 4, and precio that over 12.
                detProd.cantidad = (detORI.cantidad * r("cantidad")) / nFactorFormula * detProd.contenido
                detProd.cantidadue = (detORI.cantidad * r("cantidad")) / nFactorFormula
                detProd.precio = ((r("precio") / nFactorFormula) / detProd.contenido)
                detProd.precioue = (r("precio") / nFactorFormula)
            End If


            detProd.bloqueo = "S"
            detProd.total = detORI.total
            detProd.explosion_tipodoc = detORI.tipodoc
            detProd.explosion_documento = detORI.documento
            detProd.explosion_correl = detORI.correl
            ' This removes the earlier component line for the same source correl before the new
            ' one is inserted. Each component line takes its own correl, so the lines exploded
            ' from it are not taken for another component's.
            cnx.detmovEliminar("select * from detmov where " & detProd.getdocumento & " and explosion_correl=" & detProd.explosion_correl)
            detProd.correl = 0
            detProd.insertar()

            ' The recursion passes the exit-explosion header, so a nested recipe's documents are
            ' numbered as this exit document's number followed by the exit type.
            Me.explosionDetalle(maeProd, detProd)
            r.moveNext()
        End While

        bRes = True
        Return bRes
    End Function

    ''' <summary>
    ''' Posts a point-of-sale transaction as inventory exits: finds it in hmaetra by the header's
    ''' store, register, type, series and transaction, upserts a header numbered by makeDocumento,
    ''' removes earlier lines of that number and writes one exit line per sold product that uses
    ''' inventory. Returns False when the transaction is not found.
    ''' </summary>
    Public Function aplicarPOS() As Boolean
        Dim r As New clsDataTable, rt As New clsDataTable, bRes As Boolean = False

        Dim nBodega As Double, nPrecio As Double
        Dim nTipoPOS As Double = 3

        Dim mov As New clsDetMov(cnx)

        cnx.abrir(rt, "SELECT * from hmaetra WHERE TIENDA=" & mae.tienda & " and caja=" & mae.caja & " and tipo=" & mae.tipo & " and serie=" & mb.texto(mae.serie) & " and transac=" & mae.transac, False, True)
        If rt.eof Then
            MsgBox("No se encontró documento en hmaetra" & vbCrLf & rt.source, vbCritical)
            Exit Function
        End If
        Dim maePos As New clsMaeDoc(cnx)
        maePos.tienda = mae.tienda
        maePos.tipodoc = mae.tipodoc
        ' Register 2, type 1, series A and transaction 345 give the number 2-1-A-345.
        maePos.documento = makeDocumento(rt("Caja"), rt("tipo"), "" & rt("Serie"), rt("Transac"))
        maePos.fecha = mae.fecha
        maePos.caja = mae.caja
        maePos.corte = mae.corte
        maePos.tipo = mae.tipo
        maePos.serie = mae.serie
        maePos.transac = mae.transac
        maePos.liquidacion_numero = mae.liquidacion_numero
        maePos.origen = mae.origen
        maePos.destino = mae.destino
        If maePos.existe Then
            maePos.actualizar()
        Else
            maePos.insertar()
        End If

        ' Products whose usainventario is 'N' are left out.
        cnx.abrir(r, "SELECT hdettra.* from hdettra inner join maeplu using(plu) WHERE maeplu.usainventario<>'N' and tienda=" & rt("Tienda") & " and CORTE = " & rt("corte") & " AND CAJA = " & rt("Caja") & " AND TIPO = " & rt("tipo") & " and serie=" & mb.texto(rt("Serie")) & " AND TRANSAC = " & rt("Transac"), False, False)

        ' The first line's warehouse is used to clear earlier lines there as well; a zero
        ' warehouse falls back to the line's store.
        If r.eof = False Then
            nBodega = r("Bodega")
            If nBodega = Nothing Then nBodega = r("Tienda")
        End If

        ' Earlier lines of this number under the type in nTipoPOS, in the store and in that
        ' warehouse, and explosion lines under the number in the store, are deleted so running
        ' this again replaces them instead of doubling them.
        cnx.detmovEliminar("select * from detmov where tienda=" & rt("Tienda") & " and tipodoc=" & nTipoPOS & " and documento=" & mb.texto(makeDocumento(rt("Caja"), rt("tipo"), "" & rt("Serie"), rt("Transac"))))
        cnx.detmovEliminar("select * from detmov where tienda=" & nBodega & " and tipodoc=" & nTipoPOS & " and documento=" & mb.texto(makeDocumento(rt("Caja"), rt("tipo"), "" & rt("Serie"), rt("Transac"))))

        cnx.detmovEliminar("select * from detmov where tienda=" & rt("Tienda") & " and tipodoc=" & cnx.getExplosionEntrada() & " and documento=" & mb.texto(makeDocumento(rt("Caja"), rt("tipo"), "" & rt("Serie"), rt("Transac"))))
        cnx.detmovEliminar("select * from detmov where tienda=" & rt("Tienda") & " and tipodoc=" & cnx.getExplosionSalida() & " and documento=" & mb.texto(makeDocumento(rt("Caja"), rt("tipo"), "" & rt("Serie"), rt("Transac"))))

        While r.eof = False
            nBodega = r("Bodega")
            If nBodega = Nothing Then nBodega = r("Tienda")

            ' Package price is the line total less the global discount, over the quantity, and 0
            ' for a zero quantity; total 100, discount 10 and quantity 3 give 30.
            If r("cantidad") = 0 Then
                nPrecio = 0
            Else
                nPrecio = (r("Total") - r("Descuento_Global")) / r("cantidad")
            End If

            mov.tienda = nBodega
            mov.tipodoc = maePos.tipodoc
            mov.documento = maePos.documento
            mov.fecha = maePos.fecha
            mov.movimiento = "S"
            mov.plu = r("PLU")
            ' A POS quantity of 2 with content 12 is posted as 24 in cantidad.
            mov.cantidad = (r("cantidad") * r("contenido"))
            mov.cantidadue = r("cantidad")
            mov.contenido = r("contenido")
            mov.precioue = nPrecio
            ' Base price is the package price over content, so 30 with content 12 gives 2.5.
            mov.precio = nPrecio / r("contenido")
            mov.total = r("Total")
            mov.terminal = r("terminal")
            mov.pedido = r("pedido")
            mov.unidad = r("unidad")
            mov.insertar()

            r.moveNext()
        End While
        bRes = True
        Return bRes
    End Function

    ''' <summary>
    ''' A missing or empty series is left out: register 2, type 1 and transaction 345 give 2-1-345.
    ''' </summary>
    Public Function makeDocumento(ByVal nCaja As Double, ByVal nTipo As Double, ByVal sSerie As String, ByVal nNumero As Double) As String
        If ("" & sSerie) = "" Then
            Return nCaja & "-" & nTipo & "-" & nNumero
        Else
            Return nCaja & "-" & nTipo & "-" & sSerie & "-" & nNumero
        End If
    End Function
    ''' <summary>
    ''' Chooses the unit for a PLU and returns it, or 0 after a message when the product is missing,
    ''' no unit can be set or the unit has no prices. With usacajasyunidades the base unit is used;
    ''' otherwise the product's unidad_fisico, or, when that is 0, a unit picked by the user, where
    ''' cancelling returns 0 without a message.
    ''' </summary>
    Public Function getUnidad(ByVal sPLU As String) As Integer
        Dim nRes As Integer = 0
        Dim nTmp As Integer
        If PLU(sPLU) = False Then
            MsgBox("No se encontró el producto en el maestro de productos", MsgBoxStyle.Critical)
            Return nRes
        End If
        If cnx.glb.usacajasyunidades Then
            nTmp = cnx.getUnidadBase(sPLU)
        Else
            If PLU.adoMaePlu.valor("unidad_fisico") = 0 Then
                nTmp = cnx.getCombo("Ingrese la presentación PLU(" & sPLU & ")", "Seleccionar Presentación", "SELECT MAEUNI.UNIDAD,MAEUNI.descripcion AS DESCRIPCION from maeuni INNER join detuni USING(UNIDAD) WHERE detuni.PLU = " & mb.texto(sPLU), "PRESENTACION", "N")
                If nTmp = 0 Then Return 0
            Else
                nTmp = PLU.adoMaePlu.valor("unidad_fisico")
            End If
        End If

        If nTmp = 0 Then
            MsgBox("Unidad no se pudo asignar", MsgBoxStyle.Critical)
            Return nRes
        End If

        If PLU.getPrecios(sPLU, nTmp) = False Then
            MsgBox("No se encontró la unidad de medida asignada al producto", vbCritical)
            Return nRes
        End If
        nRes = nTmp
        Return nRes
    End Function
    ''' <summary>
    ''' Deletes the current line after validarEliminar allows it. With id 0 every row matching the
    ''' line's key clause is passed to cnx.detmovEliminar; otherwise only the row with that id.
    ''' </summary>
    Public Function eliminarDetalle() As Boolean
        Dim bRes As Boolean = False

        If validarEliminar() = False Then Return False

        If det.id = 0 Then
            cnx.detmovEliminar("select * from detmov where " & det.getdocumento)
        Else

            cnx.detmovEliminar("select * from detmov where " & det.getdocumento & " and id=" & det.id)
        End If

        bRes = True
        Return bRes
    End Function
    ''' <summary>
    ''' Id of a line matching det's key clause, as returned by cnx.executeScalar.
    ''' </summary>
    Public Function getid() As Long
        Return cnx.executeScalar("select id from detmov where " & det.getdocumento)
    End Function
    ''' <summary>
    ''' True when the document type's movement has esfisico set to "S", that is, the document is a
    ''' physical count.
    ''' </summary>
    Public Function esFisico() As Boolean
        If cnx.executeString("select esfisico from maetdc inner join maemov using(movimiento) where tipodoc=" & mae.tipodoc) = "S" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Locks (True) or unlocks (False) the header and all its lines in the database. Locking has no
    ''' checks. Unlocking needs the header loaded, passing date checks and either permission or an
    ''' authorization, and it logs an unlock event.
    ''' </summary>
    Public Function bloquear(ByVal bBloqueo As Boolean) As Boolean
        Dim rUsr As New clsDataTable, bRes As Boolean = False
        Dim rDet As New clsDataTable, sDescr As New clsString, dTmp As Date


        If bBloqueo = True Then
            If cnx.executeNonQuery("update maedoc SET BLOQUEO = 'S' WHERE TIENDA = " & mae.tienda & " AND TIPODOC = " & mae.tipodoc & " AND DOCUMENTO = " & mb.texto(mae.documento)) = True Then
            End If
            If cnx.executeNonQuery("update detmov SET BLOQUEO = 'S' WHERE TIENDA = " & mae.tienda & " AND TIPODOC = " & mae.tipodoc & " AND DOCUMENTO = " & mb.texto(mae.documento)) = True Then
            End If
        Else
            If mae.eof = True Then
                MsgBox("Documento " & mae.tienda & "-" & mae.tipodoc & "-" & mae.documento & ", no existe", MsgBoxStyle.Critical)
                Return False
            End If
            'revisar si es un fisico que se está desbloqueando
            If esFisico() Then
                ' A physical-count document that is the latest count for its date skips
                ' revisarFechas, which would reject it because its date is not after the last
                ' count; other documents go through revisarFechas.
                dTmp = cnx.getUltimoFisico(mae.tienda, mae.fecha)
                If mae.fecha = dTmp Then
                Else
                    If revisarFechas(mae.tienda, mae.fecha, mae.fecha) = False Then
                        Return False
                    End If
                End If
            Else
                If revisarFechas(mae.tienda, mae.fecha, mae.fecha) = False Then
                    Return False
                End If
            End If

            'revisando si el usuario puede masterizar
            cnx.abrir(rDet, "SELECT * from dettdc WHERE TIPODOC = " & mae.tipodoc & " AND USUARIO = " & cnx.usr.codigo, False, False)
            ' The user may unlock when dettdc has a row for this type and user with a non-zero
            ' Desbloquear, or when the user's tipo is 3; the outcome is written to
            ' cnx.usr.modBloqueo.
            If rDet.eof Then
                cnx.usr.modBloqueo = False
            Else
                If mb.Valor(rDet("Desbloquear")) = 0 Then
                    cnx.usr.modBloqueo = False
                Else
                    cnx.usr.modBloqueo = True
                End If
            End If
            If cnx.usr.tipo = 3 Then
                cnx.usr.modBloqueo = True
            End If
            ' Without that permission, cnx.autorizarBloqueo must succeed or nothing is unlocked.
            If cnx.usr.modBloqueo = False Then
                If cnx.autorizarBloqueo() = False Then
                    Return False
                End If

            End If
            If cnx.executeNonQuery("update maedoc SET BLOQUEO = 'N' WHERE TIENDA = " & mae.tienda & " AND TIPODOC = " & mae.tipodoc & " AND DOCUMENTO = " & mb.texto(mae.documento)) = True Then
            End If
            If cnx.executeNonQuery("update detmov SET BLOQUEO = 'N' WHERE TIENDA = " & mae.tienda & " AND TIPODOC = " & mae.tipodoc & " AND DOCUMENTO = " & mb.texto(mae.documento)) = True Then
            End If
            sDescr.Clear()

            sDescr.linea("Documento...: " & mae.documento & mb.htmlBR)
            sDescr.linea("Tipo Docto..: " & cnx.executeString("select descripcion from maetdc where tipodoc=" & mae.tipodoc) & mb.htmlBR)
            sDescr.linea("Fecha.......: " & Format(CDate(mae.fecha), "dd/MM/yyyy") & mb.htmlBR)

            sDescr.Texto = mb.htmlFont(sDescr.Texto, "Courier New", "1", "black")

            ' The event records number, type description and date, with register 0.
            cnx.msg.evento("desbloqueo de documento", mae.tienda, 0, sDescr.Texto, cnx.usr.codigo)
        End If
        bRes = True
        Return bRes
    End Function
    ''' <summary>
    ''' Checks each day from dIni to dFin inclusive and returns False at the first day that is after
    ''' the server date, has a date block in maeblq, is on or before the store's last physical
    ''' count, or is before its last closing. When dIni is after dFin no day is checked and it
    ''' returns True.
    ''' </summary>
    Public Function revisarFechas(ByVal nTienda As Double, ByVal dIni As Date, ByVal dFin As Date) As Boolean
        Dim r As New clsDataTable
        Dim dDia As Date, bRes As Boolean = False
        dDia = dIni
        While dDia <= dFin
            If dDia > cnx.fecha Then
                MsgBox("La fecha que desea operar (" & Format(dDia, "dd/MM/yyyy") & "), es mayor a la fecha del sistema(" & Format(cnx.fecha, "dd/MM/yyyy") & ")", MsgBoxStyle.Critical)
                Exit Function
            End If
            cnx.abrir(r, "SELECT * from maeblq WHERE FECHA = " & mb.fecha(dDia) & " AND TIENDA = " & nTienda, False, False)

            If r.eof = False Then
                MsgBox("Existe un bloqueo por fecha (" & Format(dDia, "dd/MM/yyyy") & "). No se puede operar este documento", MsgBoxStyle.Critical)
                Exit Function
            End If

            ' This query sees any block on or after the day; a block on the day itself was already
            ' refused above, so a hit here is a later block and only a notice.
            cnx.abrir(r, "SELECT * from maeblq WHERE FECHA >= " & mb.fecha(dDia) & " AND TIENDA = " & nTienda, False, False)

            If r.eof = False Then
                MsgBox("ADVERTENCIA: Existe un bloqueo por fecha (" & Format(r("fecha"), "dd/MM/yyyy") & ") que es mayor a la fecha del documento (" & Format(dDia, "dd/MM/yyyy") & ").", MsgBoxStyle.Information)
            End If

            If dDia <= cnx.getUltimoFisico(nTienda, dDia) Then
                MsgBox("Fecha del documento (" & dDia & ") es menor o igual a la del último fisico (" & cnx.getUltimoFisico(nTienda, dDia) & ") de la tienda " & nTienda, MsgBoxStyle.Critical)
                Exit Function
            End If

            If dDia < cnx.getUltimoCierre(nTienda, dDia) Then
                MsgBox("Fecha del documento (" & dDia & ") es menor a la del último cierre de bodega de la tienda " & nTienda, MsgBoxStyle.Critical)
                Exit Function
            End If

            dDia = DateAdd(DateInterval.Day, 1, dDia)
        End While
        bRes = True
        Return bRes
    End Function
    ''' <summary>
    ''' Deletes the whole document with its explosions and, when the store has a consignment
    ''' warehouse, its consignment transfer lines, then logs the deletion. It refuses when the
    ''' header is missing, when it is locked, when a physical count on or after its date exists and
    ''' the document is not itself a count, or when the user answers No.
    ''' </summary>
    Public Function eliminar(Optional ByVal bPreguntar = True, Optional ByVal bForzar = False) As Boolean
        Dim msg As New clsString
        Dim bRes As Boolean = False, nTipoConsignacion As Integer


        If mae.existe = False Then
            MsgBox("Documento no existe", vbCritical)
            Return bRes
        End If
        ' bForzar skips only the lock test.
        If bForzar Then
        Else
            If mae.bloqueo = "S" Then
                MsgBox("Documento bloqueado no se puede modificar", MsgBoxStyle.Critical)
                Exit Function
            End If
        End If

        ' A blank or zero date skips the physical-count test.
        If mae.fecha = "" Or mae.fecha = "0000-00-00" Then
            'no revisa fisico si la tabla todavía no está en memoria
        Else
            If cnx.getUltimoFisico(mae.tienda, mae.fecha) >= mae.fecha And esFisico() = False Then
                MsgBox("No se puede eliminar. Existe un fisico posterior", vbCritical)
                Return bRes
            End If
        End If

        If bPreguntar Then
            ' The question defaults to No.
            If MsgBox("¿Desea realmente eliminar el documento y sus explosiones?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.No Then
                Return bRes
            End If
        End If

        Dim nBodega As Double = cnx.consignacionBodega(mae.tienda)

        ' The transfer type is the one marked consignacion_traslado, or 4 when no type is marked;
        ' consignacion uses the same rule.
        nTipoConsignacion = cnx.executeScalar("select tipodoc from maetdc where consignacion_traslado='S'")
        If nTipoConsignacion = 0 Then nTipoConsignacion = 4

        ' Consignment and warehouse-side explosion lines go through cnx.detmovEliminar under the
        ' plain number, while the warehouse rows under number plus type are removed with plain
        ' DELETE statements.
        If nBodega <> 0 Then
            cnx.detmovEliminar("select * from detmov where tienda=" & mae.tienda & " and tipodoc=" & nTipoConsignacion & " and documento=" & mb.texto(mae.documento))
            cnx.detmovEliminar("select * from detmov where tienda=" & nBodega & " and tipodoc=" & nTipoConsignacion & " and documento=" & mb.texto(mae.documento))

            cnx.detmovEliminar("select * from detmov where tienda=" & nBodega & " and tipodoc=" & cnx.getExplosionEntrada() & " and documento=" & mb.texto(mae.documento))
            cnx.detmovEliminar("select * from detmov where tienda=" & nBodega & " and tipodoc=" & cnx.getExplosionSalida() & " and documento=" & mb.texto(mae.documento))

            If cnx.executeNonQuery("delete from detmov where tienda=" & nBodega & " and tipodoc=" & nTipoConsignacion & " and documento=" & mb.texto(mae.documento & mae.tipodoc)) = True Then
            End If
            If cnx.executeNonQuery("delete from detmov where tienda=" & nBodega & " and tipodoc=" & cnx.getExplosionEntrada() & " and documento=" & mb.texto(mae.documento & mae.tipodoc)) = True Then
            End If
            If cnx.executeNonQuery("delete from detmov where tienda=" & nBodega & " and tipodoc=" & cnx.getExplosionSalida() & " and documento=" & mb.texto(mae.documento & mae.tipodoc)) = True Then
            End If
        End If

        ' The document's own lines go first, then its header, then the explosion lines and headers
        ' under number plus type.
        cnx.detmovEliminar("SELECT * from detmov WHERE TIENDA = " & mae.tienda & " AND TIPODOC = " & mae.tipodoc & " AND DOCUMENTO = " & mb.texto(mae.documento))
        If cnx.executeNonQuery("delete from maedoc where " & mae.getPRIMARY) = True Then
        End If

        cnx.detmovEliminar("select * from detmov where tienda=" & mae.tienda & " and tipodoc=" & cnx.getExplosionEntrada & " and documento=" & mb.texto(mae.documento & mae.tipodoc))
        cnx.detmovEliminar("select * from detmov where tienda=" & mae.tienda & " and tipodoc=" & cnx.getExplosionSalida & " and documento=" & mb.texto(mae.documento & mae.tipodoc))
        cnx.maeDocEliminar(mae.tienda, cnx.getExplosionEntrada, mae.documento & mae.tipodoc)
        cnx.maeDocEliminar(mae.tienda, cnx.getExplosionSalida, mae.documento & mae.tipodoc)

        msg.Clear()

        msg.linea("Documento...: " & mae.documento & mb.htmlBR)
        msg.linea("Tipo Docto..: " & cnx.executeString("select descripcion from maetdc where tipodoc=" & mae.tipodoc) & mb.htmlBR)
        msg.linea("Fecha.......: " & Format(CDate(mae.fecha), "dd/MM/yyyy") & mb.htmlBR)

        msg.Texto = mb.htmlFont(msg.Texto, "Courier New", "1", "black")

        cnx.msg.evento("eliminar documento", mae.tienda, 0, msg.Texto, cnx.usr.codigo)

        bRes = True
        Return bRes
    End Function
    Public Function getTotal() As Double
        Return cnx.executeScalar("select sum(total) from detmov where " & mae.getPRIMARY)
    End Function
    Public Function getCantidad() As Double
        Return cnx.executeScalar("select sum(cantidad) from detmov where " & mae.getPRIMARY)
    End Function
    ''' <summary>
    ''' Prints the document with the matching report format and marks the header as printed. A
    ''' document already printed needs tipo 3, the reprint permission or a reprint login. Traslado
    ''' types use Traslado&lt;tipodoc&gt;.rpt, else Traslado.rpt; other types use
    ''' Documento&lt;tipodoc&gt;.rpt, else Documento.rpt, so type 7 tries Documento7.rpt first.
    ''' </summary>
    Public Function imprimir() As Boolean
        Dim bRes As Boolean = False, sArchivo As String
        Dim rep As clsReporte, sBaseFile As String, bTraslado As Boolean

        ' Returns False with no number or no header on file; a refused login, a missing format or
        ' a failed print also end without marking the header.
        If mae.documento = "" Then Return False
        If mae.eof Then Me.leerMaestro()
        If mae.eof Then Return False


        If fueImpreso() = True Then
            If cnx.usr.tipo = 3 Then
            ElseIf cnx.usr.inventario.reimprime <> 0 Then
            Else
                Dim usr As New clsUsuario(cnx)
                If usr.login(clsUsuario.sistema.reimprime) = False Then
                    Exit Function
                End If
            End If
        End If

        If LCase(cnx.apl.pcHostName) = "vboxdesarrollo" Then cnx.glb.dirrep = "Z:\mb\reportes\empresa\"

        bTraslado = cnx.executeString("select traslado from maetdc inner join maemov using(movimiento) where maetdc.tipodoc=" & mae.tipodoc) = "S"
        If bTraslado = True Then
            If mb.File(cnx.glb.dirrep & "Formatos\Traslado" & mae.tipodoc & ".rpt", False) Then
                sBaseFile = "Traslado" & mae.tipodoc
            Else
                If mb.File(cnx.glb.dirrep & "Formatos\Traslado.rpt", False) Then
                    sBaseFile = "Traslado"
                Else
                    MsgBox("No se encontró el formato de reporte:" & vbCrLf & cnx.glb.dirrep & "Formatos\Traslado" & mae.tipodoc & ".rpt", MsgBoxStyle.Critical)
                    Exit Function
                End If
            End If
        Else
            If mb.File(cnx.glb.dirrep & "Formatos\Documento" & mae.tipodoc & ".rpt", False) Then
                sBaseFile = "Documento" & mae.tipodoc
            Else
                If mb.File(cnx.glb.dirrep & "Formatos\Documento.rpt", False) Then
                    sBaseFile = "Documento"
                Else
                    MsgBox("No se encontró el formato de reporte:" & vbCrLf & cnx.glb.dirrep & "Formatos\Documento" & mae.tipodoc & ".rpt", MsgBoxStyle.Critical)
                    Exit Function
                End If
            End If
        End If

        ' Average costs for this document are set before the report is opened.
        cnx.setCostoPromedio(mae.tienda, mae.tipodoc, mae.documento, False)

        rep = New clsReporte(cnx)

        ' In slip mode no report is opened, but the header is still marked as printed.
        If cnx.slip = True Then

        Else
            If rep.impresionConFormulas(cnx.glb.dirrep & "Formatos", sBaseFile, clsReporte.enumVistaPrevia.Preguntar, "TIENDA", mae.tienda, "TIPODOC", mae.tipodoc, "DOCUMENTO", mb.texto(mae.documento)) = False Then
                Exit Function
            End If

        End If


        If cnx.executeNonQuery("update maedoc SET IMPRESION = 'S' WHERE TIENDA = " & mae.tienda & " AND TIPODOC = " & mae.tipodoc & " AND DOCUMENTO = " & mb.texto(mae.documento)) = True Then
        End If

        bRes = True
        Return bRes
    End Function

    ''' <summary>
    ''' Tells imprimir whether to ask for reprint rights: False for users with the reprint
    ''' permission, otherwise True only when the header's impresion is "S". It also inserts supplier
    ''' 0 when that row is missing.
    ''' </summary>
    Public Function fueImpreso() As Boolean
        Dim r As New clsDataTable, bRes As Boolean = True
        cnx.abrir(r, "SELECT * from maepro WHERE PROVEEDOR = 0", True, False)
        If r.eof Then
            If cnx.executeNonQuery("insert into maepro set proveedor=0,nombre='S/PROVEEDOR'") = True Then
            End If
        End If

        'valida el permiso del usuario
        If cnx.usr.inventario.reimprime <> 0 Then
            bRes = False
        Else
            'valida el campo impresion en el maedoc
            If mae.impresion = "S" Then
                Return bRes
            Else
                bRes = False
            End If
        End If
        Return bRes
    End Function
    ''' <summary>
    ''' Starts a new document of the type in mae for today's server date: checks the date, loads the
    ''' type's client flags, optionally asks for a header client, creates and saves the next number
    ''' and reads the header back. Returns False when the type is 0 or unknown, the date is refused
    ''' or the client prompt is cancelled.
    ''' </summary>
    Public Function nuevo() As Boolean
        Dim r As New clsDataTable, bRes As Boolean = False
        Dim rDet As New clsDataTable

        If mae.tipodoc = 0 Then
            Exit Function
        End If
        mae.fecha = cnx.fecha

        If revisarFechas(mae.tienda, mae.fecha, mae.fecha) = False Then Exit Function

        cnx.abrir(r, "SELECT * from maetdc WHERE TIPODOC = " & mae.tipodoc, False, False)
        If r.eof Then
            Exit Function
        End If

        pideCliente = r("pideCliente")
        usaMAECLI = r("usaMAECLI")
        clienteDetalle = r("cliente_detalle")


        ' A client for the whole document is asked for only when the type wants a client but not
        ' per line; the client is written to the header after getProximo has saved it.
        If "" & r("pideCliente") = "S" And r("cliente_detalle") = "N" Then
            cte.usaMAECLI = "" & r("usaMAECLI")
            If cte.demeCliente = False Then
                MsgBox("Cancelado por el usuario", MsgBoxStyle.OkOnly)
                Exit Function
            End If
            mae.documento = getProximo(True)

            ' Client code, name and NIT go straight to the saved header by UPDATE; mae.leer below
            ' brings them into mae.
            If cnx.executeNonQuery("update maedoc SET IDCLIENTE = " & cte.getcodigo.Comillas & ",NOMBRE = " & cte.getNombre.Comillas & ",NIT = " & cte("NIT").Comillas & " WHERE TIENDA = " & mae.tienda & " AND TIPODOC = " & mae.tipodoc & " AND DOCUMENTO = " & mb.texto(mae.documento)) = True Then
            End If

        Else
            cte.limpiarCliente()
            mae.documento = getProximo(True)
        End If

        mae.leer()

        bRes = True
        Return bRes
    End Function
    ''' <summary>
    ''' Works out the next document number from the highest stored one, following the correlativopor
    ''' setting. Numbers are ten characters: the store padded to maxtiendas digits, then the
    ''' sequence padded to the rest; with maxtiendas 3 the first number of store 5 is 0050000001.
    ''' With bCrear the number is set in mae with default fields and saved through grabarMaestro.
    ''' </summary>
    Public Function getProximo(ByVal bCrear As Boolean) As String
        Dim r As New clsDataTable, sProxDoc As String = "", nMax As Double, sTipo As String

        cnx.abrir(r, "SELECT maemov.TIPO from maetdc INNER join maemov USING(MOVIMIENTO) WHERE maetdc.TIPODOC = " & mae.tipodoc, False, False)

        sTipo = "" & r("tipo")

        ' TIPODOC or an empty setting numbers per type and store, BODEGA per store, GLOBAL across
        ' all stores with no store prefix, and BODEGAES per store and movement tipo; any other
        ' setting returns an empty string.
        If cnx.glb.correlativopor = "TIPODOC" Or cnx.glb.correlativopor = "" Then
            ' Only numbers of at least ten characters whose first maxtiendas characters are the
            ' padded store are counted; the sequence is read from the maximum past those
            ' characters and incremented.
            cnx.abrir(r, "SELECT MAX(ABS(DOCUMENTO)) AS MAX from maedoc WHERE length(documento)>=10 and TIPODOC = " & mae.tipodoc & " AND TIENDA = " & mae.tienda & " AND LEFT(DOCUMENTO," & cnx.glb.maxtiendas & ") = " & mb.texto(Format(mae.tienda, mb.repeat(cnx.glb.maxtiendas, "0"))), False, True)
            If IsDBNull(r("Max")) Or r("max") = "" Then
                sProxDoc = Format(mae.tienda, mb.repeat(cnx.glb.maxtiendas, "0")) & Format(1, mb.repeat(10 - cnx.glb.maxtiendas, "0"))
            Else
                nMax = Mid(r("Max"), cnx.glb.maxtiendas + 1)
                sProxDoc = Format(mae.tienda, mb.repeat(cnx.glb.maxtiendas, "0")) & Format(nMax + 1, mb.repeat(10 - cnx.glb.maxtiendas, "0"))
            End If
        ElseIf cnx.glb.correlativopor = "BODEGA" Then
            cnx.abrir(r, "SELECT MAX(ABS(DOCUMENTO)) AS MAX from maedoc WHERE length(documento)>=10 and TIENDA = " & mae.tienda & " AND LEFT(DOCUMENTO," & cnx.glb.maxtiendas & ") = " & mb.texto(Format(mae.tienda, mb.repeat(cnx.glb.maxtiendas, "0"))), False, False)
            If IsDBNull(r("Max")) Then
                sProxDoc = Format(mae.tienda, mb.repeat(cnx.glb.maxtiendas, "0")) & Format(1, mb.repeat(10 - cnx.glb.maxtiendas, "0"))
            Else
                nMax = Mid(r("Max"), cnx.glb.maxtiendas + 1)
                sProxDoc = Format(mae.tienda, mb.repeat(cnx.glb.maxtiendas, "0")) & Format(nMax + 1, mb.repeat(10 - cnx.glb.maxtiendas, "0"))
            End If
        ElseIf cnx.glb.correlativopor = "GLOBAL" Then
            cnx.abrir(r, "SELECT MAX(ABS(DOCUMENTO)) AS MAX from maedoc", False, False)
            If IsDBNull(r("Max")) Then
                sProxDoc = Format(1, mb.repeat(10, "0"))
            Else
                nMax = r("Max")
                sProxDoc = Format(nMax + 1, mb.repeat(10, "0"))
            End If
        ElseIf cnx.glb.correlativopor = "BODEGAES" Then
            cnx.abrir(r, "SELECT MAX(ABS(maedoc.DOCUMENTO)) AS MAX from maedoc INNER join maetdc USING(TIPODOC) INNER join maemov ON MAETDC.MOVIMIENTO=MAEMOV.MOVIMIENTO WHERE MAEMOV.TIPO = " & mb.texto(sTipo) & " AND maedoc.TIENDA = " & mae.tienda & " AND LEFT(maedoc.DOCUMENTO," & cnx.glb.maxtiendas & ") = " & mb.texto(Format(mae.tienda, mb.repeat(cnx.glb.maxtiendas, "0"))), False, False)
            If IsDBNull(r("Max")) Then
                sProxDoc = Format(mae.tienda, mb.repeat(cnx.glb.maxtiendas, "0")) & Format(1, mb.repeat(10 - cnx.glb.maxtiendas, "0"))
            Else
                nMax = Mid(r("Max"), cnx.glb.maxtiendas + 1)
                sProxDoc = Format(mae.tienda, mb.repeat(cnx.glb.maxtiendas, "0")) & Format(nMax + 1, mb.repeat(10 - cnx.glb.maxtiendas, "0"))
            End If
        End If

        ' The number is reserved by saving the header right away, with the defaults below.
        If bCrear = True Then
            mae.documento = sProxDoc
            mae.bloqueo = "N"
            mae.impresion = "N"
            mae.backup = "N"
            mae.exportado = "N"
            mae.moneda = "Q"
            mae.obs = ""
            mae.proveedor = 0
            mae.nit = ""
            Me.grabarMaestro()
        End If

        Return sProxDoc
    End Function
    ''' <summary>
    ''' Shows who created and who last changed the header, with the names looked up in maeusr.
    ''' </summary>
    Public Sub showUsuarios()
        Dim msg As New clsString
        msg.Clear()
        msg.Add("INGRESO......: " & mae.fechaing & " " & mae.horaing & " [" & mae.usuarioing & "] " & cnx.executeString("select nombre from maeusr where usuario=" & mae.usuarioing) & vbCrLf)
        msg.Add("MODIFICACION.: " & mae.fechault & " " & mae.horault & " [" & mae.usuarioult & "] " & cnx.executeString("select nombre from maeusr where usuario=" & mae.usuarioult))
        MsgBox(msg.Texto, MsgBoxStyle.Information)
    End Sub
    Public Function getCuenta() As Long
        Return cnx.executeScalar("select count(*) from detmov where tienda=" & mb.texto(mae.tienda) & " and tipodoc=" & mb.texto(mae.tipodoc) & " and documento=" & mb.texto(mae.documento))
    End Function

    ''' <summary>
    ''' Rebuilds the consignment transfer lines of the saved header: clears the earlier ones, then
    ''' for each line decides whether to write a transfer through consignacionDetalle, and finally
    ''' locks the document. Returns False when the header cannot be read or the store has no
    ''' consignment warehouse.
    ''' </summary>
    Public Function consignacion() As Boolean
        Dim r As New clsDataTable, bRes As Boolean = False
        Dim rb As New clsDataTable

        If leerMaestro() = False Then Exit Function

        bodegaConsignacion = cnx.consignacionBodega(mae.tienda)

        TipoConsignacion = cnx.executeScalar("select tipodoc from maetdc where consignacion_traslado='S'")
        If TipoConsignacion = 0 Then TipoConsignacion = 4

        ' A store without a consignment warehouse returns False before anything is deleted.
        If bodegaConsignacion = 0 Then Exit Function


        cnx.detmovEliminar("select * from detmov where tienda=" & mae.tienda & " and tipodoc=" & TipoConsignacion & " and documento=" & mb.texto(mae.documento))
        cnx.detmovEliminar("select * from detmov where tienda=" & bodegaConsignacion & " and tipodoc=" & TipoConsignacion & " and documento=" & mb.texto(mae.documento))

        ' Unless the current line's type is the explosion-exit type, earlier transfer lines are
        ' also cleared by the register, type, series and transaction keys.
        If det.tipodoc <> cnx.getExplosionSalida() Then
            cnx.detmovEliminar("select * from detmov where tienda=" & mae.tienda & " and tipodoc=" & TipoConsignacion & " and caja=" & mae.caja & " and tipo=" & mae.tipo & " and serie=" & mb.texto(mae.serie) & " and transac=" & mae.transac)
            cnx.detmovEliminar("select * from detmov where tienda=" & bodegaConsignacion & " and tipodoc=" & TipoConsignacion & " and caja=" & mae.caja & " and tipo=" & mae.tipo & " and serie=" & mb.texto(mae.serie) & " and transac=" & mae.transac)
        End If

        leerMaestro()
        If mae.eof Then
            MsgBox("Documento no existe", MsgBoxStyle.Critical)
            Return False
        End If
        mae.SERVER_ID = cnx.serverId

        cnx.abrir(r, "select id from detmov where " & mae.getPRIMARY(), False, True)
        While r.eof = False
            det.id = r("id")
            det.leer()
            If det.eof = False Then
                ' Net quantity of the PLU in this document, exits positive. When non-zero, a
                ' transfer is made if this correl also nets non-zero and the product is a
                ' consignment one. When entries and exits cancel out, as with exit 5 and entry 5,
                ' a transfer is made if the warehouse ever received the PLU or it is a consignment
                ' product.
                If cnx.executeScalar("select sum(if(movimiento='E',-cantidad,cantidad)) from detmov where tienda=" & det.tienda & " and tipodoc=" & det.tipodoc & " and documento=" & mb.texto(det.documento) & " and plu=" & mb.texto(det.plu)) <> 0 Then
                    If cnx.executeScalar("select sum(if(movimiento='E',-cantidad,cantidad)) from detmov where tienda=" & det.tienda & " and tipodoc=" & det.tipodoc & " and documento=" & mb.texto(det.documento) & " and plu=" & mb.texto(det.plu) & " and correl=" & det.correl) <> 0 Then
                        If cnx.esConsignacion(det.plu) = True Then
                            consignacionDetalle(mae, det)
                        End If
                    End If
                Else
                    If cnx.executeScalar("select count(*) from detmov where tienda=" & bodegaConsignacion & " and plu=" & mb.texto(det.plu) & " and movimiento='E'") > 0 Or cnx.esConsignacion(det.plu) = True Then
                        consignacionDetalle(mae, det)
                    End If
                End If
            End If
            r.moveNext()
        End While

        bloquear(True)

        bRes = True
        Return bRes

    End Function
    ''' <summary>
    ''' Writes the transfer for one line: in the store, a line that reverses the source movement,
    ''' and in the warehouse, a line that copies it, both with zero prices and totals. A sale of 3
    ''' in the store thus becomes an entry of 3 there and an exit of 3 from the warehouse, so the
    ''' warehouse bears the stock.
    ''' </summary>
    Private Function consignacionDetalle(ByVal maeORI As clsMaeDoc, ByVal detORI As clsDetMov) As Boolean
        Dim mae1 As New clsMaeDoc(cnx), det1 As New clsDetMov(cnx), mae2 As New clsMaeDoc(cnx), det2 As New clsDetMov(cnx)
        Dim bTrazabilidad As Boolean
        Dim nFactorFormula As Double

        Dim r As New clsDataTable

        Dim bRes As Boolean = False
        If cnx.esFormula(detORI.plu) = False Then
            nFactorFormula = cnx.factorFormula(detORI.plu)

            ' For a traced product the lot dialog must end with Ok; otherwise it returns False
            ' before anything is written.
            If (cnx.executeString("select count(*) from maeplu where plu=" & mb.texto(detORI.plu) & " and trazabilidad='S'") = 0) = True Then
                bTrazabilidad = False
            Else
                bTrazabilidad = True
            End If
            If bTrazabilidad = True Then
                Dim frm As New frmLotes(cnx)

                With frm
                    .tienda = maeORI.tienda
                    .tipodoc = maeORI.tipodoc
                    .documento = maeORI.documento
                    .plu = detORI.plu
                    .cantidad = (detORI.cantidad * nFactorFormula)
                    .ShowDialog()
                    If .Ok = False Then
                        .Close()
                        frm = Nothing
                        Exit Function
                    End If
                    .Close()
                    frm = Nothing
                End With
            End If

            mae1.tienda = maeORI.tienda
            mae1.tipodoc = TipoConsignacion
            mae1.documento = maeORI.documento
            If mae1.existe = True Then
                mae1.leer()
            End If
            mae1.fecha = maeORI.fecha
            mae1.caja = maeORI.caja
            mae1.corte = maeORI.corte
            mae1.tipo = maeORI.tipo
            mae1.serie = maeORI.serie
            mae1.transac = maeORI.transac
            ' Headers and lines on both sides record the warehouse as origin and the store as
            ' destination.
            mae1.origen = bodegaConsignacion
            mae1.destino = maeORI.tienda

            If mae1.existe() = False Then

                mae1.insertar()
            Else
                mae1.actualizar()
            End If

            det1.tienda = maeORI.tienda
            det1.tipodoc = TipoConsignacion
            det1.documento = maeORI.documento
            det1.fecha = maeORI.fecha
            det1.caja = maeORI.caja
            det1.corte = maeORI.corte
            det1.tipo = maeORI.tipo
            det1.serie = maeORI.serie
            det1.transac = maeORI.transac
            det1.origen = mae1.origen
            det1.destino = mae1.destino
            det1.terminal = detORI.terminal
            det1.pedido = detORI.pedido
            det1.plu = detORI.plu

            det1.movimiento = IIf(detORI.movimiento = "E", "S", "E")
            det1.unidad = detORI.unidad
            det1.contenido = detORI.contenido
            det1.cantidad = detORI.cantidad
            det1.cantidadue = detORI.cantidadue
            det1.precio = 0
            det1.precioue = 0
            det1.bloqueo = "S"
            det1.total = 0
            det1.SERVER_ID = cnx.serverId

            det1.codtrazabilidad = detORI.codtrazabilidad
            det1.insertar()

            mae2.tienda = bodegaConsignacion
            mae2.tipodoc = TipoConsignacion
            mae2.documento = maeORI.documento
            If mae2.existe Then
                mae2.leer()
            End If
            mae2.fecha = maeORI.fecha
            mae2.caja = maeORI.caja
            mae2.corte = maeORI.corte
            mae2.tipo = maeORI.tipo
            mae2.serie = maeORI.serie
            mae2.transac = maeORI.transac
            mae2.origen = mae1.origen
            mae2.destino = mae1.destino

            If mae2.existe() = False Then
                mae2.insertar()
            Else
                mae2.actualizar()
            End If

            det2.tienda = mae2.tienda
            det2.tipodoc = mae2.tipodoc
            det2.documento = mae2.documento
            det2.fecha = mae2.fecha
            det2.caja = maeORI.caja
            det2.corte = maeORI.corte
            det2.tipo = maeORI.tipo
            det2.serie = maeORI.serie
            det2.transac = maeORI.transac
            det2.origen = mae2.origen
            det2.destino = mae2.destino
            det2.terminal = detORI.terminal
            det2.pedido = detORI.pedido
            det2.plu = detORI.plu
            det2.movimiento = detORI.movimiento
            det2.unidad = detORI.unidad
            det2.contenido = detORI.contenido
            ' For traced products the warehouse line takes detORI.lote as its lot code; quantities
            ' are copied unchanged either way.
            If bTrazabilidad = True Then
                det2.codtrazabilidad = "" & detORI.lote
                det2.cantidad = detORI.cantidad
                det2.cantidadue = detORI.cantidadue
                det2.precio = 0
                det2.precioue = 0
            Else
                det2.cantidad = detORI.cantidad
                det2.cantidadue = detORI.cantidadue
                det2.precio = 0
                det2.precioue = 0
            End If

            det2.bloqueo = "S"
            det2.total = 0
            det2.SERVER_ID = cnx.serverId
            det2.insertar()
        Else
            ' For recipes, the components are transferred instead of the product. A warehouse-side
            ' line of a component that is itself a recipe is passed back in so that it is expanded
            ' too.
            nFactorFormula = cnx.factorFormula(detORI.plu)

            If (cnx.executeString("select count(*) from detfor inner join maeplu on detfor.envplu=maeplu.plu where detfor.plu=" & mb.texto(detORI.plu) & " and maeplu.trazabilidad='S'") = 0) = True Then
                bTrazabilidad = False
            Else
                bTrazabilidad = True
            End If
            If (cnx.executeString("select count(*) from detfor inner join maeplu on detfor.envplu=maeplu.plu where detfor.plu=" & mb.texto(detORI.plu) & " and maeplu.trazabilidad='S'") = 0) = False Then
                Dim frm As New frmLotes(cnx)

                With frm
                    .tienda = maeORI.tienda
                    .tipodoc = maeORI.tipodoc
                    .documento = maeORI.documento
                    .plu = detORI.plu
                    .cantidad = (detORI.cantidad * nFactorFormula)
                    .ShowDialog()
                    If .Ok = False Then
                        .Close()
                        frm = Nothing
                        Exit Function
                    End If
                    .Close()
                    frm = Nothing
                End With
            End If

            ' Components come from the lots chosen for this user and document, or from the formula
            ' when no component is traced.
            If bTrazabilidad = True Then
                cnx.abrir(r, "SELECT formula_lote.*,detfor.unidad,detfor.precio from formula_lote inner join detfor using(plu,envplu) WHERE formula_lote.usuario=" & cnx.usr.codigo & " and formula_lote.tienda=" & maeORI.tienda & " and formula_lote.tipodoc=" & maeORI.tipodoc & " and formula_lote.documento=" & mb.texto(maeORI.documento) & " and formula_lote.plu=" & mb.texto(detORI.plu) & " and formula_lote.lote_cantidad<>0", False, False)
            Else
                cnx.abrir(r, "SELECT * from detfor WHERE PLU = " & mb.texto(detORI.plu), False, False)
            End If


            While r.eof = False
                mae1.tienda = maeORI.tienda
                mae1.tipodoc = TipoConsignacion
                mae1.documento = maeORI.documento
                If mae1.existe = True Then
                    mae1.leer()
                End If
                mae1.fecha = maeORI.fecha
                mae1.caja = maeORI.caja
                mae1.corte = maeORI.corte
                mae1.tipo = maeORI.tipo
                mae1.serie = maeORI.serie
                mae1.transac = maeORI.transac
                mae1.origen = bodegaConsignacion
                mae1.destino = maeORI.tienda
                mae1.SERVER_ID = cnx.serverId
                If mae1.existe() = False Then

                    mae1.insertar()
                Else
                    mae1.actualizar()
                End If

                det1.tienda = maeORI.tienda
                det1.tipodoc = TipoConsignacion
                det1.documento = maeORI.documento
                det1.fecha = maeORI.fecha
                det1.caja = maeORI.caja
                det1.corte = maeORI.corte
                det1.tipo = maeORI.tipo
                det1.serie = maeORI.serie
                det1.transac = maeORI.transac
                det1.origen = mae1.origen
                det1.destino = mae1.destino
                det1.terminal = detORI.terminal
                det1.pedido = detORI.pedido
                det1.plu = r("ENVPLU")
                det1.movimiento = IIf(detORI.movimiento = "E", "S", "E")
                det1.unidad = r("unidad")
                det1.contenido = cnx.getUnidadContenido(r("unidad"))
                ' Store-side component quantities follow the formula: source 10, formula quantity
                ' 2, factor 4 and content 12 give cantidadue 5 and cantidad 60.
                det1.cantidad = (detORI.cantidad * r("cantidad")) / nFactorFormula * det1.contenido
                det1.cantidadue = (detORI.cantidad * r("cantidad")) / nFactorFormula
                det1.precio = 0
                det1.precioue = 0
                det1.bloqueo = "S"
                det1.total = 0
                det1.SERVER_ID = cnx.serverId
                det1.codtrazabilidad = detORI.codtrazabilidad

                det1.insertar()

                mae2.tienda = bodegaConsignacion
                mae2.tipodoc = TipoConsignacion
                mae2.documento = maeORI.documento
                If mae2.existe Then
                    mae2.leer()
                End If
                mae2.fecha = maeORI.fecha
                mae2.caja = maeORI.caja
                mae2.corte = maeORI.corte
                mae2.tipo = maeORI.tipo
                mae2.serie = maeORI.serie
                mae2.transac = maeORI.transac
                mae2.origen = mae1.origen
                mae2.destino = mae1.destino
                mae2.SERVER_ID = cnx.serverId
                If mae2.existe() = False Then
                    mae2.insertar()
                Else
                    mae2.actualizar()
                End If

                det2.tienda = mae2.tienda
                det2.tipodoc = mae2.tipodoc
                det2.documento = mae2.documento
                det2.fecha = mae2.fecha
                det2.caja = maeORI.caja
                det2.corte = maeORI.corte
                det2.tipo = maeORI.tipo
                det2.serie = maeORI.serie
                det2.transac = maeORI.transac
                det2.origen = mae2.origen
                det2.destino = mae2.destino
                det2.terminal = detORI.terminal
                det2.pedido = detORI.pedido
                det2.plu = r("ENVPLU")
                det2.movimiento = detORI.movimiento
                det2.unidad = r("unidad")
                det2.contenido = cnx.getUnidadContenido(r("unidad"))
                ' Traced warehouse lines take the lot code and the lot quantity, times content for
                ' the base quantity, instead of the formula quantity.
                If bTrazabilidad = True Then
                    det2.codtrazabilidad = "" & r("Lote")
                    det2.cantidad = (r("lote_Cantidad") * det2.contenido)
                    det2.cantidadue = r("lote_Cantidad")
                    det2.precio = 0
                    det2.precioue = 0
                Else
                    det2.cantidad = (detORI.cantidad * r("cantidad")) / nFactorFormula * det2.contenido
                    det2.cantidadue = (detORI.cantidad * r("cantidad")) / nFactorFormula
                    det2.precio = 0
                    det2.precioue = 0
                End If

                det2.bloqueo = "S"
                det2.total = 0
                det2.SERVER_ID = cnx.serverId
                det2.insertar()

                If cnx.esFormula(det2.plu) Then Me.consignacionDetalle(mae2, det2)
                r.moveNext()
            End While
        End If


        bRes = True
        Return bRes
    End Function

    ''' <summary>
    ''' Moves the document to a new destination store: the header and then, when they carry a
    ''' non-zero destination, the lines are moved from the current store to iNuevoDestino, and the
    ''' origin store's copy gets the new destination. Each step is skipped when the destination
    ''' already matches; the result is True.
    ''' </summary>
    Public Function destinoCambiar(ByVal iNuevoDestino As Integer) As Boolean
        Dim bRes As Boolean
        If mae.destino <> iNuevoDestino Then
            ' Any header already at the new store with the same type and number is deleted first,
            ' so moving this one there does not leave two with one key.
            If cnx.executeNonQuery("delete from maedoc where tienda=" & iNuevoDestino & " and tipodoc=" & mae.tipodoc & " and documento=" & mb.texto(mae.documento)) = True Then
            End If
            If cnx.executeNonQuery("update maedoc set tienda=" & iNuevoDestino & ",destino=" & iNuevoDestino & " where tienda=" & mae.tienda & " and tipodoc=" & mae.tipodoc & " and documento=" & mb.texto(mae.documento)) = True Then
            End If
            If cnx.executeNonQuery("update maedoc set destino=" & iNuevoDestino & " where tienda=" & mae.origen & " and tipodoc=" & mae.tipodoc & " and documento=" & mb.texto(mae.documento)) = True Then
            End If
            mae.tienda = iNuevoDestino
            mae.destino = iNuevoDestino
        End If
        ' Lines are matched by det.tienda as it stood before the update, and det is changed only
        ' afterwards.
        If det.destino <> 0 And det.destino <> iNuevoDestino Then
            If cnx.executeNonQuery("update detmov set tienda=" & iNuevoDestino & ",destino=" & iNuevoDestino & " where tienda=" & det.tienda & " and tipodoc=" & mae.tipodoc & " and documento=" & mb.texto(mae.documento)) = True Then
            End If
            If cnx.executeNonQuery("update detmov set destino=" & iNuevoDestino & " where tienda=" & mae.origen & " and tipodoc=" & mae.tipodoc & " and documento=" & mb.texto(mae.documento)) = True Then
            End If
            det.tienda = iNuevoDestino
            det.destino = iNuevoDestino
        End If
        Return True
    End Function
    ''' <summary>
    ''' The header, line, product and client helpers are all built on the connection passed in.
    ''' </summary>
    Public Sub New(ByRef con As conexion)
        cnx = con
        mae = New clsMaeDoc(cnx)
        det = New clsDetMov(cnx)
        PLU = New clsProducto(cnx)
        cte = New clsCliente(cnx)
    End Sub
    ''' <summary>
    ''' Saved quantity of the line with this id.
    ''' </summary>
    Public Function getCantidadAnterior(ByVal lID As Long) As Double
        Return cnx.executeScalar("select cantidad as anterior from detmov where id=" & lID)
    End Function
    ''' <summary>
    ''' Deletes the detmov rows chosen by a SELECT in sSQL, one by one with a progress display: each
    ''' row by its key, PLU and id, then its serial rows when the PLU uses serials, then,
    ''' recursively, the rows exploded from it in the same store. Returns True once past the guard.
    ''' </summary>
    Public Function detmovEliminar(ByVal sSQL As String) As Boolean
        Dim r As New clsDataTable, r2 As New clsDataTable, bRes As Boolean = False, registro As New clsRegistro, prg As clsProgreso, TMPser As clsSeries

        ' Text containing DELETE followed by a space, in any case, is refused, so the argument
        ' stays a query that picks rows.
        If InStr(UCase(sSQL), "DELETE ") <> 0 Then
            MsgBox("El query no debe tener delete en detmovEliminar", MsgBoxStyle.Critical)
            Return False
        End If

        cnx.abrir(r2, sSQL, False, True)

        prg = New clsProgreso

        While r2.eof = False
            prg.Progreso("Eliminando Tienda(" & r2("Tienda") & ") Tipo(" & r2("TipoDoc") & ") Documento(" & r2("Documento") & ")...", r2.absoluteposition, r2.recordCount, cnx.frmMenu)

            registro = cnx.getRegistro(r2, False, Nothing)
            If registro("MOVIMIENTO").text = "E" Then
                registro("MOVIMIENTO").text = "S"
            Else
                registro("MOVIMIENTO").text = "E"
            End If
            ' The delete matches store, type, number and PLU along with the id.
            If cnx.executeNonQuery("DELETE FROM detmov WHERE tienda=" & r2("Tienda") & " and tipodoc=" & r2("TipoDoc") & " and documento=" & mb.texto(r2("Documento")) & " and plu=" & mb.texto(r2("PLU")) & " and ID = " & r2("id")) = True Then
            End If

            TMPser = New clsSeries(cnx)

            ' Serials are deleted for the whole document and PLU with the sign of this row's
            ' movement, 1 for entries and -1 otherwise, matching how grabarDetalle stores them.
            If TMPser.usaSerie(r2("PLU")) Then
                If cnx.executeNonQuery("DELETE from detser WHERE TIENDA = " & r2("Tienda") & " AND TIPODOC = " & r2("TipoDoc") & " AND DOCUMENTO = " & mb.texto(r2("Documento")) & " AND PLU = " & mb.texto(r2("PLU")) & " AND MOVIMIENTO = " & IIf(r2("movimiento") = "E", 1, -1)) = True Then
                End If
            End If


            ' Rows whose explosion fields point at this row's type, number and correl are deleted
            ' the same way, so deleting a recipe line with correl 3 also removes its exploded
            ' lines and, through them, those of nested recipes.
            detmovEliminar("select * from detmov where tienda=" & r2("Tienda") & " and explosion_tipodoc=" & r2("TipoDoc") & " and explosion_documento=" & mb.texto(r2("Documento")) & " and explosion_correl=" & r2("correl"))


            r2.moveNext()
        End While


        r = Nothing
        r2 = Nothing
        bRes = True
        prg.clear()
        Return bRes
    End Function
    ''' <summary>
    ''' Receives a transfer into iDestino: refuses when that store already has lines of this type
    ''' and number, reads the lines other stores sent to it and saves each as an entry through
    ''' grabarDetalle, with the same PLU, quantities and correl. Returns False when already received
    ''' or not found.
    ''' </summary>
    Public Function trasladoRecibir(ByVal iDestino As Integer, ByVal iTipoDoc As Integer, ByVal sDocumento As String) As Boolean
        Dim r As New clsDataTable, bRes As Boolean = False

        If cnx.executeScalar("select count(*) from detmov where tienda=" & iDestino & " and tipodoc=" & iTipoDoc & " and documento=" & mb.texto(sDocumento)) <> 0 Then
            MsgBox("El traslado ya ha sido recibido", MsgBoxStyle.Critical)
            Return False
        End If

        ' Lines sent to iDestino are those whose destino is iDestino and whose store is another
        ' one.
        r = cnx("select tienda,tipodoc,documento,fecha,movimiento,cantidad,cantidadue,correl,plu,destino from detmov where  destino=" & iDestino & " and tienda<>" & iDestino & " and tipodoc=" & iTipoDoc & " and documento=" & mb.texto(sDocumento))
        If r.eof Then
            MsgBox("No existe el traslado", MsgBoxStyle.Critical)
            Return False
        End If
        ' Store, type, number and date come from the first row and are shared by header and lines.
        tienda = r("destino")
        tipoDoc = r("tipodoc")
        documento = r("documento")
        fecha = r("fecha")
        While r.eof = False
            det.plu = r("plu")
            det.movimiento = "E"
            det.cantidad = r("cantidad")
            det.cantidadue = r("cantidadue")
            det.correl = r("correl")
            ' Each row goes through the full Validar and save path under the key set above; its
            ' result is not checked before the next row.
            grabarDetalle()
            r.moveNext()
        End While

        bRes = True
        Return bRes
    End Function
End Class
