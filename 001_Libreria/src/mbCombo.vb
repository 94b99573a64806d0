''' <summary>
''' A user control that pairs a code box with a description box, turns a typed code or a search text
''' into a code and description pair, and reports that pair through the Seleccion event. Lookups run
''' in one of two modes. In the first, a table name set through tabla selects hard-coded columns. In
''' the second, a SELECT assigned through sql is split into clauses, and its first two columns
''' become the code and the description. Enter in the code box runs codigoBuscar for an exact match,
''' while Enter in the description box runs buscar, which tries an exact match first and otherwise
''' fills a frmResultados grid using a filter from cuando. The connection must be assigned before
''' any lookup, and criterio adds a condition to every query.
''' </summary>
Public Class mbCombo
    'coneccion 
    Private cnx As conexion
    Private dt As DataTable
    Private sTabla As String 'identifica la tabla 
    ''' <summary>
    ''' Extra condition added to the exact-match and search queries, either parenthesised and joined
    ''' with "and" or appended after " and ". In sql mode, buscar overwrites it with the WHERE
    ''' clause of sSQL.
    ''' </summary>
    Private sCriterio As String
    ''' <summary>
    ''' When not empty, this SELECT replaces the per-table queries in codigoBuscar and buscar.
    ''' </summary>
    Private sSQL As String

    ''' <summary>
    ''' Clears both boxes but leaves their colours and the labels as they are.
    ''' </summary>
    Public sub limpiar()
        txtDescripcion.Text = ""
        txtCodigo.Text = ""
    End sub
    ''' <summary>
    ''' The getter reads only the description box. Setting True paints both boxes MistyRose, and
    ''' while it is True both Enter handlers skip their lookups.
    ''' </summary>
    property soloLectura() as boolean
        get
            return txtDescripcion.ReadOnly
        end get
        set (byval value as boolean)
            if value = True Then
                txtDescripcion.BackColor = Color.MistyRose
                txtCodigo.BackColor = Color.MistyRose
            Else
            End If
            txtDescripcion.ReadOnly = value
            txtCodigo.ReadOnly = value
        End set
    End property

#Region "Propiedades "

    ''' <summary>
    ''' The lookup runs through this object, called as cnx(sConsulta), and the same object is handed
    ''' to the result grid, so it must be set before Enter is pressed.
    ''' </summary>
    WriteOnly property conexion() as conexion
    set (Byval value as conexion)
        cnx = value
    end set
    End Property
    WriteOnly property criterio() as string
        set (byval value as string)
            sCriterio = value
        end set
    End property

    property codigoTexto() as String
        get
           Return txtCodigo.Text
        end get
        set (Byval value as String)
            txtCodigo.text = value
        end set
    End property

    ''' <summary>
    ''' Returns 0 when the code text is not numeric, e.g. "" or "A12". Otherwise it returns the text
    ''' converted to Integer, so "0042" gives 42.
    ''' </summary>
    property codigoValor() as Integer
        get
            if IsNumeric(txtCodigo.Text) then 
             return txtCodigo.Text
            Else
             return 0
            end if

        end get
        set (Byval value as Integer)
            txtCodigo.text = value.ToString
        end set
    End property

    property descripcion() as String
        get
           Return txtDescripcion.Text
        end get
        set (byval value as string)
            txtDescripcion.Text = value
        end set
    end property

    property sql as string
        get
            sql = sSQL
        end get
        set (BYVal value as string)
            sSQL = value
        end set
    end property

    property tabla() As String
        get
            tabla = sTabla
        end get
        set(byval value As String)
            ' Lower-casing lets the Select Case blocks here and in codigoBuscar and buscar match
            ' any casing, e.g. "MAEPLU" becomes "maeplu". An unknown name keeps the current
            ' labels.
            sTabla = lcase(value)
            select case sTabla
                case "maeplu" 
                    lblCodigo.Text = "Código"
                    lblDescripcion.Text = "Producto"
                case "maetie" 
                    lblCodigo.Text = "Código"
                    lblDescripcion.Text = "Tienda/Bodega"
                case "maecli"
                    lblCodigo.Text = "Código"
                    lblDescripcion.Text = "Cliente"
                case "vclientes"
                    lblCodigo.Text = "Código"
                    lblDescripcion.Text = "Cliente"
            end select
        end set
    End property

    ''' <summary>
    ''' Untyped, so the get and set work on Object and the set assigns the value to the label text.
    ''' </summary>
    property descripcionTitulo()
        get
            return lblDescripcion.Text
        end get
        set(Byval value)
            lblDescripcion.Text = value
        end set
    end property

    property codigoTitulo()
        get
            return lblCodigo.Text
        end get
        set (byval value)
            lblCodigo.Text = value
        end set
    end property

    private sub txtDescripcion_GotFocus(sender As Object, e As EventArgs) handles txtDescripcion.GotFocus
        
    End sub

    ''' <summary>
    ''' When buscar succeeds through its exact-match path, no event has been raised yet, so the
    ''' raise here reports the result. On its grid paths, buscar has already raised Seleccion once
    ''' before returning.
    ''' </summary>
    private sub txtDescripcion_KeyDown(sender As Object, e As KeyEventArgs ) handles txtDescripcion.KeyDown
        if  e.KeyValue = Keys.Enter and  not soloLectura  then
            e.SuppressKeyPress = True
            if not buscar() then
               txtDescripcion.BackColor = Color.Coral
               txtCodigo.Text=""
            Else
                RaiseEvent Seleccion(txtCodigo.Text, txtDescripcion.Text)
            end if
        end if
    End sub

    private sub txtDescripcion_KeyPress(sender As Object, e As KeyPressEventArgs ) handles txtDescripcion.KeyPress
    End sub

    ''' <summary>
    ''' Builds the filter for the grid's mostrar from the search text, upper-casing it before
    ''' wrapping. Empty text yields only the parenthesised criterio, or "" when there is none. Text
    ''' starting with an operator becomes a comparison, text containing "+" becomes one LIKE per
    ''' term joined with AND, and anything else becomes one LIKE on sTabla.sCampo through
    ''' modLibreria.mb.textoLike.
    ''' </summary>
    Private Function cuando(sBuscar As String, sCampo as string) As String
        Dim sCriterio1 As String = ""
        Dim sFiltro As String = ""
        Dim sTermino As String = ""
        Dim iPosi As Integer = 0
        Dim chrOperadores() As Char = "=<>".ToCharArray()


        If sBuscar = "" Then
           sCriterio1 = sCriterio1 & iif(sCriterio = "","","(" &  sCriterio & ")")
        Else
           ' A single character cannot hold a two-character operator, so it always becomes a LIKE,
           ' even "=" or "<".
           If sBuscar.Length < 2 Then
              sCriterio1 = iif(sCriterio = "","","(" &  sCriterio & ") and ") & sTabla & "."  &  sCampo & " LIKE " & modLibreria.mb.textoLike(sBuscar.ToUpper)
           Else
              ' Only the first two characters are scanned. "a=b" therefore goes to the LIKE
              ' branches, while "x<5" enters here, finds no operator at its start in
              ' operadorSeparar, and ends as a LIKE of the whole text.
              If sBuscar.Substring(0,2).IndexOfAny(chrOperadores) <> -1 Then
                 ' For the PLU field, a leading "=" gives an exact match. For example, "=00123"
                 ' becomes sTabla.PLU= followed by mb.texto("00123").
                 if  Ucase(sCampo) = "PLU" and sBuscar.Substring(0,1) = "=" Then
                    sCriterio1 = iif(sCriterio = "","","(" &  sCriterio & ") and ") & sTabla & "."  &  sCampo & "=" & modLibreria.mb.texto(sBuscar.Substring(1).ToUpper)
                 Else
                    Dim sOperador As String = ""
                    Dim sValor As String = ""
                    ' Example: ">= 10" splits into ">=" and "10", which is numeric and stays bare,
                    ' giving campo>=10. "<>abc" gives the value "ABC", passed through mb.texto.
                    ' Unlike the other branches, an empty sTabla drops the "table." prefix here.
                    If operadorSeparar(sBuscar.ToUpper, sOperador, sValor) Then
                       sCriterio1 = iif(sCriterio = "","","(" &  sCriterio & ") and ") & iif(sTabla = "","",sTabla & ".")  &  sCampo & sOperador & valorComparar(sValor)
                    Else
                       sCriterio1 = iif(sCriterio = "","","(" &  sCriterio & ") and ") & sTabla & "."  &  sCampo & " LIKE " & modLibreria.mb.textoLike(sBuscar.ToUpper)
                    End If
                 End if
              Else
                  ' Every term must match. "tor+roj" gives a LIKE of textoLike("TOR") AND a LIKE
                  ' of textoLike("ROJ"), preceded by "(criterio) and " when criterio is set.
                  If sBuscar.IndexOf("+") <> -1 Then
                        sFiltro = sBuscar
                        iPosi = sFiltro.indexOf("+")
                        sCriterio1 = iif(sCriterio = "","","(" &  sCriterio & ") and ") 
                        ' The loop stops once the remainder is empty, so a trailing "+" as in "a+"
                        ' adds nothing, while "a++b" yields three terms, the middle one empty.
                        Do while sFiltro <> ""
                           If iPosi = -1   Then
                               sTermino = sFiltro
                               sFiltro =""
                           Else
                             sTermino = sFiltro.Substring(0,iPosi)
                             sFiltro = sFiltro.Substring(iPosi + 1)
                           End if
                           ' The first term follows the criterio prefix directly or starts the
                           ' string, and later terms are joined with " AND ".
                           If sCriterio1 = "" Or sCriterio1.EndsWith(") and ") Then
                               sCriterio1 = sCriterio1 & sTabla & "."  &  sCampo & " LIKE " & modLibreria.mb.textoLike(sTermino.ToUpper)
                           Else
                               sCriterio1 = sCriterio1 & " AND " & sTabla & "."  &  sCampo & " LIKE " & modLibreria.mb.textoLike(sTermino.ToUpper)
                           End if
                           iPosi = sFiltro.indexOf("+")
                        Loop
                  Else
                      sCriterio1 = iif(sCriterio = "","","(" &  sCriterio & ") and ") & sTabla & "."  &  sCampo & " LIKE " & modLibreria.mb.textoLike(sBuscar.ToUpper)
                  end if
              End if
           End If
        End if
        cuando = sCriterio1
    End Function

    ''' <summary>
    ''' Two-character operators are tried before "=", "&lt;" and "&gt;", so "&lt;=5" is read as
    ''' "&lt;=" and "5" rather than "&lt;" and "=5". The value is trimmed, and on False both ByRef
    ''' arguments are left unchanged.
    ''' </summary>
    Private Function operadorSeparar(sTexto As String, ByRef sOperador As String, ByRef sValor As String) As Boolean
        For Each sOp As String In New String() {"<>", "<=", ">=", "=", "<", ">"}
            If sTexto.StartsWith(sOp, StringComparison.Ordinal) Then
                sOperador = sOp
                sValor = sTexto.Substring(sOp.Length).Trim()
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Plain invariant-culture decimals with an optional sign and point, like "-3.5", go into the
    ''' query as typed. Anything else, including "1,000" or "1e3", goes through mb.texto.
    ''' </summary>
    Private Function valorComparar(sValor As String) As String
        Dim dNumero As Decimal
        If Decimal.TryParse(sValor, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, dNumero) Then
            Return sValor
        End If
        Return modLibreria.mb.texto(sValor)
    End Function

    ''' <summary>
    ''' Looks up a row whose code equals sBuscar and copies its code and description into the boxes.
    ''' With bSinEvento True, an empty description returns False before the boxes change. With
    ''' False, the boxes are filled first, then an empty description returns False, otherwise
    ''' Seleccion is raised. It also fails on an unknown table without sql, an sql that cannot be
    ''' split, or no rows.
    ''' </summary>
    Public Function codigoBuscar(Byval sBuscar As String, Byval bSinEvento As Boolean) As Boolean
        Dim sCampoCodigoAlias As String = ""
        Dim sCampoCodigo As String = ""
        Dim sCampoDescripcion As String = ""
        Dim sConsulta As String = ""
        Dim sOrderBy As String = ""
        Dim sHaving As String = ""
        Dim dtTemp As clsDataTable
        Dim sTodos As String
        Dim sDescripcion As String
        Dim sGroupBy As String
        Dim sFrom As String
        Dim sAliasCampo As String
        Dim sCamposTemp As String
        Dim sWhere As String
        Dim sLimit As String
        Dim sTablaCampo As String

        if sSQL = "" Then
            Select Case sTabla 
                case "maeplu"
                   sCampoCodigo = "plu"
                   sCampoDescripcion ="desclarga"
                   sConsulta = "select plu,desclarga from maeplu where plu=" & modLibreria.mb.texto(sBuscar) & If(sCriterio = "","", " and " & sCriterio)
                Case "maetie"
                   sCampoCodigo = "tienda"
                   sCampoDescripcion ="descripcion"
                   sConsulta = "select tienda,descripcion from maetie where tienda=" & modLibreria.mb.texto(sBuscar)  & If(sCriterio = "","", " and " & sCriterio)
                Case "maecli"
                   sCampoCodigo = "tarjeta"
                   sCampoDescripcion ="nombre"
                   sConsulta = "select tarjeta,nombre from maecli where tarjeta=" & modLibreria.mb.texto(sBuscar) & If(sCriterio = "","", " and " & sCriterio)
                Case "vclientes"
                   sCampoCodigo = "idcliente"
                   sCampoDescripcion ="nombre"
                   sConsulta = "select idcliente,nombre from vclientes where idcliente=" & modLibreria.mb.texto(sBuscar) & If(sCriterio = "","", " and " & sCriterio)
                Case Else
                   Return False
            End Select
            ' Table mode uses no aliases, so the code is read back by its column name.
            sCampoCodigoAlias = sCampoCodigo
        Else
           sTodos = ""
           sFrom = ""
           sWhere = ""
           sGroupBy = ""
           sHaving = ""
           sOrderBy = ""
           sLimit = ""
           ' GROUP BY, HAVING, ORDER BY and limit are parsed but left out of the exact-match
           ' query. Only the select list, FROM and WHERE are reused.
           If Not modLibreria.mb.tokenSplitSelectQuery(sSQL,sTodos,sFrom,sWhere, sGroupBy, sHaving, sOrderBy, sLimit) Then
               return False
           End if
           sCamposTemp = sTodos

           sTablaCampo = ""
           sAliasCampo = ""

           ' The first select-list field supplies the code column, and its alias, when present, is
           ' the name used to read the value from the result.
           Call modLibreria.mb.tokenPrimerCampo(sCamposTemp, sTablaCampo, sCampoCodigo, sAliasCampo)
           if sAliasCampo <> "" then
              sCampoCodigoAlias = sAliasCampo 
           else
              sCampoCodigoAlias = sCampoCodigo 
           end if
           ' The next call on sCamposTemp supplies the description column, read back by its alias
           ' when it has one.
           Call modLibreria.mb.tokenPrimerCampo(sCamposTemp, sTablaCampo, sCampoDescripcion, sAliasCampo)
           if sAliasCampo <> "" then
              sCampoDescripcion = sAliasCampo 
           end if

           ' For a maeplu source, text of up to 13 characters may match either the label column or
           ' the code column.
           if sFrom.ToLower = "maeplu" and sBuscar.Length <= 13 then
              sConsulta = "select " & sTodos & " from " & sFrom & " " & " where (label=" & modLibreria.mb.texto(sBuscar) & " or " & sCampoCodigo & "=" & modLibreria.mb.texto(sBuscar) & ")" _
                            & iif(sWhere = "","", " And " & sWhere)
           Else
              ' The comparison uses the unaliased code column name, since SQL does not accept
              ' select-list aliases in WHERE.
              sConsulta = "select " & sTodos & " from " & sFrom & " " & " where " & sCampoCodigo & "=" & modLibreria.mb.texto(sBuscar)  _
                 & iif(sWhere = "","", " and " & sWhere)
           End if
        End if


        dtTemp = new clsDataTable
        ' The fresh clsDataTable is replaced by the object cnx returns for the query, and fields
        ' are read from it by name.
        dtTemp = cnx(sConsulta)
        ' With no rows, the boxes are left untouched.
        if dtTemp.recordCount = 0 then
            Return False
        End if
        sDescripcion = dtTemp.fields(sCampoDescripcion).ToString()
        If bSinEvento = True then
            if sDescripcion = "" then Return False 

            txtCodigo.text =  dtTemp.fields( sCampoCodigoAlias).ToString
            txtDescripcion.text = sDescripcion
            return True
        Else
            txtCodigo.text =  dtTemp.fields( sCampoCodigoAlias).ToString
            txtDescripcion.text = sDescripcion

            if sDescripcion = "" then Return False 
            RaiseEvent Seleccion(txtCodigo.Text, txtDescripcion.Text)
            return True
        End if

    End Function
    ''' <summary>
    ''' An exact code match on the description text wins. Otherwise a frmResultados grid is filled
    ''' using cuando. Zero rows raise Seleccion with empty strings and return False. One row is
    ''' taken without showing the form. More rows open the form modally and take the values it
    ''' reports.
    ''' </summary>
    Private Function buscar() As Boolean
        Dim f As frmResultados
        Dim sTablaTemp As String = ""
        Dim sOrderBy As String = ""
        Dim sWhere As String = ""
        Dim sCampo As String = ""
        Dim sHaving As String = ""
        Dim sGroupBy As String = ""
        Dim sSelect As String = ""
        Dim sNumeroLimite As String = ""
        Dim sTabla2 As String = ""
        Dim sAlias As String = ""

        ' And evaluates both sides, so codigoBuscar runs, and may fill the boxes, even for empty
        ' text, while empty text still falls through to the grid.
        If codigoBuscar(txtDescripcion.Text, True) And txtDescripcion.Text <> "" Then  'se ejecuta buscar con el parametro 
            Return True
        End if
        
         f = New frmResultados()
         f.grd.estructuraBorrar
         f.grd.modoAsignar(mbGrid.modo.esCombo)
         ' Column 0 is the code and column 1 the description, matching the order of the first two
         ' colTextoAdd calls below.
         f.grd.codigoCol = 0
         f.grd.descripcionCol = 1

         sTablaTemp = ""
         sSelect = ""
         sWhere = ""
         sGroupBy = ""
         sHaving = ""
         sOrderBy = ""
         sNumeroLimite = ""

         f.grd.conexion = cnx
         If sSQL = "" Then
             sTablaTemp = sTabla
             Select Case sTabla
                Case "maeplu" 
                    f.grd.colTextoAdd(cnx.base,"maeplu", "plu", "Codigo", False, True)
                    f.grd.colTextoAdd(cnx.base,"maeplu", "desclarga", "Descripcion", False, True)
                    f.grd.colTextoAdd(cnx.base,"maeplu", "label", "Codigo de Barra", False, True)
                    dim dt As clsDataTable
                    Dim sTitulo  as string= ""
                    dt  =  new clsDataTable
                    ' For maeplu, each maetie row with disponible=1 adds a column, in tienda
                    ' order, showing that tienda's existencia for the row's plu. The header is
                    ' corta, or the first 10 characters of descripcion when corta is empty.
                    cnx.abrir(dt,"select * from maetie where disponible=1 order by tienda", False, False)
                    do while not dt.eof 
                        sTitulo = iif( "" & dt("corta") = "", modLibreria.mb.left(dt("descripcion"),10), dt("corta"))
                        f.grd.colQueryAdd("(select existencia from existencias_tienda where tienda=" & dt("Tienda") & " and existencias_tienda.plu=maeplu.plu)", sTitulo, True)
                        dt.moveNext 
                    loop
                    f.grd.mostrar("maeplu", cuando(txtDescripcion.text,"desclarga"), "", "")
                Case "maetie" 
                    f.grd.colTextoAdd(cnx.base,"maetie", "tienda", "Codigo", False, True)
                    f.grd.colTextoAdd(cnx.base,"maetie", "descripcion", "Descripcion", False, True)
                    f.grd.mostrar("maetie", cuando(txtDescripcion.text,"descripcion"), "", "")

                Case "maecli"
                    f.grd.colTextoAdd(cnx.base,"maecli", "tarjeta", "Codigo", False, True)
                    f.grd.colTextoAdd(cnx.base,"maecli", "nombre", "Nombre", False, True)
                    f.grd.mostrar("maecli", cuando(txtDescripcion.text,"nombre"), "", "")
                Case "vclientes"
                    f.grd.colTextoAdd(cnx.base,"vclientes", "idcliente", "Codigo", False, True)
                    f.grd.colTextoAdd(cnx.base,"vclientes", "nombre", "Nombre", False, True)
                    f.grd.mostrar("vclientes", cuando(txtDescripcion.text,"nombre"), "", "")
            End Select
        Else
            ' The first two select-list fields become the grid's code and description columns.
            ' When a field has no table prefix, the table comes from cnx.getTabla.
            if Not modLibreria.mb.tokenSplitSelectQuery(sSQL,sSelect,sTablaTemp,sWhere,sGroupBy,sHaving,sOrderBy,sNumeroLimite) then Return false

            sTabla2 = ""
            sCampo = ""
            sAlias = ""
            Call modLibreria.mb.tokenPrimerCampo(sSelect,sTabla2,sCampo,sAlias)
            if sTabla2 = "" then sTabla2 = cnx.getTabla(sSQL)
            f.grd.colTextoAdd(cnx.base, sTabla2, sCampo, sAlias, False, True)

            Call modLibreria.mb.tokenPrimerCampo(sSelect,sTabla2,sCampo,sAlias)
            if sTabla2 = "" Then sTabla2 = cnx.getTabla(sSQL)
            f.grd.colTextoAdd(cnx.base, sTabla2, sCampo, sAlias, False, True)
            ' A limit clause in sql is copied into the grid's limit box.
            if sNumeroLimite <> "" then f.grd.numLimite.Text=sNumeroLimite
            ' The sql's WHERE becomes criterio and the description field's table becomes sTabla,
            ' so cuando prefixes that table and ANDs the WHERE. Both values stay set after the
            ' call, and tabla then reads back the new table.
            criterio = sWhere
            sTabla = sTabla2
            ' sCampo holds the description field from the second tokenPrimerCampo call, so the
            ' search text filters that column.
            f.grd.mostrar(sTablaTemp, cuando(txtDescripcion.Text,sCampo), "", sOrderBy)
        End if

        if f.grd.registros = 0 then
            RaiseEvent Seleccion("", "")
            f.Dispose()
            f = Nothing
            Return False
        End If
        ' A single row is taken straight from the form's values without showing the form.
        if  f.grd.registros = 1 then
            txtCodigo.Text = f.sCodigoValor
            txtDescripcion.text = f.sDescripcionValor
            RaiseEvent Seleccion(txtCodigo.Text, txtDescripcion.Text)
            f.Close()
            f.Dispose()
            f = Nothing
            return true 'salio por exito 
        End if


        ' After the modal form closes, its values are copied however it was closed, and True is
        ' returned.
        f.ShowDialog()
        txtCodigo.Text = f.sCodigoValor
        txtDescripcion.text = f.sDescripcionValor
        RaiseEvent Seleccion(txtCodigo.Text, txtDescripcion.Text)
        f.close
        f.Dispose()
        f = Nothing
        Return True


    End Function
#End Region


    ''' <summary>
    ''' Raised with the code and description after a successful lookup, and with two empty strings
    ''' when a grid search finds nothing.
    ''' </summary>
    Public Event Seleccion(sCodigo As String, sDescripcion As String)
    Private Sub mbCombo_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub txtCodigo_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCodigo.KeyPress

        ' Replacing Enter with chr(0) swallows it. As in the description box, a read-only control
        ' ignores it. A successful lookup raises Seleccion from inside codigoBuscar.
        if e.KeyChar = ControlChars.Cr and not soloLectura then
            e.KeyChar =  chr(0)

            ' On failure the code box turns Coral and the description is cleared, while the typed
            ' code stays.
            if not codigoBuscar(txtCodigo.Text, false) Then
                txtCodigo.backColor = Color.Coral
                txtDescripcion.Text = ""
            end if
        End if

    End Sub

    Private Sub txtDescripcion_TextChanged(sender As Object, e As EventArgs) Handles txtDescripcion.TextChanged

    End Sub
End Class
