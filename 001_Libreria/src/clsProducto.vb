''' <summary>
''' Wraps one product's records: the maeplu master row, its detuni price row for one unit, the
''' maeuni unit row and a grid query row, all held in public data tables that the accessor methods
''' read. Callers first load maeplu through the default property or buscar, then getPrecios loads
''' the detuni row for a unit. The price, cost and margin functions read whatever detuni row is
''' current, so they depend on getPrecios having run. getSelectProductos builds the grid select,
''' from and where clauses, which buscar keeps in the shared fields and reuses. eliminar checks
''' dependent tables for references before deleting the product from each of its tables.
''' </summary>
Public Class clsProducto
    ''' <summary>
    ''' Connection set by the constructor; indexing it with a SQL string yields a clsDataTable, and
    ''' every query in this class relies on that.
    ''' </summary>
    Public cnx As conexion
    ''' <summary>
    ''' Current master row; getProducto and buscar replace it, and the flag and status readers read
    ''' it without checking eof, except fotoTiene.
    ''' </summary>
    Public adoMaePlu As New clsDataTable
    Public adoDETPLU As New clsDataTable
    Public adoMAEUNI As New clsDataTable
    ''' <summary>
    ''' Price row for the unit chosen in getPrecios; every price, cost and margin function reads its
    ''' columns.
    ''' </summary>
    Public adoDETUNI As New clsDataTable
    Public adoQUERY As New clsDataTable
    ''' <summary>
    ''' Grid clauses kept across buscar calls. For users of tipo 3 they are built once while sSelect
    ''' is empty; for other users they are rebuilt on each search.
    ''' </summary>
    Public sSelect As String
    Public sFrom As String
    Public sWhere As String
    Public sOrder As String
    Public sTitulo As String
    ''' <summary>
    ''' Function key used to find this product grid's rows in maegrd and maecat and the description
    ''' parts in getDescLarga.
    ''' </summary>
    Private Const kFuncion As String = "PRODUCTOS"
    Public msgError As String
    Public ReadOnly Property calculaGastos() As Double
        Get
            ' Gastos are the part of sicosto not covered by the converted dollar cost; e.g.
            ' sicosto 120, dolares 10 and tasadolar 8 give 120 - 80 = 40.
            Return adoDETUNI.valor("sicosto") - (adoDETUNI.valor("dolares") * adoDETUNI.valor("tasadolar"))
        End Get
    End Property
    ''' <summary>
    ''' Default indexed property with a side effect: it reloads adoMaePlu by exact PLU and reports
    ''' whether a row came back, so prod("123") both queries and loads.
    ''' </summary>
    Default Public ReadOnly Property getProducto(ByVal sPLU As String) As Boolean
        Get
            adoMaePlu = cnx("SELECT * from maeplu WHERE PLU = " & mb.texto(sPLU))
            If adoMaePlu.eof Then
                Return False
            End If
            Return True
        End Get
    End Property
    Public ReadOnly Property getPrecios(ByVal sPLU As String, ByVal unidad As Integer) As Boolean
        Get
            ' Repeats until a detuni row exists for this PLU and unit. When the row is missing, a
            ' zeroed row is written and the select runs again, so the property returns True with a
            ' row loaded.
            Do
                ' The master is loaded only when adoMaePlu is Nothing; a row already loaded is
                ' kept. A PLU that is not found only shows a message, and the price lookup still
                ' proceeds.
                If adoMaePlu Is Nothing Then
                    If Not getProducto(sPLU) Then
                        MsgBox("PLU (" & sPLU & "), no se encontró en MAEPLU", MsgBoxStyle.Critical)
                    End If
                End If
                adoDETUNI = cnx("SELECT * from detuni WHERE PLU = " & mb.texto(sPLU) & " AND UNIDAD = " & unidad)
                If Not adoDETUNI.eof Then
                    Exit Do
                End If
                ' The table and a condition on PLU and unit come first, then column/value pairs.
                ' Tipo is set to 3, every numeric column starts at zero and Moneda is empty, so
                ' the next pass of the loop finds this new row.
                cnx.ReplaceRegistro("detuni", "PLU=" & mb.texto(sPLU) & " AND UNIDAD = " & unidad, False, "", _
                                    "Plu", sPLU, _
                                    "Tipo", "3", _
                                    "Unidad", unidad, _
                                    "fob", "0", _
                                    "COSTO", "0", _
                                    "descuento", "0", _
                                    "PRECIO", "0", _
                                    "Tienda", "0", _
                                    "costobon", "0", _
                                    "MINIMO", "0", _
                                    "sicosto", "0", _
                                    "euros", "0", _
                                    "dolares", "0", _
                                    "tasaeuros", "0", _
                                    "tasadolar", "0", _
                                    "GASTOSPOR", "0", _
                                    "gastosval", "0", _
                                    "margen", "0", _
                                    "precioiva", "0", _
                                    "MARGENMINIMO", "0", _
                                    "Moneda", "")
            Loop
            ' The unit master row is read only after the price row exists; its eof is not checked
            ' here.
            adoMAEUNI = cnx("SELECT * from maeuni WHERE UNIDAD = " & unidad)
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Flags are stored as 'S'; any other value yields False.
    ''' </summary>
    Public Function usaFraccion() As Boolean
        If adoMaePlu("fraccion") = "S" Then
            Return True
        End If
        Return False
    End Function
    Public Function usaInventario() As Boolean
        If adoMaePlu("usainventario") = "S" Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' STATUS 0 or 1 allows purchasing. Statuses 2, 4 and 5 allow selling only, and 3 allows
    ''' neither.
    ''' </summary>
    Public Function SePuedeComprar() As Boolean
        If adoMaePlu.valor("STATUS") = 0 Or adoMaePlu.valor("STATUS") = 1 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Selling is allowed for STATUS 0, 2, 4 or 5; status 1 can only be bought.
    ''' </summary>
    Public Function sePuedeVender() As Boolean
        If adoMaePlu.valor("STATUS") = 0 Or adoMaePlu.valor("STATUS") = 2 Or adoMaePlu.valor("STATUS") = 4 Or adoMaePlu.valor("STATUS") = 5 Then
            Return True
        End If
        Return False
    End Function
    Public Function iva() As Double
        Return adoMaePlu.valor("IVA")
    End Function
    Public Function Status() As Double
        Return adoMaePlu.valor("STATUS")
    End Function
    '*****************************************************************
    ' Encabezado Precios
    '*****************************************************************

    Public Function euros() As Double
        Return adoDETUNI.valor("EUROS")
    End Function
    Public Function eurosdescuento() As Double
        Return adoDETUNI.valor("EUROSDESCUENTO")
    End Function
    Public Function EurosTasa() As Double
        Return adoDETUNI.valor("tasaeuros")
    End Function
    Public Function dolares() As Double
        Return adoDETUNI.valor("dolares")
    End Function
    Public Function dolaresdescuento() As Double
        Return adoDETUNI.valor("DOLARESDESCUENTO")
    End Function
    Public Function DolaresTasa() As Double
        Return adoDETUNI.valor("tasadolar")
    End Function
    Public Function gastospor() As Double
        Return adoDETUNI.valor("gastospor")
    End Function
    Public Function gastosval() As Double
        Return adoDETUNI.valor("gastosval")
    End Function
    ''' <summary>
    ''' Margin as an amount: precio minus the cost that costoparaprecio picks for the currency. A
    ''' zero price returns 0 rather than a negative margin; e.g. precio 50, COSTOBON 0 and COSTO 35
    ''' with a currency other than Q give 15.
    ''' </summary>
    Public Function margenval(ByVal moneda As String) As Double
        If precio() = 0 Then
            Return 0
        End If
        Return precio() - costoparaprecio(moneda)
    End Function
    Public Function precioiva() As Double
        Return adoDETUNI.valor("precioiva")
    End Function
    ''' <summary>
    ''' Gross cost before the discount fraction, computed as costo / (1 - descuento). A descuento of
    ''' 1 would divide by zero, so the stored value is returned instead.
    ''' </summary>
    Public Function costobruto() As Double
        If adoDETUNI.valor("costobruto") = 0 Then
            If adoDETUNI.valor("descuento") = 1 Then
                Return adoDETUNI.valor("costo")
            End If
            Return adoDETUNI.valor("costo") / (1 - adoDETUNI.valor("descuento"))
        Else
            If adoDETUNI.valor("descuento") = 1 Then
                Return adoDETUNI.valor("costobruto")
            End If
            ' A stored costobruto that disagrees with the recomputed value is ignored; e.g. costo
            ' 90 and descuento 0.1 give 100 even when costobruto holds 95.
            If adoDETUNI.valor("costobruto") <> adoDETUNI.valor("costo") / (1 - adoDETUNI.valor("descuento")) Then
                Return adoDETUNI.valor("costo") / (1 - adoDETUNI.valor("descuento"))
            End If
            Return adoDETUNI.valor("costobruto")
        End If
    End Function
    ''' <summary>
    ''' Same gross-up as costobruto applied to sicosto; e.g. sicosto 45 and descuento 0.25 give 60.
    ''' </summary>
    Public Function SICostoBruto() As Double
        Return adoDETUNI.valor("sicosto") / (1 - adoDETUNI.valor("descuento"))
    End Function
    ''' <summary>
    ''' Picks the cost base for pricing: COSTOBON when nonzero; otherwise 0 for moneda 'Q' and COSTO
    ''' for any other currency code. margenminimo checks for that 0 before dividing.
    ''' </summary>
    Public Function costoparaprecio(ByVal moneda As String) As Double
        If moneda = "Q" Then
            If adoDETUNI.valor("COSTOBON") = 0 Then
                Return 0
            End If
            Return adoDETUNI.valor("COSTOBON")
        Else
            If adoDETUNI.valor("COSTOBON") = 0 Then
                Return adoDETUNI.valor("COSTO")
            End If
            Return adoDETUNI.valor("COSTOBON")

        End If
    End Function
    Public Function costo() As Double
        Return adoDETUNI.valor("COSTO")
    End Function
    Public Function descuento() As Double
        Return adoDETUNI.valor("descuento")
    End Function
    Public Function sicosto() As Double
        Return adoDETUNI.valor("sicosto")
    End Function
    Public Function moneda() As String
        Return adoDETUNI("moneda")
    End Function
    ''' <summary>
    ''' A stored nominal margin of 0 or 100 is treated as unset, and MargenReal is computed from the
    ''' price and net cost instead.
    ''' </summary>
    Public Function margennominal(ByVal moneda As String) As Double
        ' http://localhost/bugtrac/view.php?id=134
        If adoDETUNI.valor("margennominal") = 0 Or adoDETUNI.valor("margennominal") = 100 Then
            ' lo genero del costo
            Return MargenReal(moneda)
        Else
            Return adoDETUNI.valor("MARGENNOMINAL")
        End If
    End Function
    ''' <summary>
    ''' For moneda 'Q' with a discount, the net cost is rebuilt as costobruto × (1 - descuento);
    ''' e.g. costo 90 and descuento 0.1 give costobruto 100 and a net cost of 90. Other currencies
    ''' return COSTO as stored.
    ''' </summary>
    Public Function CostoNeto(ByVal moneda As String) As Double
        If moneda = "Q" Then
            If descuento() = 0 Then
                Return costo()
            Else
                Return costobruto() * (1 - descuento())
            End If
        End If
        Return costo()
    End Function
    ''' <summary>
    ''' Same pattern on the sicosto columns for 'Q'. Other currencies strip IVA from COSTO through
    ''' mb.SinIVA with the maeplu IVA rate, so adoMaePlu must also be loaded.
    ''' </summary>
    Public Function SICostoNeto(ByVal moneda As String) As Double
        If moneda = "Q" Then
            If descuento() = 0 Then
                Return sicosto()
            Else
                Return SICostoBruto() * (1 - descuento())
            End If
        End If
        Return mb.SinIVA(costo(), iva())
    End Function
    Public Function precio() As Double
        Return adoDETUNI.valor("precio")
    End Function

    ''' <summary>
    ''' Dollar cost converted at tasadolar, with DOLARESDESCUENTO taken as a percentage; e.g.
    ''' dolares 10, descuento 20 and tasa 8 give 10 × 0.8 × 8 = 64. A zero rate returns 0.
    ''' </summary>
    Public Function costolocal() As Double
        If DolaresTasa() = 0 Then
            Return 0
        End If
        If dolaresdescuento() = 0 Then
            Return dolares() * DolaresTasa()
        Else
            Return dolares() * (1 - (dolaresdescuento() / 100)) * DolaresTasa()
        End If
    End Function
    ''' <summary>
    ''' When no minimum margin is stored, it is derived as a fraction, minimo / cost - 1; e.g.
    ''' minimo 115 over cost 100 gives 0.15. A zero cost returns 0 instead of dividing.
    ''' </summary>
    Public Function margenminimo(ByVal moneda As String) As Double
        If adoDETUNI.valor("MARGENMINIMO") = 0 Then
            If costoparaprecio(moneda) = 0 Then
                Return 0
            End If
            Return minimo() / costoparaprecio(moneda) - 1
        End If
        Return adoDETUNI.valor("MARGENMINIMO")
    End Function
    Public Function minimo() As Double
        Return adoDETUNI.valor("minimo")
    End Function
    Public Function MargenReal(ByVal moneda As String) As Double
        ' The last argument is True when the global margensobreprecio setting is nonzero.
        Return mb.GenerarMargenReal(precio(), CostoNeto(moneda), False, (cnx.glb.margensobreprecio <> 0))
    End Function
    Public Function IVAVal() As Double
        ' Tax portion of the stored price, computed by mb.SoloIVA with the maeplu IVA rate.
        Return mb.SoloIVA(precio(), iva())
    End Function
    ''' <summary>
    ''' Resolves a typed or scanned code in this order: maeplu.PLU, maeplu.label, detplu.label, and,
    ''' for positive numbers only, detplu abs(label) compared with the numeric value. A detplu hit
    ''' then loads maeplu by its PLU. When every lookup fails, adoMaePlu holds an empty result,
    ''' which eof reports.
    ''' </summary>
    Public Sub buscar(ByVal sCodigo As String, ByVal bSoloMaePlu As Boolean)
        cnx.abrir(adoMaePlu, "SELECT * from maeplu WHERE PLU=" & mb.texto(sCodigo), True, True)
        If adoMaePlu.eof Then
            cnx.abrir(adoMaePlu, "SELECT * from maeplu WHERE label=" & mb.texto(sCodigo), True, True)
            If adoMaePlu.eof Then
                cnx.abrir(adoDETPLU, "SELECT * from detplu WHERE label=" & mb.texto(sCodigo), True, True)
                If adoDETPLU.eof Then
                    ' este codigo se convierte en un entero y se busca en DETPLU.LABEL
                    If mb.esNumeroPositivo(sCodigo) Then
                        ' Numeric codes are compared by value through mb.Valor and abs(label), so
                        ' a label stored in another text form of the same number can still match.
                        cnx.abrir(adoDETPLU, "SELECT * from detplu WHERE abs(label)=" & mb.texto(mb.Valor(sCodigo)), False, False)
                        If Not adoDETPLU.eof Then
                            cnx.abrir(adoMaePlu, "SELECT * from maeplu WHERE PLU=" & mb.texto(adoDETPLU("PLU")), False, False)
                        End If
                    End If
                Else
                    cnx.abrir(adoMaePlu, "SELECT * from maeplu WHERE PLU=" & mb.texto(adoDETPLU("PLU")), False, False)
                End If
            End If
        End If
        ' User codigo 0 gets both view flags set to 0 on the shared user object;
        ' getSelectProductos then leaves out the price and cost columns for this user.
        If cnx.usr.codigo() = 0 Then
            ' supervisores
            cnx.usr.inventario.vercosto = 0
            cnx.usr.inventario.verprecio = 0
        End If
        If Not bSoloMaePlu Then
            ' The per-user detgrd layout is used only when the user codigo is nonzero.
            If cnx.usr.tipo = 3 Then
                If sSelect = "" Then
                    getSelectProductos(sSelect, sFrom, sWhere, sOrder, sTitulo, kFuncion, cnx.usr.codigo() <> 0)
                End If
            Else
                getSelectProductos(sSelect, sFrom, sWhere, sOrder, sTitulo, kFuncion, cnx.usr.codigo() <> 0)
            End If
            ' Narrows the grid query by appending " and" to sWhere, so sWhere must already hold a
            ' WHERE clause. The filter uses the code as given, not a PLU that was found through a
            ' label.
            cnx.abrir(adoQUERY, sSelect & sFrom & sWhere & " and maeplu.plu=" & mb.texto(sCodigo), False, False)
        End If

    End Sub
    Public Function eof() As Boolean
        Return adoMaePlu.eof
    End Function
    Public Function PLU() As String
        Return adoMaePlu("PLU")
    End Function
    Public Function desclarga() As String
        ' The empty-string prefix forces a String result from the column value.
        Return "" & adoMaePlu("desclarga")
    End Function
    Public ReadOnly Property usaTrazabilidad() As Boolean
        Get
            If "" & adoMaePlu("trazabilidad") = "S" Then
                Return True
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Builds the long description from the parts listed in maedescripcion, in orden. Each part's
    ''' Campo is matched to a maegrd title for this function, and the product's value in that row's
    ''' Llave column is looked up in its table. The text found there is appended with a space
    ''' between parts. Text beginning with 'S/' is skipped, and a part missing from maegrd shows a
    ''' message and is left out.
    ''' </summary>
    Public ReadOnly Property getDescLarga() As String
        Get
            Dim adoMaeDesc As New clsDataTable
            Dim adoMaeGrd As New clsDataTable
            Dim sTMP As String
            Dim sCampo As String
            Dim clsT As New clsString
            clsT.Clear()
            adoMaeDesc = cnx("select * from maedescripcion order by orden")
            While Not adoMaeDesc.eof
                adoMaeGrd = cnx("select * from maegrd where funcion=" & mb.texto(kFuncion) & " and titulo=" & mb.texto(adoMaeDesc("Campo")))
                If adoMaeGrd.eof Then
                    MsgBox("El campo[" & adoMaeDesc("Campo") & "] de la deficición de la descripción, no se encontró en MAEGRD", MsgBoxStyle.Critical)
                Else
                    sCampo = adoMaeGrd("Llave")
                    sTMP = cnx.executeString("select " & adoMaeGrd("Campo") & " from " & adoMaeGrd("tabla") & " where " & adoMaeGrd("Llave") & "=" & mb.texto(adoMaePlu.fields(sCampo))) & " "
                    If Left(UCase(sTMP), 2) <> "S/" Then
                        If clsT.Texto = "" Then
                            clsT.Add(sTMP)
                        Else
                            clsT.Add(" " & sTMP)
                        End If
                    End If
                End If
                adoMaeDesc.moveNext()
            End While
            Return clsT.Texto
        End Get
    End Property
    ''' <summary>
    ''' Deletes a product only when no movement, invoice, distribution sheet, customer order,
    ''' formula or physical count refers to it. Each hit adds a line to sErrores, and the function
    ''' then returns False without deleting anything. The optional prompt defaults to No.
    ''' </summary>
    Public Function eliminar(ByVal sPLU As String, ByVal bPreguntar As Boolean, ByRef sErrores As String) As Boolean
        eliminar = False
        Dim clsT As New clsString
        clsT.Clear()
        If bPreguntar Then
            If MsgBox("Está seguro de eliminar el código", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                Exit Function
            End If
        End If
        If cnx.executeScalar("select count(*) from detmov where plu=" & mb.texto(sPLU)) <> 0 Then
            clsT.Add("Este código tiene existencia" & vbCrLf)
        End If
        If Not cnx.executeScalar("select count(*) from hdettra where plu=" & mb.texto(sPLU)) = 0 Then
            clsT.Add("Este código tiene facturas" & vbCrLf)
        End If
        If cnx.executeScalar("select count(*) from hoja_detalle where plu=" & mb.texto(sPLU)) <> 0 Then
            clsT.Add("Este código existe en una hoja de distribución" & vbCrLf)
        End If
        If cnx.executeScalar("SELECT * from peddetped where plu=" & mb.texto(sPLU)) <> 0 Then
            clsT.Add("Este código existe un pedido de cliente" & vbCrLf)
        End If
        If cnx.executeScalar("SELECT * from detfor where envplu=" & mb.texto(sPLU)) <> 0 Then
            clsT.Add("Este código es parte de la formula de (" & sPLU & ")" & vbCrLf)
        End If
        If cnx.executeScalar("SELECT * from detfis where plu=" & mb.texto(sPLU)) <> 0 Then
            clsT.Add("Este código tiene datos en el inventario físico" & vbCrLf)
        End If
        If clsT.Largo <> 0 Then
            sErrores = clsT.Texto
            Exit Function
        End If
        ' maeplu is deleted first. A failed delete ends the function with False and leaves the
        ' later tables untouched.
        If Not cnx.executeNonQuery("DELETE from maeplu WHERE PLU = " & mb.texto(sPLU)) Then
            Exit Function
        End If
        If Not cnx.executeNonQuery("DELETE from detplu WHERE PLU = " & mb.texto(sPLU)) Then
            Exit Function
        End If
        If Not cnx.executeNonQuery("DELETE from detuni WHERE PLU = " & mb.texto(sPLU)) Then
            Exit Function
        End If
        If Not cnx.executeNonQuery("DELETE from detpro WHERE PLU = " & mb.texto(sPLU)) Then
            Exit Function
        End If
        If Not cnx.executeNonQuery("DELETE from detloc WHERE PLU = " & mb.texto(sPLU)) Then
            Exit Function
        End If
        If Not cnx.executeNonQuery("DELETE from detfor WHERE PLU = " & mb.texto(sPLU)) Then
            Exit Function
        End If
        If Not cnx.executeNonQuery("DELETE from maeexi WHERE PLU = " & mb.texto(sPLU)) Then
            Exit Function
        End If
        If Not cnx.executeNonQuery("DELETE from existencias_tienda WHERE plu=" & mb.texto(sPLU)) Then
            Exit Function
        End If
        Return True
    End Function
    ''' <summary>
    ''' Unlike the other maeplu flag readers, it checks eof first, so it can be called after a
    ''' failed search.
    ''' </summary>
    Public Function fotoTiene() As Boolean
        If eof() Then
            Return False
        End If
        If adoMaePlu("foto") = "S" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds the product grid from maegrd column definitions. Each visible column adds "expression
    ''' AS `Titulo`" to sSelect and a padded heading to sTitulo, marked '&lt;' when buscar is 'C'
    ''' and '&gt;' otherwise. With bUsaDetGrd, the user's detgrd rows decide visibility and order;
    ''' otherwise maegrd order is used. sFrom is a fixed join list unless maecat supplies one.
    ''' </summary>
    Public Sub getSelectProductos(ByRef sSelect As String, ByRef sFrom As String, ByRef sWhere As String, ByRef sOrder As String, ByRef sTitulo As String, ByVal sFuncion As String, Optional ByVal bUsaDetGrd As Boolean = True)
        Dim adoGrid As New clsDataTable
        Dim adoCAT As New clsDataTable
        Dim iPos As Integer
        Dim iAncho As Integer
        Dim sMAECampo As String
        Dim sMASK As String
        Dim sMAETabla As String
        Dim sMaestro As String
        sSelect = "SELECT "
        sTitulo = "   |"
        cnx.GRDPorUsuario(cnx.usr.codigo, sFuncion)

        If bUsaDetGrd Then
            adoGrid = cnx("SELECT * from maegrd INNER join detgrd USING(FUNCION,BASE,TABLA,LLAVE,CAMPO) " & _
                          "WHERE USUARIO = " & cnx.usr.codigo & " AND detgrd.VISIBLE <> 'N' AND maegrd.FUNCION = " & mb.texto(sFuncion) & " " & _
                          "ORDER BY detgrd.ORDEN")
        Else
            adoGrid = cnx("SELECT * from maegrd WHERE maegrd.FUNCION = " & mb.texto(sFuncion) & " " & _
                          "ORDER BY maegrd.ORDEN")

        End If

        With adoGrid
            While Not .eof
                ' Price columns are skipped unless the user may see prices, and cost columns
                ' unless the user may see costs. MARGEN and MARGENVAL appear in both lists, so
                ' they need both permissions.
                If adoGrid("Llave") = "PRECIO" Or adoGrid("Llave") = "PRECIODOLARES" Or adoGrid("Llave") = "MARGEN" Or _
                    adoGrid("Llave") = "MARGENVAL" Or adoGrid("Llave") = "IVA" Then
                    If Not cnx.usr.inventario.verprecio Then
                        GoTo siguiente1
                    End If
                End If
                If adoGrid("Llave") = "COSTO" Or adoGrid("Llave") = "EUROS" Or adoGrid("Llave") = "TASAEUROS" Or _
                    adoGrid("Llave") = "DOLARES" Or adoGrid("Llave") = "TASADOLARES" Or adoGrid("Llave") = "GASTOSPOR" Or _
                    adoGrid("Llave") = "GASTOSVAL" Or adoGrid("Llave") = "SICOSTO" Or adoGrid("Llave") = "MARGEN" Or _
                    adoGrid("Llave") = "MARGENVAL" Or adoGrid("Llave") = "MONEDA" Then
                    If Not cnx.usr.inventario.vercosto Then
                        GoTo siguiente1
                    End If
                End If

                If sSelect <> "SELECT " Then
                    sSelect = sSelect & ","
                End If

                If sTitulo <> "   |" Then
                    sTitulo = sTitulo & "|"
                End If
                sMASK = "" & !Mascara
                sMaestro = "" & !maESTRO
                ' Without a maestro, the column comes from its own tabla.campo. With a maestro,
                ' that table's DESPLIEGA column is selected, so the maestro table must be part of
                ' sFrom.
                If sMaestro = "" Then
                    sMAETabla = LCase(!tabla)
                    sMAECampo = LCase(!Campo)
                Else
                    sMAETabla = LCase(sMaestro)
                    sMAECampo = LCase(!DESPLIEGA)
                End If

                ' A formula, when present, replaces the table column. For tipo '%' it is wrapped
                ' and multiplied by 100; e.g. formula margen becomes (margen)*100.
                If "" & adoGrid("formula") <> "" Then
                    If sMASK = "" Then
                        If !tipo = "%" Then
                            sSelect = sSelect & "(" & adoGrid("formula") & ")*100 AS `" & !Titulo & "`"
                        Else
                            sSelect = sSelect & adoGrid("formula") & " AS `" & !Titulo & "`"
                        End If
                    Else
                        iPos = Len(sMASK) - InStr(sMASK, ".")
                        If !tipo = "%" Then
                            sSelect = sSelect & "(" & adoGrid("formula") & ")*100 AS `" & !Titulo & "`"
                        Else
                            sSelect = sSelect & adoGrid("formula") & " AS `" & !Titulo & "`"
                        End If
                    End If
                Else
                    If sMASK = "" Then
                        If !tipo = "%" Then
                            sSelect = sSelect & sMAETabla & "." & sMAECampo & "*100 AS `" & !Titulo & "`"
                        Else
                            sSelect = sSelect & sMAETabla & "." & sMAECampo & " AS `" & !Titulo & "`"
                        End If
                    Else
                        iPos = Len(sMASK) - InStr(sMASK, ".")
                        If !tipo = "%" Then
                            sSelect = sSelect & sMAETabla & "." & sMAECampo & "*100 AS `" & !Titulo & "`"
                        Else
                            sSelect = sSelect & sMAETabla & "." & sMAECampo & " AS `" & !Titulo & "`"
                        End If
                    End If
                End If
                ' The heading width is Ancho widened to the title length; e.g. Ancho 5 with the
                ' title 'Descripcion' gives 11.
                iAncho = CInt(!Ancho)
                If iAncho < Len(!Titulo) Then
                    iAncho = Len(!Titulo)
                End If
                If !buscar = "C" Then
                    sTitulo = sTitulo & "<" & mb.Espacio(!Titulo, iAncho, False)
                Else
                    sTitulo = sTitulo & ">" & mb.Espacio(!Titulo, iAncho, False)
                End If
' Target for skipped columns, so that the cursor still advances.
siguiente1:
                .moveNext()
            End While
        End With
        sFrom = " from maeplu " & _
                "LEFT join detuni ON maeplu.PLU = detuni.PLU " & _
                "LEFT join maeart ON maeplu.ARTICULO = maeart.ARTICULO " & _
                "LEFT join maecas ON maeplu.CASA = maecas.CASA " & _
                "LEFT join maedep ON maeplu.DEPTO = maedep.DEPTO " & _
                "LEFT join maeest ON maeplu.ESTILO = maeest.ESTILO " & _
                "LEFT join maelin ON maeplu.LINEA = maelin.LINEA " & _
                "LEFT join maemar ON maeplu.MARCA = maemar.MARCA " & _
                "LEFT join maepro ON maeplu.PROVEEDOR = maepro.PROVEEDOR " & _
                "LEFT join maetam ON maeplu.TAMANO = maetam.TAMANO " & _
                "LEFT join maevar ON maeplu.VARIEDAD = maevar.VARIEDAD " & _
                "LEFT join maeuni ON detuni.UNIDAD = maeuni.UNIDAD"
        ' A maecat row with a nonempty From replaces the whole join list, in lower case, with
        ' 'FROM ' prefixed.
        cnx.abrir(adoCAT, "SELECT * from maecat WHERE FUNCION = " & mb.texto(sFuncion), False, False)
        If Not adoCAT.eof Then
            If "" & adoCAT("From") <> "" Then
                sFrom = "FROM " & LCase(adoCAT("From"))
            End If
        End If
        ' Rows are limited to units with CONTENIDO 1. When the from list mentions detuni but not
        ' maeuni, the maeuni join is added first so the filter can run. When neither table
        ' appears, sWhere keeps the value the caller passed in.
        If InStr(LCase(sFrom), "maeuni") <> 0 Then
            sWhere = " WHERE maeuni.CONTENIDO = 1"
        Else
            If InStr(UCase(sFrom), "DETUNI") <> 0 Then
                sFrom = sFrom & " LEFT join maeuni ON detuni.UNIDAD=maeuni.UNIDAD"
                sWhere = " WHERE maeuni.CONTENIDO = 1"
            End If
        End If
    End Sub
    ''' <summary>
    ''' The connection has to be given at construction, because every query goes through it.
    ''' </summary>
    Public Sub New(ByVal con As conexion)
        MyBase.New()
        cnx = con
    End Sub
End Class
