' Looks up, creates and reads customer records against one of two schemas: when
' cnx.glb.activarcontabilidad is set, the accounting database's grudirectorio tables (joined to
' rdvd_venta_distribucion when cnx.glb.esDistribuidora is set), otherwise the local maecli table.
' A lookup such as buscar, getQuery, getConsulta, demeCliente or letCliente loads the customer
' into adoCTE, and buscar also fills adoVEN and adoRUT with the matching salesperson and route.
' The field accessors, the Cliente indexer and disponible then read those tables and the idCliente
' field, so a lookup has to run first. Creation methods compute or receive a code, insert rows
' with empty text fields, log a "cliente nuevo" event and call buscar so the new record is loaded.
' A second group of properties holds an address record filled by fichaLeer, and visitasLeer fills
' the visit-schedule fields.
Imports System.Windows.Forms
Imports MySql.Data
Imports MySql.Data.MySqlClient
Public Class clsCliente
    ''' <summary>
    ''' Set only by the constructor; every query, prompt, insert and configuration flag in the class
    ''' goes through it.
    ''' </summary>
    Dim cnx As conexion
    ''' <summary>
    ''' Code of the current customer. buscar, Add and nuevoAdd overwrite it, and disponible,
    ''' fichaLeer, visitasLeer, direccionCodigoPostalActual and hayFacturasVencidas read it, so
    ''' those methods act on whichever customer was looked up last.
    ''' </summary>
    Public idCliente As String
    ''' <summary>
    ''' Current customer row set; every lookup method replaces it, and the accessors read its
    ''' current row.
    ''' </summary>
    Dim adoCTE As New clsDataTable  'cliente
    ''' <summary>
    ''' Salesperson row for the current customer, loaded only by buscar; vendedorNombre reads it.
    ''' </summary>
    Dim adoVEN As New clsDataTable  'vendedor
    ''' <summary>
    ''' Route row for the current customer, loaded only by buscar; rutaNombre reads it.
    ''' </summary>
    Dim adoRUT As New clsDataTable  'ruta
    ''' <summary>
    ''' "S" makes demeCliente, letCliente, getcodigo and getNombre use maecli column names; any
    ''' other value selects grudirectorio. It is independent of the activarcontabilidad switch the
    ''' other methods use.
    ''' </summary>
    Public usaMAECLI As String
    ''' <summary>
    ''' Set by fichaLeer to True when no clientes_ficha row exists for idCliente, in which case the
    ''' address properties keep the fichaLimpiar defaults.
    ''' </summary>
    Public fichaEof As Boolean

    ''' <summary>
    ''' Loads the customer, salesperson and route for sIDCliente. A code containing "-" is also
    ''' matched against the NIT column in most branches, so one search can return several customers.
    ''' bRevisarDuplicados controls whether the accounting path asks the user to choose among them;
    ''' the maecli path always asks.
    ''' </summary>
    Public Sub buscar(ByVal sIDCliente As String, Optional ByVal bRevisarDuplicados As Boolean = True)
        'permite obtener informacion del cliente , indica a que ruta esta asociado, su lista de precios,
        '   vendedor asignado, direccion, Telefono, correo electronico,facturara a, etc.
        Dim sCodigo As String
        Dim sNIT As String
        Dim bDuplicados As Boolean
        Dim sql As New clsString
        ' An empty sCodigo marks that the duplicate scan has not yet seen a row.
        sCodigo = ""
        idCliente = sIDCliente
        If cnx.glb.activarcontabilidad Then
            ' Distributor customers take list, limit, salesperson and route from
            ' rdvd_venta_distribucion; the inner join drops directory entries that have no row
            ' there.
            If cnx.glb.esDistribuidora Then
                sql.Clear()
                sql.Add("select grudirectorio.codgrupo,")
                sql.Add("iddirectorio,coddirectorio as idcliente,")
                sql.Add("nombredirectorio as nombre,")
                sql.Add("direccion,")
                sql.Add("nit,")
                sql.Add("telefonooficina as telefono,")
                sql.Add("telefonomovil,")
                sql.Add("razonsocial as facturara,")
                sql.Add("rdvd_venta_distribucion.lista_precios as lista,")
                sql.Add("rdvd_venta_distribucion.limite_cr_cxc as limite,")
                sql.Add("0 as disponible,")
                sql.Add("rdvd_venta_distribucion.codvendedor,")
                sql.Add("email,")
                sql.Add("grudirectorio.dias_cr_cxc as dias_credito,")
                sql.Add("usa_sucursales,")
                sql.Add("rdvd_venta_distribucion.codruta as ruta,")
                sql.Add("grudirectorioclasifica.codclasifica ")
                sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".rdvd_venta_distribucion using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".grudirectorioclasifica using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".gruclasificaciones on grudirectorioclasifica.codgrupo=gruclasificaciones.codgrupo and grudirectorioclasifica.codclasifica=gruclasificaciones.codclasifica ")
                ' The distributor branch matches only the directory code, never the NIT.
                sql.Add("where gruclasificaciones.escliente=1 and grudirectorio.codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and grudirectorio.coddirectorio=" & mb.texto(idCliente))
            Else
                ' Without the distributor table the same fields come directly from grudirectorio
                ' columns, so the result has the same column names either way.
                sql.Clear()
                sql.Add("select grudirectorio.codgrupo,")
                sql.Add("iddirectorio,coddirectorio as idcliente,")
                sql.Add("nombredirectorio as nombre,")
                sql.Add("direccion,")
                sql.Add("nit,")
                sql.Add("telefonooficina as telefono,")
                sql.Add("telefonomovil,")
                sql.Add("razonsocial as facturara,")
                sql.Add("grudirectorio.lista_precios as lista,")
                sql.Add("grudirectorio.limite_cr_cxc as limite,")
                sql.Add("0 as disponible,")
                sql.Add("grudirectorio.codvendedor,")
                sql.Add("email,")
                sql.Add("grudirectorio.dias_cr_cxc as dias_credito,")
                sql.Add("usa_sucursales,")
                sql.Add("grudirectorio.codruta as ruta,")
                sql.Add("grudirectorioclasifica.codclasifica ")
                sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".grudirectorioclasifica using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".gruclasificaciones on grudirectorioclasifica.codgrupo=gruclasificaciones.codgrupo and grudirectorioclasifica.codclasifica=gruclasificaciones.codclasifica ")
                ' A code without "-" matches only coddirectorio; with "-" it also matches the NIT
                ' column, for example a text such as "1234567-8" finds the customer registered
                ' under that NIT.
                If InStr(idCliente, "-") = 0 Then
                    sql.Add("where gruclasificaciones.escliente=1 and grudirectorio.codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and grudirectorio.coddirectorio=" & mb.texto(idCliente))
                Else
                    sql.Add("where gruclasificaciones.escliente=1 and grudirectorio.codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and (grudirectorio.coddirectorio=" & mb.texto(idCliente) & " or grudirectorio.nit=" & mb.texto(idCliente) & ")")
                End If
            End If
            ' Because of the join to grudirectorioclasifica, one customer with two client
            ' classifications yields two rows with the same idcliente.
            adoCTE = cnx(sql.Texto)
            ' With no match, adoVEN and adoRUT still get queries limited to 0 rows, so they hold
            ' column layouts but no row and vendedorNombre and rutaNombre return "".
            If adoCTE.eof Then
                sql.Clear()
                sql.Add("select grudirectorio.codgrupo,grudirectorio.coddirectorio as codvendedor,grudirectorio.razonsocial as nombre ")
                sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".grudirectorioclasifica using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".gruclasificaciones on grudirectorioclasifica.codgrupo=gruclasificaciones.codgrupo and grudirectorioclasifica.codclasifica=gruclasificaciones.codclasifica ")
                sql.Add("where gruclasificaciones.tipo = 'EMPLEADOS' and gruclasificaciones.codclasifica = 'VENDEDORES' ")
                sql.Add("order by nombre")
                adoVEN = cnx(sql.Texto & " limit 0")

                adoRUT = cnx("select * from vrutas limit 0")
            Else
                ' More than one row is not enough to call it a duplicate: the scan below flags
                ' duplicates only when two rows carry different idcliente values, so several
                ' classification rows of one customer collapse to that single code.
                If adoCTE.recordCount > 1 And bRevisarDuplicados Then
                    bDuplicados = False
                    adoCTE.moveFirst()
                    ' Stops at the first row whose code differs from the first code seen; sNIT is
                    ' read but the loop decides only by code.
                    Do While Not adoCTE.eof
                        If sCodigo = "" Then
                            sCodigo = adoCTE("idCliente")
                            sNIT = adoCTE("nit")
                        Else
                            If sCodigo <> adoCTE("idCliente") Then
                                bDuplicados = True
                                Exit Do
                            End If
                        End If
                        adoCTE.moveNext()
                    Loop
                    ' Rewinds so the result is read from its first row when no duplicate is found.
                    adoCTE.moveFirst()
                    If bDuplicados Then
                        ' The scratch table name ends in the user's code, so each user gets their
                        ' own copy; it is dropped first so the create below does not fail on a
                        ' leftover table.
                        If cnx.executeNonQuery("drop table if exists tmpcliente" & cnx.usr.codigo) Then
                        End If
                        ' Builds the table from the query text that produced adoCTE, so the picker
                        ' lists exactly the rows that matched.
                        If cnx.executeNonQuery("create table tmpcliente" & cnx.usr.codigo & " " & adoCTE.source) Then
                        End If
                        ' getCombo shows idcliente and nombre from the scratch table and returns
                        ' the chosen code; an empty return is handled as a cancel.
                        idCliente = cnx.getCombo("Se encontraron varios clientes con el mismo NIT. Escoja uno", "Cliente", "select idcliente,nombre from tmpcliente" & cnx.usr.codigo, "Cliente", "C")
                        ' On cancel the reload runs with an empty code and the method returns
                        ' before salesperson and route are loaded, so adoVEN and adoRUT keep their
                        ' previous contents.
                        If idCliente = "" Then
                            MsgBox("Cancelado por el usuario", vbCritical)
                            adoCTE = cnx("select * from vclientes where idcliente=" & mb.texto(idCliente))
                            Return
                        Else
                            adoCTE = cnx("select * from vclientes where idcliente=" & mb.texto(idCliente))
                        End If
                    Else
                        ' All rows shared one code, so that code is used and the customer is
                        ' reloaded from vclientes.
                        idCliente = sCodigo
                        adoCTE = cnx("select * from vclientes where idcliente=" & mb.texto(idCliente))
                    End If
                End If
                ' When a duplicate check ran, adoCTE now comes from vclientes; the code,
                ' salesperson and route are read from whichever row set is current.
                idCliente = adoCTE("idCliente")
                sql.Clear()
                sql.Add("select grudirectorio.codgrupo,grudirectorio.coddirectorio as codvendedor,grudirectorio.razonsocial as nombre ")
                sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".grudirectorioclasifica using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".gruclasificaciones on grudirectorioclasifica.codgrupo=gruclasificaciones.codgrupo and grudirectorioclasifica.codclasifica=gruclasificaciones.codclasifica ")
                ' The salesperson must be a directory entry of the same group classified as
                ' VENDEDORES under EMPLEADOS; a code without such a classification leaves adoVEN
                ' empty.
                sql.Add("where gruclasificaciones.tipo = 'EMPLEADOS' and gruclasificaciones.codclasifica = 'VENDEDORES' and grudirectorio.codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and grudirectorio.coddirectorio=" & mb.texto(adoCTE("codVendedor")) & " ")
                sql.Add("order by nombre")
                adoVEN = cnx(sql.Texto)

                ' Route names come from vrutas, matched on the customer's route code.
                adoRUT = cnx("select * from vrutas where ruta=" & mb.texto(adoCTE("ruta")))
            End If
        Else
            ' maecli path: tarjeta is the customer code, and the select renames columns and adds
            ' constant 0 for usa_sucursales and dias_credito so the accessors read the same names
            ' as in the accounting path.
            If InStr(idCliente, "-") = 0 Then
                adoCTE = cnx("select `maecli`.`tarjeta` AS `idcliente`,`maecli`.`nombre` AS `nombre`,`maecli`.`direccion` AS `direccion`,`maecli`.`nit` AS `nit`,codvendedor,telefono,comercial as facturara,email,ruta,listap as lista,limite,disponible,0 as usa_sucursales,0 as dias_credito from `maecli` where tarjeta=" & mb.texto(idCliente))
            Else
                adoCTE = cnx("select `maecli`.`tarjeta` AS `idcliente`,`maecli`.`nombre` AS `nombre`,`maecli`.`direccion` AS `direccion`,`maecli`.`nit` AS `nit`,codvendedor,telefono,comercial as facturara,email,ruta,listap as lista,limite,disponible,0 as usa_sucursales,0 as dias_credito from `maecli` where tarjeta=" & mb.texto(idCliente) & " or nit=" & mb.texto(idCliente))
                ' No bRevisarDuplicados check here: any second match triggers the picker.
                If adoCTE.recordCount > 1 Then
                    ' The picker repeats until a code is chosen; a cancel only shows a message and
                    ' asks again.
                    Do
                        idCliente = cnx.getCombo("Se encontraron varios clientes con el mismo NIT. Escoja uno", "Cliente", adoCTE.source, "Cliente", "C")
                        If idCliente <> "" Then Exit Do
                        MsgBox("Debe escoger un cliente", vbCritical)
                    Loop
                    ' Reloads by tarjeta only, so exactly the chosen customer is left in adoCTE.
                    adoCTE = cnx("select `maecli`.`tarjeta` AS `idcliente`,`maecli`.`nombre` AS `nombre`,`maecli`.`direccion` AS `direccion`,`maecli`.`nit` AS `nit`,codvendedor,telefono,comercial as facturara,email,ruta,listap as lista,limite,disponible,0 as usa_sucursales,0 as dias_credito from `maecli` where tarjeta=" & mb.texto(idCliente))
                End If
            End If
            ' Salesperson and route lookups run only when a customer row exists; otherwise both
            ' get empty layouts as in the accounting path.
            If adoCTE.eof Then
                adoVEN = cnx("select * from vvendedores limit 0")

                adoRUT = cnx("select * from vrutas limit 0")
            Else
                idCliente = adoCTE("idCliente")
                ' Here the salesperson comes from vvendedores by code rather than from the
                ' directory classification.
                adoVEN = cnx("select * from vvendedores where codvendedor=" & mb.texto(adoCTE("codVendedor")))

                adoRUT = cnx("select * from vrutas where ruta=" & mb.texto(adoCTE("ruta")))
            End If
        End If
    End Sub
    ''' <summary>
    ''' True when no customer row is loaded; callers should check it before using accessors that
    ''' read adoCTE directly.
    ''' </summary>
    Public Function eof() As Boolean
        eof = adoCTE.eof
    End Function
    ''' <summary>
    ''' Creates an empty customer with code sIDCliente in the active schema, asks for its
    ''' classification in the accounting schema, logs the event and reloads it through buscar. The
    ''' return value is the result of the last insert that ran.
    ''' </summary>
    Public Function Add(ByVal sIDCliente As String) As Boolean
        Dim sClasifica As String
        Dim sNIT As String
        Add = False
        sNIT = ""
        ' Reads idCliente before it is overwritten: if the previous search text contained "-" (a
        ' NIT search), that text becomes the new customer's NIT. Calling buscar with the NIT and
        ' then Add with a new code therefore carries the NIT over.
        If InStr(idCliente, "-") Then sNIT = idCliente
        idCliente = sIDCliente
        If cnx.glb.activarcontabilidad Then
            If cnx.glb.esDistribuidora Then
                ' Distributors get rows in both grudirectorio and rdvd_venta_distribucion; the
                ' credit limit goes to the latter from the cash register's cxc_limite. Add keeps
                ' only the second insert's result.
                Add = cnx.executeNonQuery("insert into " & cnx.glb.getContaBase & ".grudirectorio set codgrupo=" & mb.texto(cnx.glb.codgrupo) & ",coddirectorio=" & mb.texto(idCliente) & ",nombredirectorio='',razonsocial='',direccion='',telefonooficina='',nit=" & mb.texto(sNIT) & ",email='',observa='',dias_cr_cxc=0")
                Add = cnx.executeNonQuery("insert into " & cnx.glb.getContaBase & ".rdvd_venta_distribucion set codgrupo=" & mb.texto(cnx.glb.codgrupo) & ",coddirectorio=" & mb.texto(idCliente) & ",limite_cr_cxc=" & cnx.caj.cxc_limite)
            Else
                ' Outside the distributor case the directory row is inserted only if the code is
                ' not already present, so Add can also attach a classification to an existing
                ' entry.
                If cnx.executeScalar("select count(*) from  " & cnx.glb.getContaBase & ".grudirectorio where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente)) = 0 Then
                    Add = cnx.executeNonQuery("insert into " & cnx.glb.getContaBase & ".grudirectorio set observa='',codgrupo=" & mb.texto(cnx.glb.codgrupo) & ",coddirectorio=" & mb.texto(idCliente) & ",nombredirectorio='',razonsocial='',direccion='',telefonooficina='',nit=" & mb.texto(sNIT) & ",email='',limite_cr_cxc=" & cnx.caj.cxc_limite & ",dias_cr_cxc=0")
                End If
            End If
            ' Repeats until a classification is chosen, because every client needs a
            ' grudirectorioclasifica row to appear in buscar's inner joins.
            Do While True
                sClasifica = cnx.getCombo("Ingrese la clasificación del cliente", "Clientes", "select codclasifica,descripcion from vgruclasificaciones where escliente=1 and codgrupo=" & mb.texto(cnx.glb.codgrupo), "Clasificaciones", "C")
                If sClasifica <> "" Then Exit Do
            Loop
            ' Without this row, buscar's join on grudirectorioclasifica and gruclasificaciones
            ' would not find the new customer.
            Add = cnx.executeNonQuery("insert into " & cnx.glb.getContaBase & ".grudirectorioclasifica set codgrupo=" & mb.texto(cnx.glb.codgrupo) & ",coddirectorio=" & mb.texto(idCliente) & ",codclasifica=" & mb.texto(sClasifica))
        Else
            ' maecli path: one row holds everything, with the register's default limit and
            ' disponible 0.
            Add = cnx.executeNonQuery("insert into maecli set tarjeta=" & mb.texto(idCliente) & ",nombre='',direccion='',telefono='',nit=" & mb.texto(sNIT) & ",email='',comercial='',limite=" & cnx.caj.cxc_limite & ",disponible=0")
        End If
        ' Logs the creation for the store and register, with the text wrapped in font markup by
        ' mb.htmlFont.
        cnx.msg.evento("cliente nuevo", cnx.caj.tienda, CInt(cnx.caj.caja), mb.htmlFont("Cliente Nuevo " & idCliente, "Courier New", "1", "black"), cnx.usr.codigo)
        ' Reloads through buscar so adoCTE, adoVEN and adoRUT describe the new customer.
        buscar(idCliente)
    End Function
    ''' <summary>
    ''' Returns "" when buscar found no salesperson, so callers never read a column from an empty
    ''' set.
    ''' </summary>
    Public Function vendedorNombre() As String
        If adoVEN.eof Then
            vendedorNombre = ""
        Else
            vendedorNombre = "" & adoVEN("nombre")
        End If
    End Function

    ''' <summary>
    ''' vendedor, ruta and dias_credito read adoCTE without an eof check, so they need a loaded row;
    ''' prefixing "" converts the field value to a string.
    ''' </summary>
    Public Function vendedor() As String
        vendedor = "" & adoCTE("codVendedor")
    End Function
    Public Function ruta() As String
        ruta = "" & adoCTE("ruta")
    End Function

    ''' <summary>
    ''' In the maecli schema this column is the constant 0 from the select.
    ''' </summary>
    Public Function dias_credito() As Double
        dias_credito = adoCTE("dias_credito")
    End Function
    ''' <summary>
    ''' Returns "" when buscar found no matching route.
    ''' </summary>
    Public Function rutaNombre() As String
        If adoRUT.eof Then
            rutaNombre = ""
        Else
            rutaNombre = "" & adoRUT("nombre")
        End If
    End Function

    ''' <summary>
    ''' Direccion, eMail, nombre, nit and telefono all trim the column value after converting it to
    ''' a string.
    ''' </summary>
    Public Function Direccion() As String
        Direccion = Trim("" & adoCTE("Direccion"))
    End Function
    Public Function eMail() As String
        eMail = Trim("" & adoCTE("eMail"))
    End Function
    ''' <summary>
    ''' Uses the customer name when the billing name is blank, so documents always carry some name.
    ''' </summary>
    Public Function facturarA() As String
        If Trim("" & adoCTE("facturarA")) = "" Then
            facturarA = nombre()
        Else
            facturarA = Trim("" & adoCTE("facturarA"))
        End If
    End Function
    Public Function nombre() As String
        nombre = Trim("" & adoCTE("nombre"))
    End Function
    Public Function nit() As String
        nit = Trim("" & adoCTE("nit"))
    End Function
    Public Function telefono() As String
        telefono = Trim("" & adoCTE("telefono"))
    End Function
    Public Function celular() As String
        ' Only buscar's accounting queries select telefonomovil; the maecli select and getQuery do
        ' not include that column.
        celular = Trim("" & adoCTE("telefonomovil"))
    End Function
    ''' <summary>
    ''' Always 0 in the maecli schema because that query selects a constant.
    ''' </summary>
    Public Function usa_sucursales() As Integer
        usa_sucursales = mb.Valor(adoCTE("usa_sucursales"))
    End Function

    ''' <summary>
    ''' Credit limit from rdvd_venta_distribucion, grudirectorio or maecli, depending on which
    ''' lookup filled adoCTE.
    ''' </summary>
    Public Function limite() As Double
        limite = mb.Valor(adoCTE("limite"))
    End Function
    ''' <summary>
    ''' Price list number; in the maecli schema it comes from listap.
    ''' </summary>
    Public Function Lista() As Integer
        Lista = mb.Valor(adoCTE("Lista"))
    End Function
    ''' <summary>
    ''' Computes the credit still available to idCliente. In the accounting schema it is the credit
    ''' limit minus the running balance of its current-account movements, read remotely or locally;
    ''' in the maecli schema it is the limit minus CXC payments since a configured start date. The
    ''' Double result starts at 0, which is what a branch that assigns nothing returns.
    ''' </summary>
    Public Function disponible() As Double
        Dim sql As New clsString
        Dim sMonto As Double
        If cnx.glb.activarcontabilidad Then
            ' A remote branch queries the warehouse server through the bodega methods and chooses
            ' the table by whether rdvd_venta_distribucion exists there, not by esDistribuidora.
            If cnx.esSucursalRemota Then
                ' A zero limit short-circuits to 0 available without any query.
                If limite() = 0 Then
                    disponible = 0
                Else
                    ' No movements with usactacorriente 'C' means the available amount is just the
                    ' limit, read directly.
                    If cnx.bodegaExecuteScalar("select count(*) from " & cnx.glb.getContaBase & ".transacciones where usactacorriente='C' and codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente)) = 0 Then
                        If cnx.bodegaExisteTabla(cnx.glb.getContaBase & ".rdvd_venta_distribucion") Then
                            disponible = cnx.bodegaExecuteScalar("select limite_cr_cxc from " & cnx.glb.getContaBase & ".rdvd_venta_distribucion where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente))
                        Else
                            disponible = cnx.bodegaExecuteScalar("select limite_cr_cxc from " & cnx.glb.getContaBase & ".grudirectorio where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente))
                        End If
                    Else
                        If cnx.bodegaExisteTabla(cnx.glb.getContaBase & ".rdvd_venta_distribucion") Then
                            sql.Clear()
                            ' CXCMOVDE rows add to the balance and every other movement type
                            ' subtracts. Example: limit 5000, a CXCMOVDE of 1200 and another
                            ' movement of 200 give a balance of 1000 and 4000 available.
                            sql.Add("select rdvd_venta_distribucion.limite_cr_cxc-sum(if(filectacorriente is null,0,if(filectacorriente='CXCMOVDE',valordocml,-valordocml))) as disponible ")
                            sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                            sql.Add("left join " & cnx.glb.getContaBase & ".rdvd_venta_distribucion using(codgrupo,coddirectorio) ")
                            sql.Add("left join " & cnx.glb.getContaBase & ".transacciones using(codgrupo,coddirectorio) ")
                            ' The left join leaves a null usactacorriente when there are no
                            ' movements; accepting null keeps the customer row, and its null
                            ' filectacorriente counts as 0.
                            sql.Add("where (usactacorriente is null or usactacorriente='C') and codgrupo=" & mb.texto(cnx.glb.codgrupo) & " And coddirectorio=" & mb.texto(idCliente) & " ")
                            sql.Add("group by grudirectorio.codgrupo,grudirectorio.coddirectorio")
                        Else
                            sql.Clear()
                            sql.Add("select grudirectorio.limite_cr_cxc-sum(if(filectacorriente is null,0,if(filectacorriente='CXCMOVDE',valordocml,-valordocml))) as disponible ")
                            sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                            sql.Add("left join " & cnx.glb.getContaBase & ".transacciones using(codgrupo,coddirectorio) ")
                            sql.Add("where (usactacorriente is null or usactacorriente='C') and codgrupo=" & mb.texto(cnx.glb.codgrupo) & " And coddirectorio=" & mb.texto(idCliente) & " ")
                            sql.Add("group by grudirectorio.codgrupo,grudirectorio.coddirectorio")
                        End If
                        disponible = cnx.bodegaExecuteScalar(sql.Texto)
                    End If
                End If
            Else
                ' Local path: same two cases as the remote one, but the table is chosen by
                ' esDistribuidora.
                If cnx.executeScalar("select count(*) from " & cnx.glb.getContaBase & ".transacciones where usactacorriente='C' and codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente)) = 0 Then
                    If cnx.glb.esDistribuidora Then
                        disponible = cnx.executeScalar("select limite_cr_cxc from " & cnx.glb.getContaBase & ".rdvd_venta_distribucion where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente))
                    Else
                        disponible = cnx.executeScalar("select limite_cr_cxc from " & cnx.glb.getContaBase & ".grudirectorio where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente))
                    End If
                Else
                    If cnx.glb.esDistribuidora Then
                        sql.Clear()
                        sql.Add("select rdvd_venta_distribucion.limite_cr_cxc-sum(if(filectacorriente is null,0,if(filectacorriente='CXCMOVDE',valordocml,-valordocml))) as disponible ")
                        sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                        sql.Add("left join " & cnx.glb.getContaBase & ".rdvd_venta_distribucion using(codgrupo,coddirectorio) ")
                        sql.Add("left join " & cnx.glb.getContaBase & ".transacciones using(codgrupo,coddirectorio) ")
                        sql.Add("where (usactacorriente is null or usactacorriente='C') and codgrupo=" & mb.texto(cnx.glb.codgrupo) & " And coddirectorio=" & mb.texto(idCliente) & " ")
                        sql.Add("group by grudirectorio.codgrupo,grudirectorio.coddirectorio")
                    Else
                        sql.Clear()
                        sql.Add("select grudirectorio.limite_cr_cxc-sum(if(filectacorriente is null,0,if(filectacorriente='CXCMOVDE',valordocml,-valordocml))) as disponible ")
                        sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                        sql.Add("left join " & cnx.glb.getContaBase & ".transacciones using(codgrupo,coddirectorio) ")
                        sql.Add("where (usactacorriente is null or usactacorriente='C') and codgrupo=" & mb.texto(cnx.glb.codgrupo) & " And coddirectorio=" & mb.texto(idCliente) & " ")
                        sql.Add("group by grudirectorio.codgrupo,grudirectorio.coddirectorio")
                    End If
                    disponible = cnx.executeScalar(sql.Texto)
                End If
            End If
        Else
            ' With a zero limit nothing is assigned and the result stays 0.
            If mb.Valor(adoCTE("limite")) <> 0 Then
                ' Sums payments whose form of payment has aplicacxc=1 for this store and customer
                ' from the register's disponible_fecha_inicial onward. Example: limit 2000 and
                ' payments of 750 leave 1250.
                sMonto = cnx.executeScalar("select sum(monto) from hmaetra inner join hdetmed using(tienda,caja,tipo,serie,transac) inner join formas_pago using(media) where formas_pago.aplicacxc=1 and hmaetra.tienda=" & cnx.caj.tienda & " and hmaetra.tarjeta=" & mb.texto(idCliente) & " and hmaetra.fecha>=" & mb.fecha(cnx.caj.disponible_fecha_inicial))
                disponible = mb.Valor(adoCTE("limite")) - sMonto
            End If
        End If
    End Function

    ''' <summary>
    ''' Lets the user pick a customer from a list and loads the full raw row into adoCTE. Unlike
    ''' buscar, the columns keep their table names (TARJETA, NOMBRE or the grudirectorio columns),
    ''' which is what getcodigo and getNombre expect. Returns False only on cancel.
    ''' </summary>
    Public Function demeCliente() As Boolean
        Dim sSQL As String
        Dim sCodigo As String
        demeCliente = False
        If usaMAECLI = "S" Then
            sSQL = "SELECT TARJETA AS CODIGO,NOMBRE, NIT from maecli"
            sCodigo = cnx.getCombo("Ingrese el Cliente", "Documentos", sSQL, "Cliente", "C")
            ' Both an empty return and "0" count as a cancel.
            If sCodigo = "" Or sCodigo = "0" Then Exit Function
            adoCTE = cnx("SELECT * from maecli WHERE TARJETA = " & mb.texto(sCodigo))
            If adoCTE.eof Then
                MsgBox("Existe un problema con los valores DEFAULT en la tabla MAECLI, repórtelo inmediatamente", vbCritical)
            End If
        Else
            ' The database name comes from cnx.glb.odbcconta through mb.getODBC; only directory
            ' entries with a client classification are listed, and DISTINCTROW keeps customers
            ' with several classifications from appearing twice.
            sSQL = "SELECT DISTINCTROW grudirectorio.CODDIRECTORIO AS CODIGO,grudirectorio.RAZONSOCIAL AS NOMBRE, NIT from " & mb.getODBC("DATABASE", cnx.glb.odbcconta) & ".grudirectorio INNER join " & mb.getODBC("DATABASE", cnx.glb.odbcconta) & ".grudirectorioclasifica USING(CODGRUPO,CODDIRECTORIO) INNER join " & mb.getODBC("DATABASE", cnx.glb.odbcconta) & ".gruclasificaciones ON gruclasificaciones.CODGRUPO=grudirectorioclasifica.CODGRUPO AND gruclasificaciones.CODCLASIFICA=grudirectorioclasifica.CODCLASIFICA WHERE gruclasificaciones.escliente=1"
            sCodigo = cnx.getCombo("Ingrese el Cliente", "Documentos", sSQL, "Cliente", "C")
            If sCodigo = "" Or sCodigo = "0" Then Exit Function
            ' The column list is read from the grudirectorio layout itself, so the select names
            ' every column explicitly.
            adoCTE = cnx("SELECT " & grudirectorioCampos() & " from " & mb.getODBC("DATABASE", cnx.glb.odbcconta) & ".grudirectorio WHERE CODDIRECTORIO = " & mb.texto(sCodigo))
            If adoCTE.eof Then
                MsgBox("Existe un problema con los valores DEFAULT en la tabla grudirectorio, repórtelo inmediatamente", vbCritical)
            End If
        End If
        ' Reached even after the missing-row message, so True means a code was chosen, not that a
        ' row was loaded.
        demeCliente = True
    End Function
    ''' <summary>
    ''' Returns grudirectorio's column names as a comma-separated list, for example "a,b,c" for
    ''' three columns, or "" if the table had none.
    ''' </summary>
    Public Function grudirectorioCampos() As String
        Dim rs As New clsDataTable
        Dim i As Integer
        Dim sql As New clsString
        sql.Clear()
        ' A query limited to 0 rows returns only the column layout, which is all this loop needs.
        rs = cnx("select * from " & cnx.glb.getContaBase & ".grudirectorio limit 0")
        For i = 0 To rs.Columns.Count - 1
            ' Checking the length first avoids a leading comma before the first name.
            If sql.Largo = 0 Then
                sql.Add(rs.Columns(i).ColumnName)
            Else
                sql.Add("," & rs.Columns(i).ColumnName)
            End If
        Next
        rs = Nothing
        grudirectorioCampos = sql.Texto
    End Function
    ''' <summary>
    ''' Indexer returning any column of the current customer as a clsRegItem. Dato is "" when
    ''' nothing is loaded, when there is no current row or when the value is DBNull, so it never
    ''' fails on an empty lookup the way the direct accessors can.
    ''' </summary>
    Default Public ReadOnly Property Cliente(ByVal Campo As String) As clsRegItem
        Get
            Dim o As New clsRegItem
            With o
                .nombre = Campo
                If adoCTE Is Nothing Then
                    .Dato = ""
                Else
                    If adoCTE.eof Then
                        .Dato = ""
                    Else
                        If IsDBNull(adoCTE.Fields(Campo)) Then
                            .Dato = ""
                        Else
                            .Dato = adoCTE.Fields(Campo)
                        End If
                    End If
                End If
            End With
            Return o
        End Get
    End Property
    ''' <summary>
    ''' Returns the customer code under the column name that matches usaMAECLI, with the same
    ''' empty-value handling as the indexer. It fits the raw rows loaded by demeCliente and
    ''' letCliente, whose columns keep these names.
    ''' </summary>
    Public Function getcodigo() As clsRegItem
        Dim o As New clsRegItem
        With o
            If usaMAECLI = "S" Then
                .nombre = "TARJETA"
            Else
                .nombre = "CODDIRECTORIO"
            End If
            If adoCTE Is Nothing Then
                .Dato = ""
            Else
                If adoCTE.eof Then
                    .Dato = ""
                Else
                    If IsDBNull(adoCTE.Fields(.nombre)) Then
                        .Dato = ""
                    Else
                        .Dato = adoCTE.Fields(.nombre)
                    End If
                End If
            End If
        End With
        Return o
    End Function
    ''' <summary>
    ''' Same as getcodigo but for the name: NOMBRE in maecli, RAZONSOCIAL in grudirectorio.
    ''' </summary>
    Public Function getNombre() As clsRegItem
        Dim o As New clsRegItem
        With o
            If usaMAECLI = "S" Then
                .nombre = "NOMBRE"
            Else
                .nombre = "RAZONSOCIAL"
            End If
            If adoCTE Is Nothing Then
                .Dato = ""
            Else
                If adoCTE.eof Then
                    .Dato = ""
                Else
                    If IsDBNull(adoCTE.Fields(.nombre)) Then
                        .Dato = ""
                    Else
                        .Dato = adoCTE.Fields(.nombre)
                    End If
                End If
            End If
        End With
        Return o
    End Function
    ''' <summary>
    ''' Replaces the customer row set with a new, empty clsDataTable.
    ''' </summary>
    Public Sub limpiarCliente()
        adoCTE = New clsDataTable
    End Sub
    ''' <summary>
    ''' Loads the raw row for a known code, like demeCliente without the picker. Returns False,
    ''' after a message, when the code has no row.
    ''' </summary>
    Public Function letCliente(ByVal sCodigo As String) As Boolean
        letCliente = False
        If usaMAECLI = "S" Then
            adoCTE = cnx("SELECT * from maecli WHERE TARJETA = " & mb.texto(sCodigo))
            If adoCTE.eof Then
                MsgBox("Existe un problema con los valores DEFAULT en la tabla MAECLI, repórtelo inmediatamente", vbCritical)
                Exit Function
            End If
        Else
            adoCTE = cnx("SELECT " & grudirectorioCampos() & " from " & mb.getODBC("DATABASE", cnx.glb.odbcconta) & ".grudirectorio WHERE CODDIRECTORIO = " & mb.texto(sCodigo))
            If adoCTE.eof Then
                MsgBox("Existe un problema con los valores DEFAULT en la tabla grudirectorio, repórtelo inmediatamente", vbCritical)
                Exit Function
            End If
        End If
        letCliente = True
    End Function

    ''' <summary>
    ''' Only the accounting queries select codclasifica.
    ''' </summary>
    Public Function CodClasifica() As String
        CodClasifica = "" & adoCTE("CodClasifica")
    End Function
    ''' <summary>
    ''' Runs the same customer query as buscar with a caller-supplied condition and returns the row
    ''' set, which also becomes adoCTE. It has no duplicate check and loads no salesperson or route.
    ''' </summary>
    Public Function getQuery(sWhere As String) As clsDataTable
        Dim sql As New clsString
        If cnx.glb.activarcontabilidad Then
            If cnx.glb.esDistribuidora Then
                sql.Clear()
                sql.Add("select grudirectorio.codgrupo,")
                sql.Add("iddirectorio,coddirectorio as idcliente,")
                sql.Add("nombredirectorio as nombre,")
                sql.Add("direccion,")
                sql.Add("nit,")
                sql.Add("telefonooficina as telefono,")
                sql.Add("razonsocial as facturara,")
                sql.Add("rdvd_venta_distribucion.lista_precios as lista,")
                sql.Add("rdvd_venta_distribucion.limite_cr_cxc as limite,")
                sql.Add("0 as disponible,")
                sql.Add("rdvd_venta_distribucion.codvendedor,")
                sql.Add("email,")
                sql.Add("grudirectorio.dias_cr_cxc as dias_credito,")
                sql.Add("usa_sucursales,")
                sql.Add("rdvd_venta_distribucion.codruta as ruta,")
                sql.Add("grudirectorioclasifica.codclasifica ")
                sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".rdvd_venta_distribucion using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".grudirectorioclasifica using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".gruclasificaciones on grudirectorioclasifica.codgrupo=gruclasificaciones.codgrupo and grudirectorioclasifica.codclasifica=gruclasificaciones.codclasifica ")
                ' sWhere is appended after "and", so it has to be a complete condition that uses
                ' the joined tables' names, for example ones returned by getAlias.
                sql.Add("where gruclasificaciones.escliente=1 and " & sWhere)
            Else
                sql.Clear()
                sql.Add("select grudirectorio.codgrupo,")
                sql.Add("iddirectorio,coddirectorio as idcliente,")
                sql.Add("nombredirectorio as nombre,")
                sql.Add("direccion,")
                sql.Add("nit,")
                sql.Add("telefonooficina as telefono,")
                sql.Add("razonsocial as facturara,")
                sql.Add("grudirectorio.lista_precios as lista,")
                sql.Add("grudirectorio.limite_cr_cxc as limite,")
                sql.Add("0 as disponible,")
                sql.Add("grudirectorio.codvendedor,")
                sql.Add("email,")
                sql.Add("grudirectorio.dias_cr_cxc as dias_credito,")
                sql.Add("usa_sucursales,")
                sql.Add("grudirectorio.codruta as ruta,")
                sql.Add("grudirectorioclasifica.codclasifica ")
                sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".grudirectorioclasifica using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".gruclasificaciones on grudirectorioclasifica.codgrupo=gruclasificaciones.codgrupo and grudirectorioclasifica.codclasifica=gruclasificaciones.codclasifica ")
                sql.Add("where gruclasificaciones.escliente=1 and " & sWhere)
            End If
            adoCTE = cnx(sql.Texto)
        Else
            ' In the maecli schema sWhere follows "where" directly and refers to maecli columns.
            adoCTE = cnx("select `maecli`.`tarjeta` AS `idcliente`,`maecli`.`nombre` AS `nombre`,`maecli`.`direccion` AS `direccion`,`maecli`.`nit` AS `nit`,codvendedor,telefono,comercial as facturara,email,ruta,listap as lista,limite,disponible,0 as usa_sucursales,0 as dias_credito from `maecli` where " & sWhere)
        End If
        Return adoCTE
    End Function
    ''' <summary>
    ''' Builds a listing with display captions (Cliente, Nombre, Limite, and so on) and stores it in
    ''' adoCTE. An empty sWhere adds no condition; a negative Limit adds no limit clause, and 0
    ''' returns only the column layout.
    ''' </summary>
    Public Function getConsulta(ByVal sWhere As String, Optional ByVal Limit As Integer = -1) As clsDataTable
        Dim sql As New clsString
        If cnx.glb.activarcontabilidad Then
            If cnx.glb.esDistribuidora Then
                sql.Clear()
                sql.Add("select ")
                sql.Add("coddirectorio as Cliente,")
                sql.Add("nombredirectorio as Nombre,")
                sql.Add("Direccion,")
                sql.Add("NIT,")
                sql.Add("telefonooficina as Telefono,")
                sql.Add("razonsocial as FacturarA,")
                sql.Add("EMail,")
                sql.Add("rdvd_venta_distribucion.limite_cr_cxc as Limite,")
                sql.Add("0 as Disponible,")
                sql.Add("rdvd_venta_distribucion.lista_precios as Lista,")
                sql.Add("rdvd_venta_distribucion.codvendedor as CodVendedor,")
                sql.Add("grudirectorio.dias_cr_cxc as Dias_Credito,")
                sql.Add("rdvd_venta_distribucion.codruta as Ruta ")
                sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".rdvd_venta_distribucion using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".grudirectorioclasifica using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".gruclasificaciones on grudirectorioclasifica.codgrupo=gruclasificaciones.codgrupo and grudirectorioclasifica.codclasifica=gruclasificaciones.codclasifica ")
                sql.Add("where gruclasificaciones.escliente=1")
                ' The base condition already keeps only client classifications, so sWhere is added
                ' with "and".
                If sWhere <> "" Then sql.Add(" and " & sWhere)

                ' Example: Limit 20 appends " limit 20".
                If Limit >= 0 Then sql.Add(" limit " & Limit)

            Else
                sql.Clear()
                sql.Add("select ")
                sql.Add("coddirectorio as Cliente,")
                sql.Add("nombredirectorio as Nombre,")
                sql.Add("Direccion,")
                sql.Add("NIT,")
                sql.Add("telefonooficina as Telefono,")
                sql.Add("razonsocial as FacturarA,")
                sql.Add("EMail,")
                sql.Add("grudirectorio.limite_cr_cxc as Limite,")
                sql.Add("0 as Disponible,")
                sql.Add("grudirectorio.lista_precios as Lista,")
                sql.Add("grudirectorio.codvendedor as CodVendedor,")
                sql.Add("grudirectorio.dias_cr_cxc as Dias_Credito,")
                sql.Add("grudirectorio.codruta as Ruta ")
                sql.Add("from " & cnx.glb.getContaBase & ".grudirectorio ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".grudirectorioclasifica using(codgrupo,coddirectorio) ")
                sql.Add("inner join " & cnx.glb.getContaBase & ".gruclasificaciones on grudirectorioclasifica.codgrupo=gruclasificaciones.codgrupo and grudirectorioclasifica.codclasifica=gruclasificaciones.codclasifica ")
                sql.Add("where gruclasificaciones.escliente=1")
                If sWhere <> "" Then sql.Add(" and " & sWhere)

                If Limit >= 0 Then sql.Add(" limit " & Limit)

            End If
            adoCTE = cnx(sql.Texto)
        Else
            sql.Clear()
            sql.Add("select tarjeta AS Cliente,Nombre,")
            sql.Add("Direccion,NIT,Telefono,comercial as FacturarA,EMail,Limite,disponible,listap as Lista,CodVendedor,0 as Dias_Credito,Ruta from `maecli` ")
            ' maecli has no classification filter, so "where" is added only when sWhere is given.
            If sWhere <> "" Then sql.Add(" where " & sWhere)

            If Limit >= 0 Then sql.Add(" limit " & Limit)

            adoCTE = cnx(sql.Texto)
        End If
        Return adoCTE
    End Function
    ''' <summary>
    ''' Maps a caption used by getConsulta, matched without regard to case, to the qualified column
    ''' for the active schema, so callers can build sWhere for getQuery or getConsulta. Example:
    ''' "vendedor" in the distributor schema gives "rdvd_venta_distribucion.codvendedor". An unknown
    ''' caption returns "".
    ''' </summary>
    Public Function getAlias(ByVal sCampo As String) As String
        getAlias = ""
        If cnx.glb.activarcontabilidad Then
            If cnx.glb.esDistribuidora Then
                ' The two accounting branches differ only in where VENDEDOR is read from.
                Select Case UCase(sCampo)
                    Case "NOMBRE"
                        getAlias = "grudirectorio.nombredirectorio"
                    Case "CLIENTE"
                        getAlias = "grudirectorio.coddirectorio"
                    Case "DIRECCION"
                        getAlias = "grudirectorio.direccion"
                    Case "TELEFONO"
                        getAlias = "grudirectorio.telefonooficina"
                    Case "NIT"
                        getAlias = "grudirectorio.nit"
                    Case "EMAIL"
                        getAlias = "grudirectorio.email"
                    Case "FACTURARA"
                        getAlias = "grudirectorio.razonsocial"
                    Case "CLASIFICACION"
                        getAlias = "gruclasificaciones.descripcion"
                    Case "VENDEDOR"
                        getAlias = "rdvd_venta_distribucion.codvendedor"
                    Case "CODIGO POSTAL"
                        getAlias = "grudirectorio.codigopostal"
                End Select
            Else
                Select Case UCase(sCampo)
                    Case "NOMBRE"
                        getAlias = "grudirectorio.nombredirectorio"
                    Case "CLIENTE"
                        getAlias = "grudirectorio.coddirectorio"
                    Case "DIRECCION"
                        getAlias = "grudirectorio.direccion"
                    Case "TELEFONO"
                        getAlias = "grudirectorio.telefonooficina"
                    Case "NIT"
                        getAlias = "grudirectorio.nit"
                    Case "EMAIL"
                        getAlias = "grudirectorio.email"
                    Case "FACTURARA"
                        getAlias = "grudirectorio.razonsocial"
                    Case "CLASIFICACION"
                        getAlias = "gruclasificaciones.descripcion"
                    Case "VENDEDOR"
                        getAlias = "grudirectorio.codvendedor"
                    Case "CODIGO POSTAL"
                        getAlias = "grudirectorio.codigopostal"
                End Select
            End If
        Else
            Select Case UCase(sCampo)
                Case "NOMBRE"
                    getAlias = "maecli.nombre"
                Case "CLIENTE"
                    getAlias = "maecli.tarjeta"
                Case "DIRECCION"
                    getAlias = "maecli.direccion"
                Case "TELEFONO"
                    getAlias = "maecli.telefono"
                Case "NIT"
                    getAlias = "maecli.nit"
                Case "EMAIL"
                    getAlias = "maecli.email"
                Case "FACTURARA"
                    getAlias = "maecli.comercial"
                Case "CLASIFICACION"
                    getAlias = "maecli.nombre"
                Case "VENDEDOR"
                    getAlias = "maecli.codvendedor"
                Case "CODIGO POSTAL"
                    getAlias = "maecli.codigopostal"
            End Select
        End If
    End Function
    ''' <summary>
    ''' Creates a customer with the next free code for this store and returns that code, or "" when
    ''' the classification prompt is cancelled. Codes are the two-digit store number followed by an
    ''' eight-digit sequence.
    ''' </summary>
    Public Function nuevoAdd() As String
        Dim NumeroNuevo As Long
        Dim newClienteNIT As String
        Dim newClasificacion As String
        Dim newCliente As String
        nuevoAdd = "" : newClasificacion = "" : newClienteNIT = ""
        If cnx.glb.activarcontabilidad Then
            ' The classification is asked for first, so a cancel leaves before anything is locked
            ' or inserted.
            newClasificacion = cnx.getCombo("Ingrese la clasificación del cliente", "Clientes", "select codclasifica,descripcion from vgruclasificaciones where escliente=1 and codgrupo=" & mb.texto(cnx.glb.codgrupo), "Clasificaciones", "C")
            If newClasificacion = "" Then Exit Function
        End If

        ' The max read and the insert run under one named lock, held on its own connection until
        ' the insert is done, so two stations cannot compute the same next code.
        Dim cBloqueo As MySqlConnection = cnx.c
        ' get_lock waits up to 30 seconds for the named lock; only sessions that request the same
        ' name are held back.
        Dim cmdBloqueo As New MySqlCommand("select get_lock('clsCliente.nuevoAdd', 30)", cBloqueo)
        cmdBloqueo.ExecuteScalar()
        If cnx.glb.activarcontabilidad Then
            ' Only codes of exactly ten characters, with no "-", that begin with this store's two
            ' digits count, so NIT-style codes and other stores' codes do not affect the maximum.
            newCliente = cnx.executeString("select max(coddirectorio) from " & cnx.glb.getContaBase & ".grudirectorio where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and length(trim(coddirectorio))=10 And InStr(coddirectorio,'-') = 0 And left(coddirectorio,2)=" & mb.texto(Format(cnx.caj.tienda, "00")))
        Else
            newCliente = cnx.executeString("select max(tarjeta) from maecli where length(trim(tarjeta))=10 And InStr(tarjeta,'-') = 0 And left(tarjeta,2)=" & mb.texto(Format(cnx.caj.tienda, "00")))
        End If
        ' Drops the two-digit store prefix; the remaining digits go through mb.Valor before being
        ' incremented.
        NumeroNuevo = mb.Valor(Mid(newCliente, 3))

        NumeroNuevo = NumeroNuevo + 1
        ' Example: store 3 with highest code "0300000041" gives 41, then 42, then "03" &
        ' "00000042" = "0300000042".
        newCliente = Format(cnx.caj.tienda, "00") & Format(NumeroNuevo, "00000000")
        Me.idCliente = newCliente
        If cnx.glb.activarcontabilidad Then
            If cnx.executeNonQuery("insert into " & cnx.glb.getContaBase & ".grudirectorio set observa='',codgrupo=" & mb.texto(cnx.glb.codgrupo) & ",coddirectorio=" & mb.texto(idCliente) & ",nombredirectorio='',razonsocial='',direccion='',telefonooficina='',nit=" & mb.texto(newClienteNIT) & ",email='',limite_cr_cxc=" & cnx.caj.cxc_limite & ",dias_cr_cxc=0") Then
            End If
        Else
            If cnx.executeNonQuery("insert into maecli set tarjeta=" & mb.texto(idCliente) & ",nombre='',direccion='',telefono='',nit=" & mb.texto(newClienteNIT) & ",email='',comercial='',limite=" & cnx.caj.cxc_limite & ",disponible=0") Then
            End If
        End If
        ' The lock connection is closed right after the main row exists, so other stations can
        ' compute the next code; the dependent rows are inserted outside the lock.
        cBloqueo.Close()
        If cnx.glb.activarcontabilidad Then
            If cnx.glb.esDistribuidora Then
                ' Distributor customers also need the rdvd_venta_distribucion row that buscar
                ' joins on.
                If cnx.executeNonQuery("insert into " & cnx.glb.getContaBase & ".rdvd_venta_distribucion set codgrupo=" & mb.texto(cnx.glb.codgrupo) & ",coddirectorio=" & mb.texto(idCliente) & ",limite_cr_cxc=" & cnx.caj.cxc_limite) Then
                End If
            End If
            ' Classification row needed for buscar's inner joins to find the new customer.
            If cnx.executeNonQuery("insert into " & cnx.glb.getContaBase & ".grudirectorioclasifica set codgrupo=" & mb.texto(cnx.glb.codgrupo) & ",coddirectorio=" & mb.texto(idCliente) & ",codclasifica=" & mb.texto(newClasificacion)) Then
            End If
        End If
        ' Set before logging and reloading, so callers get the code even if buscar finds no row.
        nuevoAdd = idCliente
        cnx.msg.evento("cliente nuevo", cnx.caj.tienda, CInt(cnx.caj.caja), mb.htmlFont("Cliente Nuevo " & idCliente, "Courier New", "1", "black"), cnx.usr.codigo)
        buscar(idCliente)
    End Function
    ''' <summary>
    ''' Computes the next code with the same rule and example as nuevoAdd, but inserts nothing and
    ''' takes no lock, so the result is only what the next code would be at the moment of reading.
    ''' </summary>
    Public Function nuevo() As String
        Dim NumeroNuevo As Long
        Dim newCliente As String
        If cnx.glb.activarcontabilidad Then
            newCliente = cnx.executeString("select max(coddirectorio) from " & cnx.glb.getContaBase & ".grudirectorio where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and length(trim(coddirectorio))=10 And InStr(coddirectorio,'-') = 0 And left(coddirectorio,2)=" & mb.texto(Format(cnx.caj.tienda, "00")))
        Else
            newCliente = cnx.executeString("select max(tarjeta) from maecli where length(trim(tarjeta))=10 And InStr(tarjeta,'-') = 0 And left(tarjeta,2)=" & mb.texto(Format(cnx.caj.tienda, "00")))
        End If
        NumeroNuevo = mb.Valor(Mid(newCliente, 3))

        NumeroNuevo = NumeroNuevo + 1
        newCliente = Format(cnx.caj.tienda, "00") & Format(NumeroNuevo, "00000000")
        nuevo = newCliente
    End Function
    ''' <summary>
    ''' The address fields below are plain stored values; fichaLimpiar resets them and fichaLeer
    ''' fills them from clientes_ficha.
    ''' </summary>
    Private vid As Long
    Public ReadOnly Property id() As Long
        Get
            id = vid
        End Get
    End Property
    Private vavenida_numero As String
    Public Property avenida_numero() As String
        Get
            avenida_numero = vavenida_numero
        End Get
        Set(ByVal Value As String)
            vavenida_numero = Value
        End Set
    End Property

    Private vavenida_letra As String
    Public Property avenida_letra() As String
        Get
            avenida_letra = vavenida_letra
        End Get
        Set(ByVal Value As String)
            vavenida_letra = Value
        End Set
    End Property

    Private vcalle_numero As String
    Public Property calle_numero() As String
        Get
            calle_numero = vcalle_numero
        End Get
        Set(ByVal Value As String)
            vcalle_numero = Value
        End Set
    End Property

    Private vcalle_letra As String
    Public Property calle_letra() As String
        Get
            calle_letra = vcalle_letra
        End Get
        Set(ByVal Value As String)
            vcalle_letra = Value
        End Set
    End Property

    Private vnumero As String
    Public Property Numero() As String
        Get
            Numero = vnumero
        End Get
        Set(ByVal Value As String)
            vnumero = Value
        End Set
    End Property

    Private vseccion As String
    Public Property Seccion() As String
        Get
            Seccion = vseccion
        End Get
        Set(ByVal Value As String)
            vseccion = Value
        End Set
    End Property

    Private vcolonia As Long
    Public Property colonia() As Long
        Get
            colonia = vcolonia
        End Get
        Set(ByVal Value As Long)
            vcolonia = Value
        End Set
    End Property

    Private vlote As String
    Public Property Lote() As String
        Get
            Lote = vlote
        End Get
        Set(ByVal Value As String)
            vlote = Value
        End Set
    End Property

    Private vsector As String
    Public Property sector() As String
        Get
            sector = vsector
        End Get
        Set(ByVal Value As String)
            vsector = Value
        End Set
    End Property
    Private vmanzana As String
    Public Property manzana() As String
        Get
            manzana = vmanzana
        End Get
        Set(ByVal Value As String)
            vmanzana = Value
        End Set
    End Property

    Private vzona As String
    Public Property zona() As String
        Get
            zona = vzona
        End Get
        Set(ByVal Value As String)
            vzona = Value
        End Set
    End Property

    Private vmodulo As String
    Public Property modulo() As String
        Get
            modulo = vmodulo
        End Get
        Set(ByVal Value As String)
            vmodulo = Value
        End Set
    End Property

    Private vdiagonal As String
    Public Property diagonal() As String
        Get
            diagonal = vdiagonal
        End Get
        Set(ByVal Value As String)
            vdiagonal = Value
        End Set
    End Property

    Private vmercado As Long
    Public Property mercado() As Long
        Get
            mercado = vmercado
        End Get
        Set(ByVal Value As Long)
            vmercado = Value
        End Set
    End Property

    Private vmercado_local As String
    Public Property mercado_local() As String
        Get
            mercado_local = vmercado_local
        End Get
        Set(ByVal Value As String)
            vmercado_local = Value
        End Set
    End Property

    Private vmercado_sector As String
    Public Property mercado_sector() As String
        Get
            mercado_sector = vmercado_sector
        End Get
        Set(ByVal Value As String)
            vmercado_sector = Value
        End Set
    End Property

    Private valdea As Long
    Public Property aldea() As Long
        Get
            aldea = valdea
        End Get
        Set(ByVal Value As Long)
            valdea = Value
        End Set
    End Property

    Private vmuni As Long
    Public Property muni() As Long
        Get
            muni = vmuni
        End Get
        Set(ByVal Value As Long)
            vmuni = Value
        End Set
    End Property

    Private vdepto As Long
    Public Property depto() As Long
        Get
            depto = vdepto
        End Get
        Set(ByVal Value As Long)
            vdepto = Value
        End Set
    End Property
    Private vcaserio As Long
    Public Property caserio() As Long
        Get
            caserio = vcaserio
        End Get
        Set(ByVal Value As Long)
            vcaserio = Value
        End Set
    End Property

    Private vcanton As Long
    Public Property canton() As Long
        Get
            canton = vcanton
        End Get
        Set(ByVal Value As Long)
            vcanton = Value
        End Set
    End Property

    Private vubicacion As String
    Public Property ubicacion() As String
        Get
            ubicacion = vubicacion
        End Get
        Set(ByVal Value As String)
            vubicacion = Value
        End Set
    End Property

    Private vcuadrante As String
    Public Property cuadrante() As String
        Get
            cuadrante = vcuadrante
        End Get
        Set(ByVal Value As String)
            vcuadrante = Value
        End Set
    End Property

    Private vescapital As String
    Public Property escapital() As String
        Get
            escapital = vescapital
        End Get
        Set(ByVal Value As String)
            vescapital = Value
        End Set
    End Property

    Private vcanal As String
    Public Property canal() As String
        Get
            canal = vcanal
        End Get
        Set(ByVal Value As String)
            vcanal = Value
        End Set
    End Property

    Private vprimero As String
    Public Property primero() As String
        Get
            primero = vprimero
        End Get
        Set(ByVal Value As String)
            vprimero = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets every address field; escapital and canal get non-empty defaults, and the rest become
    ''' "" or 0.
    ''' </summary>
    Public Sub fichaLimpiar()
        vid = 0
        vavenida_numero = ""
        vavenida_letra = ""
        vcalle_numero = ""
        vcalle_letra = ""
        vnumero = ""
        vseccion = ""
        vcolonia = 0
        vlote = ""
        vsector = ""
        vmanzana = ""
        vzona = ""
        vmodulo = ""
        vdiagonal = ""
        vmercado = 0
        vmercado_local = ""
        vmercado_sector = ""
        valdea = 0
        vmuni = 0
        vdepto = 0
        vcaserio = 0
        vcanton = 0
        vubicacion = ""
        vcuadrante = ""
        ' "S" marks a capital-city address, which makes the postal code use the zone instead of
        ' the municipality.
        vescapital = "S"
        vcanal = "001"
        vprimero = ""
    End Sub
    ''' <summary>
    ''' Loads the clientes_ficha row for the group and idCliente into the address fields. It clears
    ''' them first, so with no row the fields hold the fichaLimpiar defaults and fichaEof is True.
    ''' </summary>
    Public Sub fichaLeer()
        Dim rs As New clsDataTable
        fichaLimpiar()
        rs = cnx("select * from clientes_ficha where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente))
        fichaEof = rs.eof
        If rs.eof Then Exit Sub
        vid = rs("id")
        vavenida_numero = rs("avenida_numero")
        vavenida_letra = rs("avenida_letra")
        vcalle_numero = rs("calle_numero")
        vcalle_letra = rs("calle_letra")
        vnumero = rs("Numero")
        vseccion = rs("Seccion")
        vcolonia = rs("colonia")
        vlote = rs("Lote")
        vsector = rs("sector")
        vmanzana = rs("manzana")
        vzona = rs("zona")
        vmodulo = rs("modulo")
        vdiagonal = rs("diagonal")
        vmercado = rs("mercado")
        vmercado_local = rs("mercado_local")
        vmercado_sector = rs("mercado_sector")
        valdea = rs("aldea")
        vmuni = rs("muni")
        vdepto = rs("depto")
        vcaserio = rs("caserio")
        vcanton = rs("canton")
        vubicacion = rs("ubicacion")
        vcuadrante = rs("cuadrante")
        vescapital = rs("escapital")
        ' Of these fields, only canal goes through "" & before assignment.
        vcanal = "" & rs("canal")
        vprimero = rs("primero")
    End Sub

    Public visitaSemana As Integer
    Public visitaDia As Integer
    Public visitaSecuencia As String
    ''' <summary>
    ''' visitaDia counts Monday as 1 through Sunday as 7; when several days are flagged the first
    ''' one wins. With no schedule row, the day and the week are 0; with no day flagged, the day is 0.
    ''' </summary>
    Public Sub visitasLeer()
        Dim rs As New clsDataTable
        rs = cnx("select id, codgrupo, coddirectorio, codvendedor, codruta, semana_visita, lunes, martes, miercoles, jueves, viernes, sabado, domingo from " & cnx.glb.getContaBase & ".rdvd_control_de_visitas where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente))
        If rs.eof Then
            visitaDia = 0
            visitaSemana = 0
        Else
            visitaSemana = rs("semana_visita")
            visitaDia = 0
            If rs("lunes") = 1 Then
                visitaDia = 1
            ElseIf rs("martes") = 1 Then
                visitaDia = 2
            ElseIf rs("miercoles") = 1 Then
                visitaDia = 3
            ElseIf rs("jueves") = 1 Then
                visitaDia = 4
            ElseIf rs("viernes") = 1 Then
                visitaDia = 5
            ElseIf rs("sabado") = 1 Then
                visitaDia = 6
            ElseIf rs("domingo") = 1 Then
                visitaDia = 7
            End If
        End If
        ' The route sequence comes from rdvd_venta_distribucion whether or not a schedule row was
        ' found, and is "" when that row is missing.
        rs = cnx("select secuencia from " & cnx.glb.getContaBase & ".rdvd_venta_distribucion where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente))
        If rs.eof Then
            visitaSecuencia = ""
        Else
            visitaSecuencia = "" & rs("secuencia")
        End If
    End Sub
    ''' <summary>
    ''' Creates a customer for one of two distribution lines chosen by the user, with a code of the
    ''' form "&lt;line&gt;.&lt;number&gt;". It aborts with "" when the code already exists in
    ''' grudirectorio or grudirectorioclasifica, deletes stale rows for that code from the other
    ''' tables, then calls Add and sets the list, limit and credit days.
    ''' </summary>
    Public Function nuevoPerfecta() As String
        Dim iDistribuidora As Integer
        Dim newNumero As Long
        Dim newCodigo As String
        Dim lista As Integer
        Dim limite As Double
        Dim dias As Integer
        ' Fixed values written after Add: credit limit 3000 and 30 credit days; the price list
        ' depends on the option chosen.
        nuevoPerfecta = "" : limite = 3000.0 : dias = 30
        Dim sDistribuidora As String
        ' The option returns "P", "N" or "F"; anything other than "P" or "N" exits and returns "".
        sDistribuidora = mb.winOpt("Cliente de que distribución", "Perfecta,Nestle,Fin", "P,N,F", "F")
        If sDistribuidora = "P" Then
            iDistribuidora = 1 : lista = 1
        ElseIf sDistribuidora = "N" Then
            iDistribuidora = 2 : lista = 6
        Else
            Exit Function
        End If
        ' abs(mid(coddirectorio,3)) compares the part after "1." or "2." as a number, so "1.120"
        ' ranks above "1.57", which a text maximum would not do.
        newNumero = cnx.executeScalar("select max(abs(mid(coddirectorio,3)))  from " & cnx.glb.getContaBase & ".grudirectorio where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio like '" & iDistribuidora & ".%'")
        newCodigo = iDistribuidora & "." & (newNumero + 1)
        ' An existing directory entry stops the creation; GoTo salir returns the cleared code.
        If cnx.executeScalar("select count(*) from " & cnx.glb.getContaBase & ".grudirectorio where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) <> 0 Then
            MsgBox("Cliente " & newCodigo & " ya existe en grudirectorio", vbCritical)
            newCodigo = "" : GoTo salir
        End If
        ' Leftover ficha, visit and distribution rows for the code are deleted so Add and later
        ' reads do not pick up old data.
        If cnx.executeScalar("select count(*) from clientes_ficha where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) <> 0 Then
            If cnx.executeNonQuery("delete  from clientes_ficha where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) Then
            End If
        End If
        ' An existing classification also stops the creation, because Add would insert a second
        ' one.
        If cnx.executeScalar("select count(*) from " & cnx.glb.getContaBase & ".grudirectorioclasifica where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) <> 0 Then
            MsgBox("Cliente " & newCodigo & " ya existe en grudirectorioclasifica", vbCritical)
            newCodigo = "" : GoTo salir
        End If
        If cnx.executeScalar("select count(*) from " & cnx.glb.getContaBase & ".rdvd_control_de_visitas where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) <> 0 Then
            If cnx.executeNonQuery("delete from " & cnx.glb.getContaBase & ".rdvd_control_de_visitas where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) Then
            End If
        End If
        If cnx.executeScalar("select count(*) from " & cnx.glb.getContaBase & ".rdvd_venta_distribucion where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) <> 0 Then
            If cnx.executeNonQuery("delete from " & cnx.glb.getContaBase & ".rdvd_venta_distribucion where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) Then
            End If
        End If
        If newCodigo <> "" Then
            ' Add prompts for the classification and inserts with the cash register's default
            ' limit. The two updates then set the fixed list and limit in both tables, and the
            ' credit days in grudirectorio, because which table buscar reads depends on esDistribuidora.
            Add(newCodigo)
            If cnx.executeNonQuery("update " & cnx.glb.getContaBase & ".grudirectorio           set lista_precios=" & lista & ",limite_cr_cxc=" & limite & ",dias_cr_cxc=" & dias & " where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) Then
            End If
            If cnx.executeNonQuery("update " & cnx.glb.getContaBase & ".rdvd_venta_distribucion set lista_precios=" & lista & ",limite_cr_cxc=" & limite & "                           where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(newCodigo)) Then
            End If
        End If
' Common exit: newCodigo is "" after either abort, otherwise the created code.
salir:
        nuevoPerfecta = newCodigo
    End Function
    ''' <summary>
    ''' Builds a five-digit postal code: two-digit department, then the three-digit zone for the
    ''' capital or the municipality otherwise. Example: department 1, zone 10, capital gives
    ''' "01010"; department 1, municipality 5, not capital gives "01005".
    ''' </summary>
    Public Function direccionCodigoPostalNueva(ByVal iDepto As Integer, ByVal iZona As Integer, ByVal iMuni As Integer, ByVal bEsCapital As Boolean) As String
        If bEsCapital Then
            direccionCodigoPostalNueva = Format(iDepto, "00") & Format(iZona, "000")
        Else
            direccionCodigoPostalNueva = Format(iDepto, "00") & Format(iMuni, "000")
        End If
    End Function
    ''' <summary>
    ''' Same rule as direccionCodigoPostalNueva, applied to the stored clientes_ficha row of
    ''' idCliente; returns "" when there is no row.
    ''' </summary>
    Public Function direccionCodigoPostalActual() As String
        Dim rs As New clsDataTable
        direccionCodigoPostalActual = ""
        rs = cnx("select depto,muni,zona,escapital from clientes_ficha where codgrupo=" & mb.texto(cnx.glb.codgrupo) & " and coddirectorio=" & mb.texto(idCliente))
        If rs.eof Then Exit Function
        ' Compares with "S", the value fichaLimpiar uses as the capital default.
        If rs("escapital") = "S" Then
            direccionCodigoPostalActual = Format(rs.valor("depto"), "00") & Format(rs.valor("zona"), "000")
        Else
            direccionCodigoPostalActual = Format(rs.valor("depto"), "00") & Format(rs.valor("muni"), "000")
        End If
    End Function
    ''' <summary>
    ''' Assembles a one-line address from its parts, skipping empty parts. Example, street form with
    ''' nCalle "6", nAvenida "3", nNumero "14", sColonia "Centro", sMunicipio "Norte", a zone that
    ''' adds nothing and the rest empty: "6 Calle 3-14, Centro ,Norte".
    ''' </summary>
    Public Function direccionConstruir(ByVal bAvenida As Boolean, ByVal nAvenida As String, ByVal sAvenida As String, ByVal nCalle As String, ByVal sCalle As String, ByVal nNumero As String, ByVal sSeccion As String, ByVal sLote As String, ByVal sSector As String, ByVal sManzana As String, ByVal sModulo As String, ByVal nDiagonal As String, ByVal nZona As String, ByVal sColonia As String, ByVal sMercado As String, ByVal sLocal As String, ByVal sMercadoSector As String, ByVal sMunicipio As String, ByVal sCanton As String) As String
        Dim sDireccion As New clsString
        sDireccion.Clear()
        ' The avenue form puts the avenue first and the street number after it; its number tests
        ' go through mb.Valor, while the street form only tests for empty text.
        If bAvenida Then
            If mb.Valor(nAvenida) <> 0 Then sDireccion.Add(nAvenida & " Avenida ")
            If sAvenida <> "" Then sDireccion.Add(sAvenida & " ")
            If mb.Valor(nCalle) <> 0 Then sDireccion.Add(nCalle)
            If sCalle <> "" Then sDireccion.Add(sCalle & "-")
        Else
            If nCalle <> "" Then sDireccion.Add(nCalle & " Calle ")
            If sCalle <> "" Then sDireccion.Add(sCalle & " ")
            If nAvenida <> "" Then sDireccion.Add(nAvenida)
            If sAvenida <> "" Then sDireccion.Add(sAvenida)
        End If
        ' The house number follows the cross street with a hyphen, as in "3-14".
        If nNumero <> "" Then sDireccion.Add("-" & nNumero)
        If sSeccion <> "" Then sDireccion.Add(" Seccion " & sSeccion)
        If sLote <> "" Then sDireccion.Add(" Lote " & sLote)
        If sSector <> "" Then sDireccion.Add(" Sector " & sSector)
        If sManzana <> "" Then sDireccion.Add(" Manzana " & sManzana)
        If sModulo <> "" Then sDireccion.Add(" Modulo " & sModulo)
        If nDiagonal <> "" Then sDireccion.Add(" Diagonal " & nDiagonal)
        If mb.Valor(nZona) <> 0 Then sDireccion.Add(" Zona " & nZona)
        ' The neighbourhood is separated by ", " only when something precedes it, so an address
        ' made only of a neighbourhood has no leading comma.
        If sColonia <> "" Then
            If Trim(sDireccion.Texto) = "" Then
                sDireccion.Add(sColonia)
            Else
                sDireccion.Add(", " & sColonia)
            End If
        End If
        If sMercado <> "" Then sDireccion.Add(" Mercado " & sMercado)
        If sLocal <> "" Then sDireccion.Add(" Local " & sLocal)
        If sMercadoSector <> "" Then sDireccion.Add(" Sector " & sMercadoSector)
        ' The municipality part is appended even when sMunicipio is empty.
        sDireccion.Add(" ," & sMunicipio)
        If sCanton <> "" Then sDireccion.Add(", Canton " & sCanton)
        ' Trimming removes the leading and trailing spaces left by the pieces.
        direccionConstruir = Trim(sDireccion.Texto)
    End Function
    ''' <summary>
    ''' Delegates to the connection with the group, idCliente and this customer's limite(), so a
    ''' customer must be loaded; bMostrar is passed through unchanged.
    ''' </summary>
    Public Function hayFacturasVencidas(ByVal bMostrar As Boolean) As Boolean
        hayFacturasVencidas = cnx.hayFacturasVencidas(cnx.glb.codgrupo, idCliente, bMostrar, limite)
    End Function
    ''' <summary>
    ''' Every method uses this connection, so the class is usable only through this constructor.
    ''' </summary>
    Public Sub New(ByVal con As conexion)
        cnx = con
    End Sub
End Class
