''' <summary>
''' Holds one row of the detuni table in public fields and moves it to and from the database through
''' the conexion given to the constructor. leer, existe and actualizar locate the row by plu and
''' unidad (getPRIMARY), so those two fields must be set before calling them. actualizar and
''' insertar both send the SET clause that getString builds from every field. The calc methods
''' derive cost, price and margin figures from the loaded fields, adding the plu's tax rate from
''' cnx.getPLUIVA and reading the global margensobreprecio setting.
''' </summary>
Public Class clsDetUni
    Private cnx As conexion
    ''' <summary>
    ''' Set by leer: True when no row matched the key, in which case the fields have just been
    ''' cleared.
    ''' </summary>
    Public eof As Boolean
    Public id As Integer
    Public plu As String
    Public tipo As Double
    Public unidad As Double
    Public fob As Double
    Public costo As Double
    Public descuento As Double
    Public margen As Double
    Public precio As Double
    Public tienda As Double
    Public costobon As Double
    Public minimo As Double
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
    Public moneda As String
    Public preciodolares As Double
    Public preciomayo As Double
    Public costobruto As Double
    Public eurosdescuento As Double
    Public dolaresdescuento As Double
    Public margennominal As Double
    Public margenminimo As Double
    Public margenmayo As Double
    Public precioktl As Double
    Public promedio As Double
    Public peso_bruto As Double
    Public peso_neto As Double
    Public contenido As Double
    Public precio_anterior As Double
    Public fecha_cambio As Date
    ''' <summary>
    ''' Keeps the connection that every database and tax-rate call below uses, then resets all
    ''' fields.
    ''' </summary>
    Public Sub New(ByVal con As conexion)
        cnx = con
        limpiar()
    End Sub
    Public Sub limpiar()
        id = 0
        plu = ""
        tipo = 0
        unidad = 0
        fob = 0
        costo = 0
        descuento = 0
        margen = 0
        precio = 0
        tienda = 0
        costobon = 0
        minimo = 0
        sicosto = 0
        sicostoue = 0
        euros = 0
        dolares = 0
        tasaeuros = 0
        tasadolar = 0
        gastospor = 0
        gastosval = 0
        margenval = 0
        precioiva = 0
        moneda = ""
        preciodolares = 0
        preciomayo = 0
        costobruto = 0
        eurosdescuento = 0
        dolaresdescuento = 0
        margennominal = 0
        margenminimo = 0
        margenmayo = 0
        precioktl = 0
        promedio = 0
        peso_bruto = 0
        peso_neto = 0
        contenido = 0
        precio_anterior = 0
        ' 1 Jan 1900 is the date used when no change date is known; leer assigns the same value
        ' when the column is null.
        fecha_cambio = DateSerial(1900, 1, 1)
    End Sub
    ''' <summary>
    ''' Produces " set col=value,..." for every field, including id, with no trailing comma after
    ''' the last one, so the same text completes both the UPDATE and the INSERT ... SET statements.
    ''' </summary>
    Public Function getString() As String
        'sentencia para actualizar
        Dim s As New clsString
        s.Clear()
        s.Add(" set ")
        s.Add("id=" + mb.texto(id) + ",")
        s.Add("plu=" + mb.texto(plu) + ",")
        s.Add("tipo=" + mb.texto(tipo) + ",")
        s.Add("unidad=" + mb.texto(unidad) + ",")
        s.Add("fob=" + mb.texto(fob) + ",")
        s.Add("costo=" + mb.texto(costo) + ",")
        s.Add("descuento=" + mb.texto(descuento) + ",")
        s.Add("margen=" + mb.texto(margen) + ",")
        s.Add("precio=" + mb.texto(precio) + ",")
        s.Add("tienda=" + mb.texto(tienda) + ",")
        s.Add("costobon=" + mb.texto(costobon) + ",")
        s.Add("minimo=" + mb.texto(minimo) + ",")
        s.Add("sicosto=" + mb.texto(sicosto) + ",")
        s.Add("sicostoue=" + mb.texto(sicostoue) + ",")
        s.Add("euros=" + mb.texto(euros) + ",")
        s.Add("dolares=" + mb.texto(dolares) + ",")
        s.Add("tasaeuros=" + mb.texto(tasaeuros) + ",")
        s.Add("tasadolar=" + mb.texto(tasadolar) + ",")
        s.Add("gastospor=" + mb.texto(gastospor) + ",")
        s.Add("gastosval=" + mb.texto(gastosval) + ",")
        s.Add("margenval=" + mb.texto(margenval) + ",")
        s.Add("precioiva=" + mb.texto(precioiva) + ",")
        s.Add("moneda=" + mb.texto(moneda) + ",")
        s.Add("preciodolares=" + mb.texto(preciodolares) + ",")
        s.Add("preciomayo=" + mb.texto(preciomayo) + ",")
        s.Add("costobruto=" + mb.texto(costobruto) + ",")
        s.Add("eurosdescuento=" + mb.texto(eurosdescuento) + ",")
        s.Add("dolaresdescuento=" + mb.texto(dolaresdescuento) + ",")
        s.Add("margennominal=" + mb.texto(margennominal) + ",")
        s.Add("margenminimo=" + mb.texto(margenminimo) + ",")
        s.Add("precioktl=" + mb.texto(precioktl) + ",")
        s.Add("promedio=" + mb.texto(promedio) + ",")
        s.Add("peso_bruto=" + mb.texto(peso_bruto) + ",")
        s.Add("peso_neto=" + mb.texto(peso_neto) + ",")
        s.Add("margenmayo=" + mb.texto(margenmayo) + ",")
        s.Add("contenido=" + mb.texto(contenido) + ",")
        s.Add("precio_anterior=" + mb.texto(precio_anterior) + ",")
        ' The date is formatted to text first so the database receives yyyy-MM-dd HH:mm:ss.
        s.Add("fecha_cambio=" + mb.texto(Format(fecha_cambio, "yyyy-MM-dd HH:mm:ss")))
        Return s.Texto
    End Function
    ''' <summary>
    ''' The row key is plu together with unidad, so one plu can have several detuni rows, one per
    ''' unidad.
    ''' </summary>
    Public Function getPRIMARY()
        Return "plu=" & mb.texto(plu) & " and unidad=" & mb.texto(unidad)
    End Function
    Public Function getid()
        Return "id=" & mb.texto(id)
    End Function
    ''' <summary>
    ''' Matches every unidad row of the plu, unlike getPRIMARY.
    ''' </summary>
    Public Function getcodigo()
        Return "plu=" & mb.texto(plu)
    End Function
    ''' <summary>
    ''' Reads only the first row returned; on no match it clears every field, including the plu and
    ''' unidad used as the key.
    ''' </summary>
    Public Function leer() As Boolean
        Dim tbl As New clsDataTable
        Dim r As DataRow
        tbl = cnx.tabla("select * from detuni where " & getPRIMARY())
        eof = tbl.eof
        If eof Then
            limpiar()
            Return False
        End If
        r = tbl.Rows(0)
        ' Only fecha_cambio is checked for DBNull; the other columns must hold values, since
        ' assigning DBNull to these fields fails the conversion.
        id = r("id")
        plu = r("plu").ToString
        tipo = r("tipo")
        unidad = r("unidad")
        fob = r("fob")
        costo = r("costo")
        descuento = r("descuento")
        margen = r("margen")
        precio = r("precio")
        tienda = r("tienda")
        costobon = r("costobon")
        minimo = r("minimo")
        sicosto = r("sicosto")
        sicostoue = r("sicostoue")
        euros = r("euros")
        dolares = r("dolares")
        tasaeuros = r("tasaeuros")
        tasadolar = r("tasadolar")
        gastospor = r("gastospor")
        gastosval = r("gastosval")
        margenval = r("margenval")
        precioiva = r("precioiva")
        moneda = r("moneda").ToString
        preciodolares = r("preciodolares")
        preciomayo = r("preciomayo")
        costobruto = r("costobruto")
        eurosdescuento = r("eurosdescuento")
        dolaresdescuento = r("dolaresdescuento")
        margennominal = r("margennominal")
        margenminimo = r("margenminimo")
        margenmayo = r("margenmayo")
        precioktl = r("precioktl")
        promedio = r("promedio")
        peso_bruto = r("peso_bruto")
        peso_neto = r("peso_neto")
        contenido = r("contenido")
        precio_anterior = r("precio_anterior")
        If IsDBNull(r("fecha_cambio")) Then
            fecha_cambio = DateSerial(1900, 1, 1)
        Else
            fecha_cambio = r("fecha_cambio")
        End If
        Return True
    End Function
    Public Function existe() As Boolean
        Dim n As Double
        ' The count comes back as a Double; any nonzero count means the key exists.
        n = cnx.executeScalar("select count(*) from detuni where " & getPRIMARY())
        If n = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function actualizar() As Boolean
        ' Rewrites every column, id included, of the row matching the current plu and unidad.
        Return cnx.executeNonQuery("update detuni" &
                                   getString() & " where " & getPRIMARY)
    End Function
    Public Function insertar() As Boolean
        ' Does not consult existe, so the caller decides whether a row with this key is already
        ' present.
        Return cnx.executeNonQuery("insert into detuni" & getString())
    End Function
    ''' <summary>
    ''' Discounts and gastospor are fractions and the tax rate is a percent. Example: moneda "E",
    ''' euros 10, eurosdescuento 0.1, tasaeuros 2, gastospor 0.05 gives 10*0.9*2 = 18, then 18.9;
    ''' with tax 12 it returns 18.9*1.12 = 21.168.
    ''' </summary>
    Public Function calcCostoBruto() As Double
        Dim n As Double
        If moneda = "E" Then
            n = euros * (1 - eurosdescuento) * tasaeuros
            n = n * (1 + gastospor)
        ElseIf moneda = "D" Then
            n = dolares * (1 - dolaresdescuento) * tasadolar * (1 + gastospor)
        Else
            ' For any moneda other than "E" or "D", the stored costobruto is taken as the base and
            ' tax is added on top of it.
            n = costobruto
        End If
        Return n * (1 + cnx.getPLUIVA(plu) / 100)
    End Function
    ''' <summary>
    ''' Same landed cost as calcCostoBruto, but without tax: for other currencies the tax is removed
    ''' from costobruto with mb.SinIVA. The general descuento is then applied, e.g. dolares 20,
    ''' tasadolar 1, gastospor 0.1 gives 22, and descuento 0.05 gives 20.9.
    ''' </summary>
    Public Function calcSiCosto() As Double
        Dim neto As Double
        If moneda = "E" Then
            neto = euros * (1 - eurosdescuento) * tasaeuros
            neto = neto * (1 + gastospor)
        ElseIf moneda = "D" Then
            neto = dolares * (1 - dolaresdescuento) * tasadolar * (1 + gastospor)
        Else
            neto = mb.SinIVA(costobruto, cnx.getPLUIVA(plu))
        End If
        Return neto * (1 - descuento)
    End Function
    Public Function calcCosto() As Double
        ' Adds the plu's tax back to calcSiCosto, so 20.9 at 12 becomes 23.408.
        Return calcSiCosto() * (1 + cnx.getPLUIVA(plu) / 100)
    End Function
    ''' <summary>
    ''' A zero setting treats margennominal as markup on cost, otherwise as a share of the price.
    ''' With costobon 100 and margennominal 0.25: 125 versus 100/0.75 = 133.33.
    ''' </summary>
    Public Function calcPrecio() As Double
        If cnx.glb.margensobreprecio = 0 Then
            Return costobon * (1 + margennominal)
        Else
            Return costobon / (1 - margennominal)
        End If
    End Function
    ''' <summary>
    ''' This is the inverse of calcPrecio, using stored precio and costo: 125 over 100 gives 0.25 on
    ''' cost, or 0.2 on price. A zero divisor yields Infinity or NaN rather than an error, since
    ''' these are Double divisions.
    ''' </summary>
    Public Function calcReal() As Double
        If cnx.glb.margensobreprecio = 0 Then
            Return (precio - costo) / costo
        Else
            Return (precio - costo) / precio
        End If
    End Function
End Class
