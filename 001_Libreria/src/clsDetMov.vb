''' <summary>
''' Represents one line of the detmov table in memory and moves it to and from the database through
''' the shared connection cnx. The lookups (leer, existe, getCuenta) build their WHERE clauses from
''' the key builders such as getPRIMARY and getdocumento. The writers (actualizar, insertar) send
''' the SET clause built by getString. getCostos copies cost and price data from the matching detuni
''' row. The calc functions derive cost, price and margin from the loaded fields, from tax rates
''' looked up per plu, and from the detuni-backed properties. Choose the key by setting id, or by
''' leaving id at 0 and filling tienda, tipodoc, documento and plu before reading.
''' </summary>
Public Class clsDetMov
    ''' <summary>
    ''' Every property and method queries through this connection, so it must be set before use; the
    ''' constructor assigns it.
    ''' </summary>
    Public cnx As conexion
    ''' <summary>
    ''' Set only by leer: True when the last read matched no row.
    ''' </summary>
    Public eof As Boolean

    Public id As Integer
    Public tienda As Double
    Public tipodoc As Double
    Public documento As String
    Public fecha As String
    Public plu As String
    Public movimiento As String
    Public unidad As Double
    Public cantidad As Double
    Public cantidadue As Double
    Public costo As Double
    Public costoue As Double
    Public costodesc As Double
    Public fob As Double
    Public fobue As Double
    Public destino As Double
    Public precio As Double
    Public precioue As Double
    Public iva As Double
    Public bloqueo As String
    Public impresion As String
    Public pedido As Double
    Public terminal As Double
    Public costolocal As Double
    Public valiva As Double
    Public sicosto As Double
    Public sicostoue As Double
    Public euros As Double
    Public dolares As Double
    Public tasaeuros As Double
    Public tasadolar As Double
    Public gastospor As Double
    Public gastosval As Double
    Public margenval As Double
    Public precioiva As Double
    ''' <summary>
    ''' Position of the line within its document; insertar numbers it when it is still 0.
    ''' </summary>
    Public correl As Double
    Public total As Double
    Public proveedor As Double
    Public factura As String
    Public costobruto As Double
    Public caja As Double
    Public corte As Double
    Public tipo As Double
    Public transac As Double
    Public serie As String
    Public costoparaprecio As Double
    Public preciocat As Double
    Public origen As Double
    Public eurosdescuento As Double
    Public dolaresdescuento As Double
    Public promedio As Double
    Public oferta As String
    Public facnumero As String
    Public facserie As String
    Public facfecha As String
    Public ordenproduccion As String
    Public canpeso As Double
    Public cantidad1 As Double
    Public cantidad2 As Double
    Public codvehiculo As String
    Public keytra As String
    Public codtrazabilidad As String
    Public bultos As Double
    Public lote As String
    Public aprobado As String
    Public obs As String
    Public formulaplu As String
    Public formulacan As Double
    Public idcliente As String
    Public saldo As Double
    Public saldo_valor As Double
    Public combustible_codigo As String
    Public combustible_tasa As Double
    Public combustible_monto As Double
    Public timbre_prensa_tasa As Double
    Public timbre_prensa_monto As Double
    ''' <summary>
    ''' Divisor between cantidad and cantidadue; actualizar and insertar derive it as cantidad /
    ''' cantidadue when it is 0.
    ''' </summary>
    Public contenido As Double
    Public explosion_tipodoc As Double
    Public explosion_documento As String
    Public explosion_correl As Double
    ''' <summary>
    ''' limpiar defaults this to 1; getString replaces a 0 with cnx.serverId when the connection's
    ''' value is nonzero.
    ''' </summary>
    Public SERVER_ID As System.Int32
    Public fcorte As String
    Public codprove As String
	Public talla As String
	
	
	''' <summary>
	''' Queried from detuni by plu and unidad on every access, with nothing cached; calcPrecio
	''' depends on it.
	''' </summary>
	Public ReadOnly Property costobon() As Double
		Get
			Return cnx.executeScalar("select costobon from detuni where plu=" & _
			mb.texto(Me.plu) & _
			" and unidad=" & _
			Me.unidad)
		End Get
	End Property

	''' <summary>
	''' Not cached either; "E" and "D" route calcCostoBruto and calcSiCosto to the euro or dollar
	''' formulas, and any other value routes them to costobruto.
	''' </summary>
	Public ReadOnly Property moneda() As String
		Get
			Return cnx.executeString("select moneda from detuni where plu=" & _
			mb.texto(Me.plu) & _
			" and unidad=" & _
			Me.unidad)
		End Get
	End Property

	''' <summary>
	''' Returned as a String; calcPrecio converts it with CDbl, so the stored value must be numeric.
	''' </summary>
	Public ReadOnly Property margennominal() As String
		Get
			Return cnx.executeScalar("select margennominal from detuni where plu=" & _
			mb.texto(Me.plu) & _
			" and unidad=" & _
			Me.unidad)
		End Get
	End Property

	''' <summary>
	''' Builds the " set col=value,..." clause that both actualizar and insertar append to their
	''' statements. Dates go through mb.getFecha and all other values through mb.texto. fcorte and
	''' codprove are read by leer but are not written here.
	''' </summary>
	Public Function getString() As String
		Dim sql As New clsString
		sql.Clear()
		sql.Add(" set ")
		sql.Add("id=" & mb.texto(Me.id) & ",")
		sql.Add("tienda=" & mb.texto(Me.tienda) & ",")
		sql.Add("tipodoc=" & mb.texto(Me.tipodoc) & ",")
		sql.Add("documento=" & mb.texto(Me.documento) & ",")
		sql.Add("fecha=" & mb.getFecha(Me.fecha) & ",")
		sql.Add("plu=" & mb.texto(Me.plu) & ",")
		sql.Add("movimiento=" & mb.texto(Me.movimiento) & ",")
		sql.Add("unidad=" & mb.texto(Me.unidad) & ",")
		sql.Add("cantidad=" & mb.texto(Me.cantidad) & ",")
		sql.Add("cantidadue=" & mb.texto(Me.cantidadue) & ",")
		sql.Add("costo=" & mb.texto(Me.costo) & ",")
		sql.Add("costoue=" & mb.texto(Me.costoue) & ",")
		sql.Add("costodesc=" & mb.texto(Me.costodesc) & ",")
		sql.Add("fob=" & mb.texto(Me.fob) & ",")
		sql.Add("fobue=" & mb.texto(Me.fobue) & ",")
		sql.Add("destino=" & mb.texto(Me.destino) & ",")
		sql.Add("precio=" & mb.texto(Me.precio) & ",")
		sql.Add("precioue=" & mb.texto(Me.precioue) & ",")
		sql.Add("iva=" & mb.texto(Me.iva) & ",")
		sql.Add("bloqueo=" & mb.texto(Me.bloqueo) & ",")
		sql.Add("impresion=" & mb.texto(Me.impresion) & ",")
		sql.Add("pedido=" & mb.texto(Me.pedido) & ",")
		sql.Add("terminal=" & mb.texto(Me.terminal) & ",")
		sql.Add("costolocal=" & mb.texto(Me.costolocal) & ",")
		sql.Add("valiva=" & mb.texto(Me.valiva) & ",")
		sql.Add("sicosto=" & mb.texto(Me.sicosto) & ",")
		sql.Add("sicostoue=" & mb.texto(Me.sicostoue) & ",")
		sql.Add("euros=" & mb.texto(Me.euros) & ",")
		sql.Add("dolares=" & mb.texto(Me.dolares) & ",")
		sql.Add("tasaeuros=" & mb.texto(Me.tasaeuros) & ",")
		sql.Add("tasadolar=" & mb.texto(Me.tasadolar) & ",")
		sql.Add("gastospor=" & mb.texto(Me.gastospor) & ",")
		sql.Add("gastosval=" & mb.texto(Me.gastosval) & ",")
		sql.Add("margenval=" & mb.texto(Me.margenval) & ",")
		sql.Add("precioiva=" & mb.texto(Me.precioiva) & ",")
		sql.Add("correl=" & mb.texto(Me.correl) & ",")
		sql.Add("total=" & mb.texto(Me.total) & ",")
		sql.Add("proveedor=" & mb.texto(Me.proveedor) & ",")
		sql.Add("factura=" & mb.texto(Me.factura) & ",")
		sql.Add("costobruto=" & mb.texto(Me.costobruto) & ",")
		sql.Add("caja=" & mb.texto(Me.caja) & ",")
		sql.Add("corte=" & mb.texto(Me.corte) & ",")
		sql.Add("tipo=" & mb.texto(Me.tipo) & ",")
		sql.Add("transac=" & mb.texto(Me.transac) & ",")
		sql.Add("serie=" & mb.texto(Me.serie) & ",")
		sql.Add("costoparaprecio=" & mb.texto(Me.costoparaprecio) & ",")
		sql.Add("preciocat=" & mb.texto(Me.preciocat) & ",")
		sql.Add("origen=" & mb.texto(Me.origen) & ",")
		sql.Add("eurosdescuento=" & mb.texto(Me.eurosdescuento) & ",")
		sql.Add("dolaresdescuento=" & mb.texto(Me.dolaresdescuento) & ",")
		sql.Add("promedio=" & mb.texto(Me.promedio) & ",")
		sql.Add("oferta=" & mb.texto(Me.oferta) & ",")
		sql.Add("facnumero=" & mb.texto(Me.facnumero) & ",")
		sql.Add("facserie=" & mb.texto(Me.facserie) & ",")
		sql.Add("facfecha=" & mb.getFecha(Me.facfecha) & ",")
		sql.Add("ordenproduccion=" & mb.texto(Me.ordenproduccion) & ",")
		sql.Add("canpeso=" & mb.texto(Me.canpeso) & ",")
		sql.Add("cantidad1=" & mb.texto(Me.cantidad1) & ",")
		sql.Add("cantidad2=" & mb.texto(Me.cantidad2) & ",")
		sql.Add("codvehiculo=" & mb.texto(Me.codvehiculo) & ",")
		sql.Add("keytra=" & mb.texto(Me.keytra) & ",")
		sql.Add("codtrazabilidad=" & mb.texto(Me.codtrazabilidad) & ",")
		sql.Add("bultos=" & mb.texto(Me.bultos) & ",")
		sql.Add("lote=" & mb.texto(Me.lote) & ",")
		sql.Add("aprobado=" & mb.texto(Me.aprobado) & ",")
		sql.Add("obs=" & mb.texto(Me.obs) & ",")
		sql.Add("formulaplu=" & mb.texto(Me.formulaplu) & ",")
		sql.Add("formulacan=" & mb.texto(Me.formulacan) & ",")
		sql.Add("idcliente=" & mb.texto(Me.idcliente) & ",")
		sql.Add("saldo=" & mb.texto(Me.saldo) & ",")
		sql.Add("saldo_valor=" & mb.texto(Me.saldo_valor) & ",")
        ' This step runs while the clause is being built, so calling getString also changes the
        ' object's SERVER_ID.
        If Me.SERVER_ID = 0 And cnx.serverId <> 0 Then
            Me.SERVER_ID = cnx.serverId
        End If
        sql.Add("server_id=" & mb.texto(Me.SERVER_ID) & ",")
		sql.Add("combustible_codigo=" & mb.texto(Me.combustible_codigo) & ",")
		sql.Add("combustible_tasa=" & mb.texto(Me.combustible_tasa) & ",")
		sql.Add("combustible_monto=" & mb.texto(Me.combustible_monto) & ",")
		sql.Add("timbre_prensa_tasa=" & mb.texto(Me.timbre_prensa_tasa) & ",")
		sql.Add("timbre_prensa_monto=" & mb.texto(Me.timbre_prensa_monto) & ",")
        sql.Add("contenido=" & mb.texto(Me.contenido) & ",")
		sql.Add("explosion_tipodoc=" & mb.texto(Me.explosion_tipodoc) & ",")
		sql.Add("explosion_documento=" & mb.texto(Me.explosion_documento) & ",")
		sql.Add("explosion_correl=" & mb.texto(Me.explosion_correl) & ",")
		' The last assignment carries no trailing comma; any column added after it must move the
		' comma.
		sql.Add("talla=" & mb.texto(talla))
		Return sql.Texto
	End Function

	''' <summary>
	''' Key used whenever id is nonzero: by leer, by existe, and as the WHERE clause of actualizar.
	''' </summary>
	Public Function getPRIMARY()

		Return "id=" & mb.texto(Me.id)
	End Function

	''' <summary>
	''' Counts every stored line that shares this line's tienda, tipodoc and documento.
	''' </summary>
	Public Function getCuenta() As Long
		Return cnx.executeScalar("select count(*) from detmov" & _
			" where tienda=" & _
			mb.texto(Me.tienda) & _
			" and tipodoc=" & _
			mb.texto(Me.tipodoc) & _
			" and documento=" & _
			mb.texto(Me.documento))
	End Function

	''' <summary>
	''' Natural key used when id is 0. It is tienda+tipodoc+documento+plu, and codtrazabilidad is
	''' added only when maeplu marks the plu's trazabilidad as "S".
	''' </summary>
	Public Function getdocumento() As String
		If cnx.executeString("select trazabilidad from maeplu where plu=" & mb.texto(plu)) <> "S" Then
			Return "tienda=" & _
			mb.texto(Me.tienda) & _
			" and tipodoc=" & _
			mb.texto(Me.tipodoc) & _
			" and documento=" & _
			mb.texto(Me.documento) & _
			" and plu=" & _
			mb.texto(Me.plu)
		Else
			' For a traced plu with a known id, an empty codtrazabilidad is taken from the stored
			' row so the key still matches that row.
			If Me.id <> 0 Then
				If Me.codtrazabilidad = "" Then
					Me.codtrazabilidad = cnx.executeString("select codtrazabilidad from detmov where " & getPRIMARY())
				End If
			End If
			' Shows a warning only; the clause is still returned, with an empty codtrazabilidad.
			If Me.codtrazabilidad = "" Then
				MsgBox("Falta el lote", MsgBoxStyle.Critical)
			End If
			Return "tienda=" & _
			mb.texto(Me.tienda) & _
			" and tipodoc=" & _
			mb.texto(Me.tipodoc) & _
			" and documento=" & _
			mb.texto(Me.documento) & _
			" and plu=" & _
			mb.texto(Me.plu) & _
			" and codtrazabilidad=" & mb.texto(codtrazabilidad)
		End If
	End Function

	Public Function getplu() As String
		Return "plu=" & mb.texto(Me.plu)
	End Function

	Public Function gettiendaplu() As String
		Return "tienda=" & mb.texto(Me.tienda) & _
		" and plu=" & mb.texto(Me.plu)
	End Function

	Public Function gettiendaplufecha() As String
		Return "tienda=" & mb.texto(Me.tienda) & _
		" and plu=" & mb.texto(Me.plu) & _
		" and fecha=" & mb.texto(Me.fecha)
	End Function

	Public Function gettiendacortetipotransac() As String
		Return "tienda=" & mb.texto(Me.tienda) & _
		" and corte=" & mb.texto(Me.corte) & _
		" and tipo=" & mb.texto(Me.tipo) & _
		" and transac=" & mb.texto(Me.transac)
	End Function

	Public Function getplufecha() As String
		Return "plu=" & mb.texto(Me.plu) & _
		" and fecha=" & mb.texto(Me.fecha)
	End Function

	Public Function getpluunidad()
		Return "plu=" & mb.texto(Me.plu) & _
		" and unidad=" & mb.texto(Me.unidad)
	End Function

	''' <summary>
	''' Ends with " and ", so the caller must append one more condition before using it.
	''' </summary>
	Public Function gettiendacajatiposerietransac()
		Return "tienda=" & mb.texto(Me.tienda) & _
		" and caja=" & mb.texto(Me.caja) & _
		" and tipo=" & mb.texto(Me.tipo) & _
		" and serie=" & mb.texto(Me.serie) & _
		" and transac=" & mb.texto(Me.transac) & _
		" and "
	End Function

	''' <summary>
	''' Loads all columns into the fields and returns True. It looks up by getPRIMARY when id is set
	''' and by getdocumento otherwise.
	''' </summary>
	Public Function leer() As Boolean
		leer = False
		Dim ado As New clsDataTable
		If Me.id = 0 Then
			ado = cnx("select * from detmov where " & getdocumento)
		Else
			ado = cnx("select * from detmov where " & getPRIMARY)
		End If
		eof = ado.eof
		' On a miss, limpiar resets every field, including id and the key fields the caller set.
		If ado.eof Then
			limpiar()
		Else
			' Only the first row is loaded, even when the natural key matches several rows.
			Dim Row As System.Data.DataRow = ado.Rows(0)

			Me.id = CInt(Row("id"))
			Me.tienda = CDbl(Row("tienda"))
			Me.tipodoc = CDbl(Row("tipodoc"))
			Me.documento = Row("documento").ToString
			Me.fecha = Row("fecha").ToString
			Me.plu = Row("plu").ToString
			Me.movimiento = Row("movimiento").ToString
			Me.unidad = CDbl(Row("unidad"))
			Me.cantidad = CDbl(Row("cantidad"))
			Me.cantidadue = CDbl(Row("cantidadue"))
			Me.costo = CDbl(Row("costo"))
			Me.costoue = CDbl(Row("costoue"))
			Me.costodesc = CDbl(Row("costodesc"))
			Me.fob = CDbl(Row("fob"))
			Me.fobue = CDbl(Row("fobue"))
			Me.destino = CDbl(Row("destino"))
			Me.precio = CDbl(Row("precio"))
			Me.precioue = CDbl(Row("precioue"))
			Me.iva = CDbl(Row("iva"))
			Me.bloqueo = Row("bloqueo").ToString
			Me.impresion = Row("impresion").ToString
			Me.pedido = CDbl(Row("pedido"))
			Me.terminal = CDbl(Row("terminal"))
			Me.costolocal = CDbl(Row("costolocal"))
			Me.valiva = CDbl(Row("valiva"))
			Me.sicosto = CDbl(Row("sicosto"))
			Me.sicostoue = CDbl(Row("sicostoue"))
			Me.euros = CDbl(Row("euros"))
			Me.dolares = CDbl(Row("dolares"))
			Me.tasaeuros = CDbl(Row("tasaeuros"))
			Me.tasadolar = CDbl(Row("tasadolar"))
			Me.gastospor = CDbl(Row("gastospor"))
			Me.gastosval = CDbl(Row("gastosval"))
			Me.margenval = CDbl(Row("margenval"))
			Me.precioiva = CDbl(Row("precioiva"))
			Me.correl = CDbl(Row("correl"))
			Me.total = CDbl(Row("total"))
			Me.proveedor = CDbl(Row("proveedor"))
			Me.factura = Row("factura").ToString
			Me.costobruto = CDbl(Row("costobruto"))
			Me.caja = CDbl(Row("caja"))
			Me.corte = CDbl(Row("corte"))
			Me.tipo = CDbl(Row("tipo"))
			Me.transac = CDbl(Row("transac"))
			Me.serie = Row("serie").ToString
			Me.costoparaprecio = CDbl(Row("costoparaprecio"))
			Me.preciocat = CDbl(Row("preciocat"))
			Me.origen = CDbl(Row("origen"))
			Me.eurosdescuento = CDbl(Row("eurosdescuento"))
			Me.dolaresdescuento = CDbl(Row("dolaresdescuento"))
			Me.promedio = CDbl(Row("promedio"))
			Me.oferta = Row("oferta").ToString
			Me.facnumero = Row("facnumero").ToString
			Me.facserie = Row("facserie").ToString
			Me.facfecha = Row("facfecha").ToString
			Me.ordenproduccion = Row("ordenproduccion").ToString
			Me.canpeso = CDbl(Row("canpeso"))
			Me.cantidad1 = CDbl(Row("cantidad1"))
			Me.cantidad2 = CDbl(Row("cantidad2"))
			Me.codvehiculo = Row("codvehiculo").ToString
			Me.keytra = Row("keytra").ToString
			Me.codtrazabilidad = Row("codtrazabilidad").ToString
			Me.bultos = CDbl(Row("bultos"))
			Me.lote = Row("lote").ToString
			Me.aprobado = Row("aprobado").ToString
			Me.obs = Row("obs").ToString
			Me.formulaplu = Row("formulaplu").ToString
			Me.formulacan = CDbl(Row("formulacan"))
			Me.idcliente = Row("idcliente").ToString
			Me.saldo = CDbl(Row("saldo"))
			Me.saldo_valor = CDbl(Row("saldo_valor"))
			Me.combustible_codigo = Row("combustible_codigo").ToString
			Me.combustible_tasa = CDbl(Row("combustible_tasa"))
			Me.combustible_monto = CDbl(Row("combustible_monto"))
			Me.timbre_prensa_tasa = CDbl(Row("timbre_prensa_tasa"))
			Me.timbre_prensa_monto = CDbl(Row("timbre_prensa_monto"))
			Me.contenido = CDbl(Row("contenido"))
			Me.explosion_tipodoc = CDbl(Row("explosion_tipodoc"))
			Me.explosion_documento = Row("explosion_documento").ToString
			Me.explosion_correl = CDbl(Row("explosion_correl"))
			' SERVER_ID is read as an Integer, while most numeric columns are read through CDbl
			' into Double fields.
			Me.SERVER_ID = CInt(Row("SERVER_ID"))
			Me.fcorte = Row("fcorte").ToString
            Me.codprove = Row("codprove").ToString
            talla = Row("talla").ToString
			leer = True
		End If
	End Function

	''' <summary>
	''' Checks for a stored row without loading its fields. With id 0 it searches by getdocumento;
	''' otherwise it counts rows with this id.
	''' </summary>
	Public Function existe() As Boolean
		Dim ado As New clsDataTable
		If Me.id = 0 Then
			ado = cnx("select id from detmov where " & getdocumento)
			If ado.eof Then
				existe = False
			Else
				existe = True
				' id is filled in only when the natural key matches exactly one row; with two or
				' more matches existe is True and id stays 0.
				If ado.recordCount = 1 Then
					id = CInt(ado.valor("id"))
				End If
			End If
		Else
			existe = (IIf(cnx.executeScalar("select count(*) from detmov where " & getPRIMARY) = 0, False, True))
		End If
	End Function

	''' <summary>
	''' Writes every field to the row with this id, after filling contenido; for example, cantidad
	''' 24 and cantidadue 2 give contenido 12.
	''' </summary>
	Public Function actualizar() As Boolean
		If contenido = 0 Then
			contenido = cantidad / cantidadue
		End If
		Return cnx.executeNonQuery("update detmov" & _
		getString & " where " & getPRIMARY)
	End Function

	''' <summary>
	''' Inserts a new row built from getString, so id and SERVER_ID are written as they stand.
	''' </summary>
	Public Function insertar() As Boolean
		' Numbers the line after the current count in its document: with 3 stored lines, correl
		' becomes 4.
		If Me.correl = 0 Then
			Me.correl = cnx.executeScalar("select count(*) from detmov" & _
				" where tienda=" & _
				Me.tienda & _
				" and tipodoc=" & _
				Me.tipodoc & _
				" and documento=" & _
				mb.texto(Me.documento)) + 1
		End If
		If contenido = 0 Then
			contenido = cantidad / cantidadue
		End If
		Return cnx.executeNonQuery("insert into detmov" & _
		getString)
	End Function

	''' <summary>
	''' Fills costs, currency data, prices and iva from the detuni row for plu and unidad. If that
	''' row is missing it shows a message and leaves every field unchanged.
	''' </summary>
	Public Sub getCostos()
		Dim detalleUni As New clsDetUni(cnx)
		detalleUni.plu = plu
		detalleUni.unidad = unidad
		detalleUni.leer()
		If detalleUni.eof Then
			MsgBox("No existe plu=" & plu & " y unidad=" & unidad & " en detuni", MsgBoxStyle.Critical)
			Exit Sub
		End If
		euros = detalleUni.euros
		eurosdescuento = detalleUni.eurosdescuento
		tasaeuros = detalleUni.tasaeuros
		dolares = detalleUni.dolares
		dolaresdescuento = detalleUni.dolaresdescuento
		tasadolar = detalleUni.tasadolar
		gastospor = detalleUni.gastospor
		gastosval = detalleUni.gastosval
		' A detuni contenido of 0 falls back to the content stored for the unit, keeping it from
		' being the divisor below.
		If detalleUni.contenido = 0 Then
			detalleUni.contenido = cnx.getUnidadContenido(CInt(detalleUni.unidad))
		End If
		costobruto = detalleUni.costobruto
		costodesc = detalleUni.descuento
		' Per-unit values are the detuni values divided by contenido, while the ue fields keep the
		' detuni values; for example, costo 120 with contenido 12 gives costo 10 and costoue 120.
		costo = detalleUni.costo / detalleUni.contenido
		costoue = detalleUni.costo
		sicosto = detalleUni.sicosto / detalleUni.contenido
		sicostoue = detalleUni.sicosto

		precio = detalleUni.precio / detalleUni.contenido
		precioue = detalleUni.precio
		iva = cnx.getPLUIVA(plu)
	End Sub

	''' <summary>
	''' Gross cost with tax. Discounts and gastospor are fractions, while the plu's tax is a
	''' percent. Euros 10, discount 0.1, rate 2 and gastospor 0.05 give 10*0.9*2*1.05 = 18.9, and
	''' with tax 12 the result is 18.9*1.12 = 21.168.
	''' </summary>
	Public Function calcCostoBruto() As Double
		Dim Monto As Double
		If Me.moneda = "E" Then
			Monto = Me.euros * (1 - Me.eurosdescuento) * Me.tasaeuros * (1 + Me.gastospor)
			Return Monto * (1 + Me.cnx.getPLUIVA(Me.plu) / 100)
		ElseIf Me.moneda = "D" Then
			Monto = Me.dolares * (1 - Me.dolaresdescuento) * Me.tasadolar * (1 + Me.gastospor)
			Return Monto * (1 + Me.cnx.getPLUIVA(Me.plu) / 100)
		Else
			' For any currency other than "E" or "D", the stored costobruto is returned unchanged.
			Return Me.costobruto
		End If
	End Function

	''' <summary>
	''' Cost without tax, after costodesc is applied as a fraction. With the euro example above, the
	''' base is 18.9; a costodesc of 0.1 gives 17.01.
	''' </summary>
	Public Function calcSiCosto() As Double
		Dim Monto As Double
		If Me.moneda = "E" Then
			Monto = Me.euros * (1 - Me.eurosdescuento) * Me.tasaeuros * (1 + Me.gastospor)
		ElseIf Me.moneda = "D" Then
			Monto = Me.dolares * (1 - Me.dolaresdescuento) * Me.tasadolar * (1 + Me.gastospor)
		Else
			' The local-currency base is costobruto with the plu's tax removed through mb.SinIVA.
			Monto = mb.SinIVA(Me.costobruto, Me.cnx.getPLUIVA(Me.plu))
		End If
		Return Monto * (1 - costodesc)

	End Function

	''' <summary>
	''' Adds the plu's tax percent back to calcSiCosto; 17.01 with tax 12 gives 19.0512.
	''' </summary>
	Public Function calcCosto() As Double
		Return calcSiCosto() * (1 + Me.cnx.getPLUIVA(Me.plu) / 100)
	End Function

	''' <summary>
	''' Price from costobon and margennominal, with the margin basis set by
	''' cnx.glb.margensobreprecio. For costobon 80 and margin 0.2, margin on price gives 80/0.8 =
	''' 100 and margin on cost gives 80*1.2 = 96.
	''' </summary>
	Public Function calcPrecio() As Double
		If cnx.glb.margensobreprecio <> 0 Then
			Return Me.costobon / (1 - CDbl(Me.margennominal))
		Else
			Return Me.costobon * (1 + CDbl(Me.margennominal))
		End If
	End Function

	''' <summary>
	''' Actual margin of the loaded precio over costo, on the same basis as calcPrecio, and 0 when
	''' the divisor is 0. For precio 100 and costo 80, the margin is 0.2 on price and 0.25 on cost.
	''' </summary>
	Public Function calcReal() As Double
		If cnx.glb.margensobreprecio <> 0 Then
			If precio = 0 Then
				Return 0
			Else
				Return (precio - costo) / precio
			End If
		Else
			If costo = 0 Then
				Return 0
			Else
				Return (precio - costo) / costo
			End If
		End If
	End Function

	''' <summary>
	''' Stores the connection and starts from the defaults set by limpiar, so a new object has id 0
	''' and no row loaded.
	''' </summary>
	Public Sub New(ByVal con As conexion)
		cnx = con
		limpiar()
	End Sub

	''' <summary>
	''' Defaults for a blank line: zero numbers, empty strings and "0000-00-00" dates. leer also
	''' calls this on a miss.
	''' </summary>
	Private Sub limpiar()
		Me.id = 0
		Me.tienda = 0
		Me.tipodoc = 0
		Me.documento = ""
		Me.fecha = "0000-00-00"
		Me.plu = ""
		Me.movimiento = ""
		Me.unidad = 0
		Me.cantidad = 0
		Me.cantidadue = 0
		Me.costo = 0
		Me.costoue = 0
		Me.costodesc = 0
		Me.fob = 0
		Me.fobue = 0
		Me.destino = 0
		Me.precio = 0
		Me.precioue = 0
		Me.iva = 0
		' Non-empty flag defaults: bloqueo "S", impresion "N" and aprobado "N".
		Me.bloqueo = "S"
		Me.impresion = "N"
		Me.pedido = 0
		Me.terminal = 0
		Me.costolocal = 0
		Me.valiva = 0
		Me.sicosto = 0
		Me.sicostoue = 0
		Me.euros = 0
		Me.dolares = 0
		Me.tasaeuros = 0
		Me.tasadolar = 0
		Me.gastospor = 0
		Me.gastosval = 0
		Me.margenval = 0
		Me.precioiva = 0
		Me.correl = 0
		Me.total = 0
		Me.proveedor = 0
		Me.factura = ""
		Me.costobruto = 0
		Me.caja = 0
		Me.corte = 0
		Me.tipo = 0
		Me.transac = 0
		Me.serie = ""
		Me.costoparaprecio = 0
		Me.preciocat = 0
		Me.origen = 0
		Me.eurosdescuento = 0
		Me.dolaresdescuento = 0
		Me.promedio = 0
		Me.oferta = ""
		Me.facnumero = ""
		Me.facserie = ""
		Me.facfecha = "0000-00-00"
		Me.ordenproduccion = ""
		Me.canpeso = 0
		Me.cantidad1 = 0
		Me.cantidad2 = 0
		Me.codvehiculo = ""
		Me.keytra = ""
		Me.codtrazabilidad = ""
		Me.bultos = 0
		Me.lote = ""
		Me.aprobado = "N"
		Me.obs = ""
		Me.formulaplu = ""
		Me.formulacan = 0
		Me.idcliente = ""
		Me.saldo = 0
		Me.saldo_valor = 0
		Me.combustible_codigo = ""
		Me.combustible_tasa = 0
		Me.combustible_monto = 0
		Me.timbre_prensa_tasa = 0
		Me.timbre_prensa_monto = 0
		Me.contenido = 0
		Me.explosion_tipodoc = 0
		Me.explosion_documento = ""
		Me.explosion_correl = 0
		' Defaults to 1, so the serverId substitution in getString applies only after a caller
		' sets this to 0.
		Me.SERVER_ID = 1
		Me.fcorte = "0000-00-00"
		Me.codprove = ""
		Me.talla = ""
	End Sub

End Class
