''' <summary>
''' Holds one row of the maedoc table as public fields and moves it between memory and the database
''' through the conexion in cnx. New stores the connection and calls limpiar, so every field starts
''' at a default. Callers then set the key fields tienda, tipodoc and documento: leer loads the
''' matching row, existe counts it, and actualizar or insertar write every field back. getString
''' builds the assignment list shared by both writes, and getPRIMARY builds the key condition used
''' by leer, existe and actualizar. eof reflects whether the last leer found a row, and Campo gives
''' string access to most fields by name or position.
''' </summary>
Public Class clsMaeDoc

    ''' <summary>
    ''' Connection behind every query in the class. getString also reads its serverId, so it must be
    ''' set before any write; New sets it.
    ''' </summary>
    Public cnx As conexion
    ''' <summary>
    ''' True after limpiar and after a leer that finds no row. False only after a leer that loads a
    ''' row.
    ''' </summary>
    Public eof As Boolean
    ''' <summary>
    ''' First of the three key fields (tienda, tipodoc, documento) that getPRIMARY turns into the
    ''' WHERE condition.
    ''' </summary>
    Public tienda As Double
    Public tipodoc As Double
    Public documento As String
    Public usuarioing As Double
    Public fechaing As String
    Public horaing As String
    Public usuarioult As Double
    Public fechault As String
    Public horault As String
    Public bloqueo As String
    Public impresion As String
    ''' <summary>
    ''' One of the six fields that leer restores after a miss, along with the three key fields,
    ''' origen and destino.
    ''' </summary>
    Public fecha As String
    Public backup As String
    Public exportado As String
    Public destino As Double
    Public backord As String
    Public obs As String
    Public proveedor As Double
    Public orden As String
    Public fpago As String
    Public cxp As String
    Public tasaeuros As Double
    Public tasadolar As Double
    Public gastospor As Double
    Public moneda As String
    Public aplicado As Double
    Public total As Double
    Public nit As String
    Public idcliente As String
    Public nombre As String
    Public caja As Double
    Public corte As Double
    Public tipo As Double
    Public transac As Double
    Public serie As String
    Public origen As Double
    Public referencia As String
    Public ordenproduccion As String
    Public consigna As String
    Public sobregiro As String
    Public combustible As Double
    Public prensa As Double
    Public rangoserie As String
    Public rangoini As Double
    Public rangofin As Double
    Public contado As Double
    Public credito As Double
    Public facserie As String
    Public facnumero As String
    Public facfecha As String
    Public ordencompra As String
    Public autorizado As String
    Public estado As String
    Public creditovisa As Double
    Public keytra As String
    Public contra As String
    Public liquidacion_numero As Double
    Public fisicototal As String
    ''' <summary>
    ''' limpiar sets this to 1, not 0, so getString replaces it with cnx.serverId only when a caller
    ''' or a loaded row leaves it at 0.
    ''' </summary>
    Public SERVER_ID As Integer
    Public recibido As String
    Public cierre_tipodoc As Double
    Public cierre_documento As String
    Public pedido As String
    Public codprove As String
    ''' <summary>
    ''' Builds the " set col=value, ..." clause shared by insertar and actualizar, which gives
    ''' MySQL's INSERT ... SET form. Every item ends with a comma except the last. A column added
    ''' after codprove needs the comma moved so the SQL stays valid.
    ''' </summary>
    Public Function getString() As String
        Dim sql As New clsString

        ' Clears the builder so the clause holds only this call's pieces. They are appended in
        ' column order and read back through Texto.
        sql.Clear()
        sql.Add(" set ")
        sql.Add("tienda=" & mb.texto(tienda) & ",")
        sql.Add("tipodoc=" & mb.texto(tipodoc) & ",")
        sql.Add("documento=" & mb.texto(documento) & ",")
        sql.Add("usuarioing=" & mb.texto(usuarioing) & ",")
        ' fechaing, fechault, fecha, fpago and facfecha go through mb.getFecha instead of
        ' mb.texto. A column moved into or out of that group must switch calls here.
        sql.Add("fechaing=" & mb.getFecha(fechaing) & ",")
        sql.Add("horaing=" & mb.texto(horaing) & ",")
        sql.Add("usuarioult=" & mb.texto(usuarioult) & ",")
        sql.Add("fechault=" & mb.getFecha(fechault) & ",")
        sql.Add("horault=" & mb.texto(horault) & ",")
        sql.Add("bloqueo=" & mb.texto(bloqueo) & ",")
        sql.Add("impresion=" & mb.texto(impresion) & ",")
        sql.Add("fecha=" & mb.getFecha(fecha) & ",")
        sql.Add("backup=" & mb.texto(backup) & ",")
        sql.Add("exportado=" & mb.texto(exportado) & ",")
        sql.Add("destino=" & mb.texto(destino) & ",")
        sql.Add("backord=" & mb.texto(backord) & ",")
        sql.Add("obs=" & mb.texto(obs) & ",")
        sql.Add("proveedor=" & mb.texto(proveedor) & ",")
        sql.Add("orden=" & mb.texto(orden) & ",")
        sql.Add("fpago=" & mb.getFecha(fpago) & ",")
        sql.Add("cxp=" & mb.texto(cxp) & ",")
        sql.Add("tasaeuros=" & mb.texto(tasaeuros) & ",")
        sql.Add("tasadolar=" & mb.texto(tasadolar) & ",")
        sql.Add("gastospor=" & mb.texto(gastospor) & ",")
        sql.Add("moneda=" & mb.texto(moneda) & ",")
        sql.Add("aplicado=" & mb.texto(aplicado) & ",")
        sql.Add("total=" & mb.texto(total) & ",")
        sql.Add("nit=" & mb.texto(nit) & ",")
        sql.Add("idcliente=" & mb.texto(idcliente) & ",")
        sql.Add("nombre=" & mb.texto(nombre) & ",")
        sql.Add("caja=" & mb.texto(caja) & ",")
        sql.Add("corte=" & mb.texto(corte) & ",")
        sql.Add("tipo=" & mb.texto(tipo) & ",")
        sql.Add("transac=" & mb.texto(transac) & ",")
        sql.Add("serie=" & mb.texto(serie) & ",")
        sql.Add("origen=" & mb.texto(origen) & ",")
        sql.Add("referencia=" & mb.texto(referencia) & ",")
        sql.Add("ordenproduccion=" & mb.texto(ordenproduccion) & ",")
        sql.Add("consigna=" & mb.texto(consigna) & ",")
        sql.Add("sobregiro=" & mb.texto(sobregiro) & ",")
        sql.Add("combustible=" & mb.texto(combustible) & ",")
        sql.Add("prensa=" & mb.texto(prensa) & ",")
        sql.Add("rangoserie=" & mb.texto(rangoserie) & ",")
        sql.Add("rangoini=" & mb.texto(rangoini) & ",")
        sql.Add("rangofin=" & mb.texto(rangofin) & ",")
        sql.Add("contado=" & mb.texto(contado) & ",")
        sql.Add("credito=" & mb.texto(credito) & ",")
        sql.Add("facserie=" & mb.texto(facserie) & ",")
        sql.Add("facnumero=" & mb.texto(facnumero) & ",")
        sql.Add("facfecha=" & mb.getFecha(facfecha) & ",")
        sql.Add("ordencompra=" & mb.texto(ordencompra) & ",")

        sql.Add("autorizado=" & mb.texto(autorizado) & ",")
        sql.Add("estado=" & mb.texto(estado) & ",")
        sql.Add("creditovisa=" & mb.texto(creditovisa) & ",")
        sql.Add("keytra=" & mb.texto(keytra) & ",")
        sql.Add("contra=" & mb.texto(contra) & ",")
        sql.Add("liquidacion_numero=" & mb.texto(liquidacion_numero) & ",")
        sql.Add("fisicototal=" & mb.texto(fisicototal) & ",")
        ' Has a side effect on the object: a SERVER_ID of 0 is overwritten by the connection's
        ' nonzero serverId, and that value is written out. For example, SERVER_ID 0 with
        ' cnx.serverId 5 leaves the field at 5 and emits server_id with 5. If both are 0, 0 is
        ' written.
        If SERVER_ID = 0 And cnx.serverId <> 0 Then
            SERVER_ID = cnx.serverId
        End If
        sql.Add("server_id=" & mb.texto(SERVER_ID) & ",")
        sql.Add("recibido=" & mb.texto(recibido) & ",")
        sql.Add("cierre_tipodoc=" & mb.texto(cierre_tipodoc) & ",")
        sql.Add("cierre_documento=" & mb.texto(cierre_documento) & ",")
        sql.Add("pedido=" & mb.texto(pedido) & ",")
        ' Last item with no trailing comma, so the clause can be followed directly by " where ..."
        ' in actualizar or end the statement in insertar.
        sql.Add("codprove=" & mb.texto(codprove))
        Return sql.Texto
    End Function
    ''' <summary>
    ''' Returns a field as text, chosen by its position 0 to 59 or by its column name. Numeric
    ''' fields are converted to strings by assignment to sRet.
    ''' </summary>
    Public Function Campo(ByVal sIndex As String) As String
        Dim sRet As String = ""
        ' UCase makes name matching case-insensitive, so "tienda", "Tienda" and "TIENDA" all
        ' select the first case. Positions are plain digit strings, so "05" matches nothing.
        Select Case UCase(sIndex)
           Case "0", "TIENDA"
                sRet = tienda
           Case "1", "TIPODOC"
                sRet = tipodoc
           Case "2", "DOCUMENTO"
                sRet = documento
           Case "3", "USUARIOING"
                sRet = usuarioing
           Case "4", "FECHAING"
                sRet = fechaing
           Case "5", "HORAING"
                sRet = horaing
           Case "6", "USUARIOULT"
                sRet = usuarioult
           Case "7", "FECHAULT"
                sRet = fechault
           Case "8", "HORAULT"
                sRet = horault
           Case "9", "BLOQUEO"
                sRet = bloqueo
           Case "10", "IMPRESION"
                sRet = impresion
           Case "11", "FECHA"
                sRet = fecha
           Case "12", "BACKUP"
                sRet = backup
           Case "13", "EXPORTADO"
                sRet = exportado
           Case "14", "DESTINO"
                sRet = destino
           Case "15", "BACKORD"
                sRet = backord
           Case "16", "OBS"
                sRet = obs
           Case "17", "PROVEEDOR"
                sRet = proveedor
           Case "18", "ORDEN"
                sRet = orden
           Case "19", "FPAGO"
                sRet = fpago
           Case "20", "CXP"
                sRet = cxp
           Case "21", "TASAEUROS"
                sRet = tasaeuros
           Case "22", "TASADOLAR"
                sRet = tasadolar
           Case "23", "GASTOSPOR"
                sRet = gastospor
           Case "24", "MONEDA"
                sRet = moneda
           Case "25", "APLICADO"
                sRet = aplicado
           Case "26", "TOTAL"
                sRet = total
           Case "27", "NIT"
                sRet = nit
           Case "28", "IDCLIENTE"
                sRet = idcliente
           Case "29", "NOMBRE"
                sRet = nombre
           Case "30", "CAJA"
                sRet = caja
           Case "31", "CORTE"
                sRet = corte
           Case "32", "TIPO"
                sRet = tipo
           Case "33", "TRANSAC"
                sRet = transac
           Case "34", "SERIE"
                sRet = serie
           Case "35", "ORIGEN"
                sRet = origen
           Case "36", "REFERENCIA"
                sRet = referencia
           Case "37", "ORDENPRODUCCION"
                sRet = ordenproduccion
           Case "38", "CONSIGNA"
                sRet = consigna
           Case "39", "SOBREGIRO"
                sRet = sobregiro
           Case "40", "COMBUSTIBLE"
                sRet = combustible
           Case "41", "PRENSA"
                sRet = prensa
           Case "42", "RANGOSERIE"
                sRet = rangoserie
           Case "43", "RANGOINI"
                sRet = rangoini
           Case "44", "RANGOFIN"
                sRet = rangofin
           Case "45", "CONTADO"
                sRet = contado
           Case "46", "CREDITO"
                sRet = credito
           Case "47", "FACSERIE"
                sRet = facserie
           Case "48", "FACNUMERO"
                sRet = facnumero
           Case "49", "FACFECHA"
                sRet = facfecha
           Case "50", "ORDENCOMPRA"
                sRet = ordencompra
           Case "51", "AUTORIZADO"
                sRet = autorizado
           Case "52", "ESTADO"
                sRet = estado
           Case "53", "CREDITOVISA"
                sRet = creditovisa
           Case "54", "KEYTRA"
                sRet = keytra
           Case "55", "CONTRA"
                sRet = contra
           Case "56", "LIQUIDACION_NUMERO"
                sRet = liquidacion_numero
           Case "57", "FISICOTOTAL"
                sRet = fisicototal
           Case "58", "SERVER_ID"
                sRet = SERVER_ID
           Case "59", "RECIBIDO"
                ' recibido at position 59 is the last field reachable here. cierre_tipodoc,
                ' cierre_documento, pedido and codprove have no case, so asking for them by name
                ' returns "".
                sRet = recibido
        End Select
        ' Any index with no matching case falls through and returns "". For example, Campo("60")
        ' or Campo("x") gives "". Campo("0") with tienda = 3 gives "3".
        Return sRet
    End Function
    ''' <summary>
    ''' Key condition for one document: tienda, tipodoc and documento joined by " and ", with no
    ''' leading WHERE. leer, existe and actualizar append it after " where ".
    ''' </summary>
    Public Function getPRIMARY()
        Return "tienda=" & mb.texto(tienda) & " and " & _
                  "tipodoc=" & mb.texto(tipodoc) & " and " & _
                  "documento=" & mb.texto(documento) & ""
    End Function
    ''' <summary>
    ''' Condition on tienda, caja and liquidacion_numero, built the same way as getPRIMARY from the
    ''' current field values.
    ''' </summary>
    Public Function gettiendacajaliquidacion_numero()
        Return "tienda=" & mb.texto(tienda) & " and " & _
                  "caja=" & mb.texto(caja) & " and " & _
                  "liquidacion_numero=" & mb.texto(liquidacion_numero) & ""
    End Function
    ''' <summary>
    ''' Condition on tienda, caja, tipo, serie and transac. The string ends in " and ", which leaves
    ''' the condition open for whatever the caller appends after it.
    ''' </summary>
    Public Function gettiendacajatiposerietransac()
        Return "tienda=" & mb.texto(tienda) & " and " & _
                  "caja=" & mb.texto(caja) & " and " & _
                  "tipo=" & mb.texto(tipo) & " and " & _
                  "serie=" & mb.texto(serie) & " and " & _
                  "transac=" & mb.texto(transac) & " and "
    End Function
    Public Function leer() As Boolean
        Dim data As New clsDataTable
        Dim bRet As Boolean = False
        ' These backups hold the values a caller may have set before calling leer. They survive
        ' the limpiar call on a miss.
        Dim tiendaBck, tipodocBck As Double
        Dim documentoBck, fechaBck As String
        Dim origenBck, destinoBck As Double
        tiendaBck = tienda
        tipodocBck = tipodoc
        documentoBck = "" & documento
        fechaBck = fecha
        origenBck = origen
        destinoBck = destino

        ' Fetches the row whose key matches the current tienda, tipodoc and documento. Only row 0
        ' is read below.
        data = cnx.tabla("select * from maedoc where " & getPRIMARY())
        ' No row: reset everything to defaults, then put back the key, fecha, origen and destino.
        ' A caller preparing a new document keeps those values for a later insertar.
        If data.eof Then
            eof = True
            ' limpiar also sets eof to True again, so the eof assignment just before it and this
            ' call agree.
            limpiar()
            tienda = tiendaBck
            tipodoc = tipodocBck
            documento = "" & documentoBck
            fecha = fechaBck
            origen = origenBck
            destino = destinoBck
        Else
            eof = False
            Dim row As DataRow = data.Rows(0)
            ' Numeric fields take the column value directly and rely on implicit conversion to
            ' Double.
            tienda = row("tienda")
            tipodoc = row("tipodoc")
            ' Text fields are built as "" & ToString so the result is a String in every case.
            documento = "" & row("documento").ToString
            usuarioing = row("usuarioing")
            fechaing = "" & row("fechaing").ToString
            horaing = "" & row("horaing").ToString
            usuarioult = row("usuarioult")
            fechault = "" & row("fechault").ToString
            horault = "" & row("horault").ToString
            bloqueo = "" & row("bloqueo").ToString
            impresion = "" & row("impresion").ToString
            fecha = "" & row("fecha").ToString
            backup = "" & row("backup").ToString
            exportado = "" & row("exportado").ToString
            destino = row("destino")
            backord = "" & row("backord").ToString
            obs = "" & row("obs").ToString
            proveedor = row("proveedor")
            orden = "" & row("orden").ToString
            fpago = "" & row("fpago").ToString
            cxp = "" & row("cxp").ToString
            tasaeuros = row("tasaeuros")
            tasadolar = row("tasadolar")
            gastospor = row("gastospor")
            moneda = "" & row("moneda").ToString
            aplicado = row("aplicado")
            total = row("total")
            nit = "" & row("nit").ToString
            idcliente = "" & row("idcliente").ToString
            nombre = "" & row("nombre").ToString
            caja = row("caja")
            corte = row("corte")
            tipo = row("tipo")
            transac = row("transac")
            serie = "" & row("serie").ToString
            origen = row("origen")
            referencia = "" & row("referencia").ToString
            ordenproduccion = "" & row("ordenproduccion").ToString
            consigna = "" & row("consigna").ToString
            sobregiro = "" & row("sobregiro").ToString
            combustible = row("combustible")
            prensa = row("prensa")
            rangoserie = "" & row("rangoserie").ToString
            rangoini = row("rangoini")
            rangofin = row("rangofin")
            contado = row("contado")
            credito = row("credito")
            facserie = "" & row("facserie").ToString
            facnumero = "" & row("facnumero").ToString
            facfecha = "" & row("facfecha").ToString
            ordencompra = "" & row("ordencompra").ToString
            autorizado = "" & row("autorizado").ToString
            estado = "" & row("estado").ToString
            creditovisa = row("creditovisa")
            keytra = "" & row("keytra").ToString
            contra = "" & row("contra").ToString
            liquidacion_numero = row("liquidacion_numero")
            fisicototal = "" & row("fisicototal").ToString
            ' Taken from the row as stored. A stored 0 here is later replaced by cnx.serverId in
            ' getString.
            SERVER_ID = row("SERVER_ID")
            recibido = "" & row("recibido").ToString
            cierre_tipodoc = row("cierre_tipodoc")
            cierre_documento = "" & row("cierre_documento").ToString
            pedido = "" & row("pedido").ToString
            codprove = "" & row("codprove").ToString
            ' True only on this branch, so the return value is always the inverse of eof.
            bRet = True
        End If
        Return bRet
    End Function
    Public Function existe() As Boolean
        ' True when the key count is nonzero. Only the key fields matter; no other field is read
        ' or changed.
        Return cnx.executeScalar("select count(*) from maedoc where " & getPRIMARY()) <> 0
    End Function
    ''' <summary>
    ''' getString includes the key columns, and they are set to the same values used in the WHERE
    ''' condition. This update rewrites the other columns of the matching row but cannot move it to
    ''' a new key. The result is whatever cnx.executeNonQuery returns.
    ''' </summary>
    Public Function actualizar() As Boolean
        Return cnx.executeNonQuery("update maedoc" & getString() & " where " & getPRIMARY())
    End Function
    ''' <summary>
    ''' Writes all columns through the same set clause as actualizar. A SERVER_ID of 0 is replaced
    ''' with cnx.serverId during the call.
    ''' </summary>
    Public Function insertar() As Boolean
        Return cnx.executeNonQuery("insert into maedoc" & getString())
    End Function
    ''' <summary>
    ''' Puts every field at its default: 0 for numbers, "" for free text, "0000-00-00" for dates,
    ''' "00:00:00" for times and "N" for most flags. The exceptions are moneda "Q", fisicototal "S"
    ''' and SERVER_ID 1. eof becomes True, matching an object that holds no loaded row.
    ''' </summary>
    Public Sub limpiar()
        eof = True
        tienda = 0
        tipodoc = 0
        documento = ""
        usuarioing = 0
        fechaing = "0000-00-00"
        horaing = "00:00:00"
        usuarioult = 0
        fechault = "0000-00-00"
        horault = "00:00:00"
        bloqueo = "N"
        impresion = "N"
        fecha = "0000-00-00"
        backup = "N"
        exportado = "N"
        destino = 0
        backord = "N"
        obs = ""
        proveedor = 0
        orden = ""
        fpago = "0000-00-00"
        cxp = "N"
        tasaeuros = 0
        tasadolar = 0
        gastospor = 0
        moneda = "Q"
        aplicado = 0
        total = 0
        nit = ""
        idcliente = ""
        nombre = ""
        caja = 0
        corte = 0
        tipo = 0
        transac = 0
        serie = ""
        origen = 0
        referencia = ""
        ordenproduccion = ""
        consigna = "N"
        sobregiro = "N"
        combustible = 0
        prensa = 0
        rangoserie = ""
        rangoini = 0
        rangofin = 0
        contado = 0
        credito = 0
        facserie = ""
        facnumero = ""
        facfecha = "0000-00-00"
        ordencompra = ""
        autorizado = "N"
        estado = ""
        creditovisa = 0
        keytra = ""
        contra = ""
        liquidacion_numero = 0
        fisicototal = "S"
        SERVER_ID = 1
        recibido = "N"
        cierre_tipodoc = 0
        cierre_documento = ""
        pedido = ""
        codprove = ""
    End Sub
    Public Sub New(ByVal con As conexion)
        ' The connection must be stored before anything uses cnx. limpiar then gives every field a
        ' defined value, so getString never sees unset strings.
        cnx = con
        limpiar()
    End Sub
End Class
