''' <summary>
''' Helper class of string, SQL, date, report and Windows utilities. getToken is the shared
''' primitive: it returns the text before a delimiter and removes that text and the delimiter from
''' its ByRef argument. tokenSplitSelectQuery, tokenPrimerCampo and getNextTabla call it repeatedly
''' on one string to take queries and field lists apart. SQL literals are built in layers:
''' addSlashes escapes, texto and SQLTexto quote, and fecha, getFecha and SetVariable format values
''' before quoting. Several date helpers and InputBox share 1900-01-01 as the marker for "no date",
''' which date2String and getFecha turn into 0000-00-00.
''' </summary>
Public Class clsMB
    Public forma As New clsForma
    ''' <summary>
    ''' Wraps the escaped text in % wildcards inside single quotes for a LIKE comparison, so ab
    ''' becomes '%ab%'.
    ''' </summary>
    Function textoLike(ByVal sTexto As String) As String
        Return "'%" & addSlashes(sTexto) & "%'"
    End Function
    ''' <summary>
    ''' Returns a single-quoted SQL string literal whose content is escaped by addSlashes.
    ''' </summary>
    Function texto(ByVal sDato As String) As String
        If IsDBNull(sDato) Then sDato = ""
        Return "'" & addSlashes(sDato) & "'"
    End Function
    ''' <summary>
    ''' Puts a backslash before every single quote, double quote and backslash, so O'Hara becomes
    ''' O\'Hara. This is the backslash escaping that MySQL accepts, which matches the driver default
    ''' in getODBC.
    ''' </summary>
    Function addSlashes(ByVal val As String) As String
        Dim sStr As String
        Dim iPos As Long

        Dim sRes As String = ""
        ' Walks the 1-based characters one by one. An empty input skips the loop and returns "".
        For iPos = 1 To Len(val)
            sStr = Mid$(val, iPos, 1)
            If sStr = "'" Then
                sRes = sRes & "\'"
            ElseIf sStr = """" Then
                sRes = sRes & "\"""
            ElseIf sStr = "\" Then
                sRes = sRes & "\\"
            Else
                sRes = sRes & sStr
            End If
        Next
        Return sRes
    End Function
    ''' <summary>
    ''' Formats the date as yyyy-MM-dd and then quotes it through texto, giving a literal such as
    ''' '2000-01-31'.
    ''' </summary>
    Function fecha(ByVal dFecha As Date) As String
        Return texto(dFecha.ToString("yyyy-MM-dd"))
    End Function
    ''' <summary>
    ''' DBNull and non-numeric input both give 0. Numeric values, including numeric strings, are
    ''' converted implicitly to Double, so "12.5" gives 12.5 and "abc" gives 0.
    ''' </summary>
    Function Valor(ByVal vValor As Object) As Double
        If vValor Is DBNull.Value Then
            Return 0
        ElseIf IsNumeric(vValor) Then
            Return vValor
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Accepts only whole numbers made of digits, with an optional leading minus. "12.5" and ""
    ''' give False, "-42" and "007" give True, and a lone "-" gives True because nothing is left
    ''' after the sign.
    ''' </summary>
    Function esNumero(ByVal sDato As String) As Boolean
        If InStr(sDato, ".") = 0 And Len(sDato) > 1 And left(sDato, 1) = "0" And Not sDato Like "*[!0-9]*" Then
            Return True
        End If

        ' Like "*[!0-9]*" matches any string that holds a non-digit, so its negation means digits
        ' only.
        If Len(sDato) = 0 Then
            esNumero = False
        ElseIf left(sDato, 1) = "-" Then
            esNumero = Not Mid(sDato, 2) Like "*[!0-9]*"
        Else
            esNumero = Len(sDato) > 0 And Not sDato Like "*[!0-9]*"
        End If
    End Function
    ''' <summary>
    ''' Concatenates sDato iVeces times. A zero or negative count returns "".
    ''' </summary>
    Function repeat(ByVal iVeces As Integer, ByRef sDato As String) As String
        Dim x As Integer
        Dim s As String = ""
        For x = 1 To iVeces
            s = s & sDato
        Next
        Return s
    End Function
    ''' <summary>
    ''' Builds a Format pattern from iEnt-1 '#' signs, one '0' and iDec decimal zeros, then
    ''' left-pads the result with spaces. For example, 3.5 with iEnt 4 and iDec 2 uses "###0.00",
    ''' which gives "3.50" and is padded to "  3.50".
    ''' </summary>
    Function Formato(ByVal vDato As Object, ByVal iEnt As Integer, ByVal iDec As Integer) As String
        Dim sRes As String
        ' DBNull is formatted as zero.
        If vDato Is DBNull.Value Then vDato = 0
        If iDec = 0 Then
            sRes = Format(vDato, repeat(iEnt - 1, "#") & "0")
        Else
            sRes = Format(vDato, repeat(iEnt - 1, "#") & "0." & repeat(iDec, "0"))
        End If
        ' The target width is iEnt+iDec, which does not count the decimal point. Results that are
        ' already longer are returned as they are.
        If Len(sRes) < iEnt + iDec Then
            sRes = Space(iEnt + iDec - Len(sRes)) & sRes
        End If
        Return sRes
    End Function
    ''' <summary>
    ''' Raises each character code by one. It undoes crypt, which lowers each code by one, so "a"
    ''' becomes "b" here.
    ''' </summary>
    Function deCrypt(ByVal sClave As String) As String
        Dim c As Integer
        Dim sChar As String
        Dim sRes As String = ""
        For c = 1 To Len(sClave)
            sChar = Mid$(sClave, c, 1)
            sChar = Chr(Asc(sChar) + 1)
            sRes = sRes & sChar
        Next
        Return sRes
    End Function
    ''' <summary>
    ''' Returns the text before the first case-insensitive match of sCar and cuts the token and the
    ''' delimiter out of sTexto. With "a,b,c" and "," it returns "a" and leaves "b,c". With no match
    ''' it returns everything and leaves "". With the delimiter at the start it returns "" and
    ''' removes only the delimiter.
    ''' </summary>
    Function getToken(ByRef sTexto As String, ByVal sCar As String, Optional ByVal bDejarBlancos As Boolean = False) As String
        Dim iPos As Long

        ' A single Replace pass turns each pair of spaces into one, so four spaces become two, not
        ' one.
        If Not bDejarBlancos Then sTexto = Replace(sTexto, "  ", " ")
        If sTexto = "" Then
            getToken = ""
        Else
            ' Both sides are lower-cased, so "FROM" matches "from". The position found is then
            ' used on the original text.
            iPos = InStr(sTexto.ToLower, sCar.ToLower)
            If iPos = 0 Then
                getToken = sTexto
                sTexto = ""
            ElseIf iPos = 1 Then
                ' An empty token is returned, and the delimiter is still removed below so the
                ' caller moves forward.
                getToken = ""
            Else
                getToken = left(sTexto, iPos - 1)
            End If
            ' After the no-match branch sTexto is already "", and Mid of "" stays "".
            sTexto = Mid(sTexto, iPos + Len(sCar))
        End If
    End Function
    ''' <summary>
    ''' Reads the whole file through the COM Scripting.FileSystemObject. On any error it shows the
    ''' message and path and returns "".
    ''' </summary>
    Function file2String(ByVal sFile As String) As String
        Dim oFileSystemObject, oTextStream As Object
        Try
            oFileSystemObject = CreateObject("Scripting.FileSystemObject")
            ' The arguments are iomode 1 (ForReading) and create 0 (False), so a missing file
            ' raises and lands in Catch.
            oTextStream = oFileSystemObject.OpenTextFile(sFile, 1, 0)
            file2String = oTextStream.ReadAll
            oTextStream.Close()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & sFile)
            file2String = ""
        End Try
    End Function
    ''' <summary>
    ''' Looks up KEY=value in an ODBC-style connection string. The key is upper-cased and InStr
    ''' compares case-sensitively, so keys in the string must be upper case. With
    ''' "SERVER=db1;PORT=3307" and "port", "PORT=" is found at position 12, Mid from 17 gives
    ''' "3307", and that value is returned.
    ''' </summary>
    Function getODBC(ByVal sDato As String, ByVal sODBCDato As String) As String
        Dim i As Integer = InStr(sODBCDato, UCase(sDato) & "=")
        Dim s As String

        ' When the key is absent, built-in defaults apply for PORT, SERVER, DATABASE or BASE, UID,
        ' PWD and DRIVER. Any other key shows a message and returns "".
        If i = 0 Then
            If UCase(sDato) = "PORT" Then
                s = "3306"
            ElseIf UCase(sDato) = "CONEXION" Then
                ' Composes server-base-port from three lookups. Each part falls back to its
                ' default, and it looks up BASE, not DATABASE.
                s = getODBC("server", sODBCDato) & "-" & getODBC("base", sODBCDato) & "-" & getODBC("port", sODBCDato)
            ElseIf UCase(sDato) = "SERVER" Then
                s = "localhost"
            ElseIf UCase(sDato) = "DATABASE" Or UCase(sDato) = "BASE" Then
                s = "mbinv"
            ElseIf UCase(sDato) = "UID" Then
                s = "root"
            ElseIf UCase(sDato) = "PWD" Then
                s = "admin"
            ElseIf UCase(sDato) = "DRIVER" Then
                s = "MySQL ODBC 3.51 Driver"
            Else
                MsgBox(sDato & ", no se encontro")
                s = ""
            End If
        Else
            ' Skips past the key and '=' and then keeps the text up to the next ';'. A last value
            ' that ends with a double quote has that quote removed.
            s = Mid(sODBCDato, i + 1 + Len(sDato))
            i = InStr(s, ";")
            If Not i = 0 Then
                s = Mid(s, 1, i - 1)
            ElseIf Right(s, 1) = """" Then
                s = left(s, Len(s) - 1)
            End If
        End If
        ' A driver name given in braces, such as {X}, is unwrapped to X.
        If UCase(sDato) = "DRIVER" Then
            If left(s, 1) = "{" Then
                s = Mid(s, 2)
                s = left(s, Len(s) - 1)
            End If
        End If
        Return s
    End Function
    ''' <summary>
    ''' Wraps the value in a font tag. The color and face are quoted through mb.texto, and the size
    ''' is inserted unquoted.
    ''' </summary>
    Function htmlFont(ByVal sValor As String, Optional ByVal sFont As String = "Courier New", Optional ByVal sSize As String = "1", Optional ByVal sColor As String = "black") As String
        Return "<font color=" & mb.texto(sColor) & " face=" & mb.texto(sFont) & " size=" & sSize & ">" & sValor & "</font>"
    End Function
    ''' <summary>
    ''' Returns "" for an empty width, so htmlCelda can leave the attribute out.
    ''' </summary>
    Function htmlAncho(ByVal sWidth As String)
        If sWidth = "" Then
            Return ""
        Else
            Return "width=" & mb.texto(sWidth)
        End If
    End Function
    ''' <summary>
    ''' Builds one th cell (when bEncabezado is set) or one td cell, ending with a newline, for
    ''' htmlLinea to collect. sVarios is placed into the tag as it is.
    ''' </summary>
    Function htmlCelda(ByVal sValor As String, Optional ByVal sFont As String = "Courier New", Optional ByVal sSize As String = "1", _
                       Optional ByVal sWidth As String = "", Optional ByVal bEncabezado As Boolean = False, Optional ByVal sColor As String = "black", _
                       Optional ByVal sAlign As String = "", Optional ByVal sVarios As String = "") As String
        Dim sTag As String
        If bEncabezado Then
            sTag = "th"
        Else
            sTag = "td"
        End If
        ' Chooses the alignment when none is given. Empty text goes left, numeric text goes right,
        ' text padded on both sides is centered, and anything else goes left. " 12 " goes right
        ' because the numeric test comes first.
        If sAlign = "" Then
            If sValor = "" Then
                sAlign = "left"
            ElseIf IsNumeric(Trim(sValor)) Then
                sAlign = "right"
            ElseIf left(sValor, 1) = " " And Right(sValor, 1) = " " Then
                sAlign = "center"
            Else
                sAlign = "left"
            End If
        End If

        ' htmlFont renders the cell content, and htmlAncho adds width only when one is given.
        Return "<" & sTag & " " & htmlAncho(sWidth) & " align=" & mb.texto(sAlign) & " " & sVarios & " >" & htmlFont(sValor, sFont, sSize, sColor) & "</" & sTag & ">" & vbNewLine
    End Function
    ''' <summary>
    ''' Wraps already built cells in a table row.
    ''' </summary>
    Function htmlLinea(ByVal sValor As String) As String
        Return vbNewLine & "<tr>" & vbNewLine & sValor & "</tr>"
    End Function
    ''' <summary>
    ''' Wraps the rows in a table. The border value is inserted unquoted.
    ''' </summary>
    Function htmlTabla(ByVal sValor As String, Optional ByVal sBorder As String = "1") As String
        Return vbNewLine & "<table border=" & sBorder & ">" & sValor & "</table>" & vbNewLine
    End Function
    Function htmlBR() As String
        Return "<br>"
    End Function
    ''' <summary>
    ''' When bHTML is set, a &lt;br&gt; is added before the newline so the break shows both in HTML
    ''' and in the raw text.
    ''' </summary>
    Function CrLf(Optional ByVal bHTML = False) As String
        If bHTML Then
            Return htmlBR() & vbNewLine
        Else
            Return vbNewLine
        End If
    End Function
    ''' <summary>
    ''' Computes the margin either on price, as 1 - cost/price, or as a markup on cost, as
    ''' price/cost - 1. Price 125 and cost 100 give 0.2 on price and 0.25 on cost, or 20 and 25 when
    ''' bPorciento is set.
    ''' </summary>
    Function GenerarMargenReal(ByVal nPrecio As Double, ByVal nCosto As Double, ByVal bPorciento As Boolean, ByVal bUsaMargenSobrePrecio As Boolean) As Double
        ' A zero divisor returns 0 instead of dividing.
        If bUsaMargenSobrePrecio Then
            If nPrecio = 0 Then
                Return 0
            Else
                If bPorciento Then
                    GenerarMargenReal = (1 - (nCosto / nPrecio)) * 100
                Else
                    GenerarMargenReal = 1 - (nCosto / nPrecio)
                End If
            End If
        Else
            If nCosto = 0 Then
                Return 0
            Else
                If bPorciento Then
                    GenerarMargenReal = (nPrecio / nCosto - 1) * 100
                Else
                    GenerarMargenReal = ((nPrecio / nCosto) - 1)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Fits text to a fixed width. Left-aligned, "abc" at width 5 becomes "abc  ". With bDerecha it
    ''' becomes "  abc". Text that is too long is cut to its leftmost characters in both modes, so
    ''' "abcdef" at width 3 becomes "abc".
    ''' </summary>
    Function Espacio(ByVal sTexto As String, ByVal iAncho As Integer, Optional ByVal bDerecha As Boolean = False) As String
        If bDerecha Then
            If Len(sTexto) > iAncho Then
                Espacio = left(sTexto, iAncho)
            Else
                Espacio = Microsoft.VisualBasic.Right(Space(iAncho - Len(sTexto)) & sTexto, iAncho)
            End If
        Else
            Espacio = left(sTexto & Space(iAncho), iAncho)
        End If
    End Function
    ''' <summary>
    ''' Removes a percentage tax from a gross amount, so 116 at 16 gives 100.
    ''' </summary>
    Function SinIVA(ByVal nValor As Double, ByVal nIVA As Double) As Double
        Return nValor / (1 + nIVA / 100)
    End Function
    ''' <summary>
    ''' Sends mail through an HTTP GET to an external messaging service and returns the response
    ''' body, or "" when the status description is not OK.
    ''' </summary>
    Function correoEnviar(ByVal sEmisorNombre As String, ByVal sEmisorCorreo As String, _
                          ByVal sDestinatarioNombre As String, ByVal sDestinatarioCorreo As String, ByVal sAsunto As String, ByVal sMensaje As String) As String
        ' Every part is URI-escaped. The message is appended as a bare query segment with no
        ' parameter name.
        Dim sURI As String = "http://www.mensajeria.example/mensajitos/enviar_correo.php?emisor=" & Uri.EscapeDataString(sEmisorNombre & "<" & sEmisorCorreo & ">") & _
                            "&destinatario=" & Uri.EscapeDataString(sDestinatarioNombre & "<" & sDestinatarioCorreo & ">") & _
                            "&asunto=" & Uri.EscapeDataString(sAsunto) & "&" & Uri.EscapeDataString(sMensaje)

        ' The request uses the current Windows credentials.
        Dim http_request As Net.WebRequest = Net.HttpWebRequest.Create(sURI)
        http_request.Credentials = Net.CredentialCache.DefaultCredentials
        ' GetResponse throws WebException on an error status code, so such failures reach the
        ' caller as exceptions instead of returning "".
        Dim http_reply As Net.HttpWebResponse = CType(http_request.GetResponse(), Net.HttpWebResponse)
        Dim dataStream As IO.Stream
        Dim reader As IO.StreamReader
        Dim sRes As String

        If http_reply.StatusDescription.ToLower = "ok" Then
            dataStream = http_reply.GetResponseStream()
            reader = New IO.StreamReader(dataStream)
            sRes = reader.ReadToEnd()
            reader.Close()
            dataStream.Close()
            http_reply.Close()
            Return sRes
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' True only for numeric input greater than zero. "0", "-3" and "abc" all give False.
    ''' </summary>
    Function esNumeroPositivo(ByVal vDato As Object) As Boolean
        Dim bOk As Boolean = False

        If IsNumeric(vDato) Then
            If Valor(vDato) > 0 Then
                bOk = True
            End If
        End If
        esNumeroPositivo = bOk
    End Function
    ''' <summary>
    ''' Reports whether a file, or with bEsDir also a directory, matches the path. Dir accepts
    ''' wildcards, so a pattern that matches anything counts as found.
    ''' </summary>
    Function File(ByVal sFileName As String, Optional ByVal bEsDir As Boolean = False) As Boolean
        On Error Resume Next
        Dim sDrive, s As String

        If InStr(sFileName, "\\") Then
            s = sFileName
            sDrive = mb.getToken(s, "\\")
            sDrive = mb.getToken(s, "\")
            If IsNumeric(left(sDrive, 1)) Then
                sDrive = UCase(getODBC("CONEXION", sINI("Servicio", "Conexion")))
                sDrive = UCase(getToken(sDrive, "-"))
            End If
        End If
        ' An empty name returns False before Dir is called.
        If sFileName = "" Then
            Return False
        End If

        ' With vbDirectory, Dir matches directories as well as ordinary files.
        If bEsDir Then
            Return Dir(sFileName, vbDirectory) <> ""
        Else
            Return Dir(sFileName) <> ""
        End If
    End Function
    ''' <summary>
    ''' A value kept by the program's settings (GetSetting) under section and key.
    ''' </summary>
    Function sINI(ByVal sSeccion As String, ByVal sClave As String) As String
        ' Reads from the per-user settings store under Application.ProductName and returns "" when
        ' the key is missing.
        Return GetSetting(Application.ProductName, sSeccion, sClave, "")
    End Function
    ''' <summary>
    ''' Extracts only the tax part of a gross amount, so 116 at 16 gives 16. This amount plus SinIVA
    ''' gives back the gross.
    ''' </summary>
    Function SoloIVA(ByVal nValor As Double, ByVal nIVA As Double) As Double
        Return (nValor / (1 + nIVA / 100)) * (nIVA / 100)
    End Function
    ''' <summary>
    ''' Gives a yyyy-MM period key for the month of the date.
    ''' </summary>
    Function getPeriodo(ByVal dFecha As Date) As String
        Return Format(dFecha, "yyyy-MM")
    End Function
    ''' <summary>
    ''' Builds the last day of the month from getMaxDias.
    ''' </summary>
    Function getFinalMes(ByVal dFecha As Date) As Date
        Return DateSerial(Year(dFecha), Month(dFecha), getMaxDias(Year(dFecha), Month(dFecha)))
    End Function
    ''' <summary>
    ''' Returns the number of days in the month. A month outside 1 to 12 keeps the default of 30.
    ''' </summary>
    Function getMaxDias(ByVal iAño As Integer, ByVal iMes As Integer) As Integer
        Dim iDias As Integer = 30

        Select Case iMes
            Case 1, 3, 5, 7, 8, 10, 12
                iDias = 31
            Case 4, 6, 9, 11
                iDias = 30
            Case 2   ' Año bisiesto.
                ' Gregorian leap rule: the year is divisible by 4, and either not by 100 or also
                ' by 400. So 2000 gives 29 and 1900 gives 28.
                If iAño Mod 4 = 0 And (iAño Mod 100 <> 0 Or iAño Mod 400 = 0) Then
                    iDias = 29
                Else
                    iDias = 28
                End If
        End Select
        Return iDias
    End Function
    ''' <summary>
    ''' Quotes and escapes the text the same way texto does.
    ''' </summary>
    Function SQLTexto(ByVal sSQL As String) As String
        Return "'" & addSlashes(sSQL) & "'"
    End Function
    ''' <summary>
    ''' Appends one column name in backticks, and its literal, to two parallel comma lists that the
    ''' caller keeps for an INSERT. For example, ("id",5,"N") and then ("nom","O'Hara","C") give
    ''' `id`,`nom` and 5,'O\'Hara'.
    ''' </summary>
    Sub SetVariable(ByVal sNombre As String, ByVal vValor As Object, ByVal sTipo As String, ByRef sCampos As String, ByRef sValores As String)
        ' Commas are added only after the first column, so both lists must start empty and be
        ' passed together on every call.
        If Not sCampos = "" Then
            sCampos = sCampos & ","
            sValores = sValores & ","
        End If
        sCampos = sCampos & "`" & sNombre & "`"
        ' The type code chooses the literal form. N goes through Valor, C is quoted text, L is
        ' inserted raw, and D is a quoted date.
        If sTipo = "N" Or sTipo = "Numérico" Then
            sValores = sValores & Valor(vValor)
        ElseIf sTipo = "C" Or sTipo = "Caracter" Then
            sValores = sValores & texto(vValor)
        ElseIf sTipo = "L" Then
            ' The value is concatenated unquoted, so it must already be valid SQL.
            sValores = sValores & vValor
        ElseIf sTipo = "D" Then
            sValores = sValores & fecha(vValor)
        ElseIf sTipo = "F" Or sTipo = "Fecha" Then
            If IsDate(vValor) Then
                ' A value equal to "12:00:00 a.m." is written as NULL. Every other value, whether
                ' a date or not, goes through fecha.
                If vValor = "12:00:00 a.m." Then
                    sValores = sValores & "NULL"
                Else
                    sValores = sValores & fecha(vValor)
                End If
            Else
                sValores = sValores & fecha(vValor)
            End If
        ElseIf sTipo = "T" Or sTipo = "H" Then
            ' Times are written as quoted HH:mm:ss.
            sValores = sValores & texto(Format(vValor, "HH:mm:ss"))
        Else
            MsgBox("El campo(" & sNombre & "), tiene un tipo(" & sTipo & ") desconocido", MsgBoxStyle.Critical)
        End If
    End Sub
    ''' <summary>
    ''' Looks for an installed printer whose name matches, ignoring case, and stops at the first
    ''' match.
    ''' </summary>
    Sub SetPrinter(ByVal sDeviceName As String)
        Dim PrinterSettings As System.Drawing.Printing.PrinterSettings

        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
            MsgBox("No existen impresoras en esta computadora", MsgBoxStyle.Critical)
        Else
            For Each sImpresora As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                If UCase(sImpresora) = UCase(sDeviceName) Then
                    PrinterSettings = New System.Drawing.Printing.PrinterSettings
                    PrinterSettings.PrinterName = sImpresora
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Lists the options ("P = Perfecta, N = Nestle") under the message and returns the option
    ''' typed, sOmision offered; "" on cancel.
    ''' </summary>
    Function winOpt(ByVal sMensaje As String, ByVal sTextos As String, ByVal sOpciones As String, ByVal sOmision As String) As String
        ' Pairs options with texts by index, so sTextos needs at least as many entries as
        ' sOpciones.
        Dim aTextos() As String = Split(sTextos, ","), aOpciones() As String = Split(sOpciones, ",")
        For i As Integer = 0 To UBound(aOpciones)
            ' The first option starts on a new line under the message, and the rest follow
            ' separated by commas.
            sMensaje = sMensaje & IIf(i = 0, vbCrLf, ", ") & aOpciones(i) & " = " & aTextos(i)
        Next
        ' Uses this class's InputBox with type "C", a plain text box, and upper-cases the answer
        ' so it can be compared with the option letters.
        Return UCase(InputBox(sMensaje, "", sOmision, "C"))
    End Function
    ''' <summary>
    ''' Returns Form.ActiveForm, or the fallback below. Returns Nothing when no form is active and
    ''' no MDI container is open.
    ''' </summary>
    Function getActiveForm() As Form
        Dim frmActivo As Form = Form.ActiveForm

        If frmActivo Is Nothing Then
            ' If no form is reported as active, use the active MDI child
            ' of the MDI container, or the container itself.
            For Each frm As Form In Application.OpenForms
                If frm.IsMdiContainer Then
                    If frm.ActiveMdiChild IsNot Nothing Then
                        frmActivo = frm.ActiveMdiChild
                    Else
                        frmActivo = frm
                    End If
                    Exit For
                End If
            Next
        End If
        Return frmActivo
    End Function
    ''' <summary>
    ''' Returns a quoted yyyy-MM-dd literal. "", the 1900-01-01 marker and Date.MinValue all become
    ''' '0000-00-00'.
    ''' </summary>
    Function getFecha(ByVal sFecha As String) As String
        Dim d As Date

        If sFecha = "0000-00-00" Then
            Return mb.texto(sFecha)
        ElseIf sFecha = "" Then
            Return mb.texto("0000-00-00")
        End If
        ' An implicit String-to-Date conversion. Text that cannot be parsed raises
        ' InvalidCastException.
        d = sFecha
        If d = DateSerial(1900, 1, 1) Or d = Date.MinValue Then
            Return mb.texto("0000-00-00")
        End If
        Return mb.texto(Format(d, "yyyy-MM-dd"))
    End Function
    ''' <summary>
    ''' Same mapping as getFecha, without quotes. It also treats "0001-01-01" as the zero date.
    ''' </summary>
    Function string2Date(ByVal sFecha As String) As String
        Dim d As Date

        If sFecha = "0000-00-00" Then
            Return sFecha
        ElseIf sFecha = "" Or sFecha = "0001-01-01" Then
            Return "0000-00-00"
        End If
        d = sFecha
        If d = DateSerial(1900, 1, 1) Then
            Return "0000-00-00"
        End If
        Return Format(d, "yyyy-MM-dd")
    End Function
    ''' <summary>
    ''' Fills the combo box with the installed printer names and preselects the default printer by
    ''' setting its Text.
    ''' </summary>
    Sub llenarPrinter(ByRef cbo As ComboBox)
        Dim x As Integer
        Dim PrinterSettings As System.Drawing.Printing.PrinterSettings

        cbo.Items.Clear()
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
            MsgBox("No existen impresoras en esta computadora", MsgBoxStyle.Critical)
        Else
            For x = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                cbo.Items.Add(System.Drawing.Printing.PrinterSettings.InstalledPrinters(x))
            Next
            If cbo.Items.Count > 0 Then
                ' Errors while reading the default printer's settings are ignored, and the list
                ' stays filled.
                On Error Resume Next
                PrinterSettings = New System.Drawing.Printing.PrinterSettings
                cbo.Text = PrinterSettings.PrinterName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Splits a SELECT statement into its clauses. It returns False with a message when the
    ''' statement does not start with select or has no from. Keywords are matched case-insensitively
    ''' as substrings.
    ''' </summary>
    Function tokenSplitSelectQuery(ByVal sQuery As String, ByRef sSelect As String, ByRef sFrom As String, ByRef sWhere As String, _
                             ByRef sGroupBy As String, ByRef sHaving As String, ByRef sOrderBy As String, ByRef sLimit As String) As Boolean
        Dim sTexto As String = sQuery.Trim.Replace("  ", " ")
        Dim sPalabra As String = ""

        ' The first word must be select. getToken consumes it, so sTexto then starts with the
        ' column list.
        sPalabra = getToken(sTexto, " ")
        If Not sPalabra.ToLower = "select" Then
            MsgBox("Error, el query no tiene select o no empieza con select", MsgBoxStyle.Critical)
            Return False
        End If
        ' The column list is everything up to from. If from is missing, getToken empties sTexto.
        sSelect = getToken(sTexto, "from").Trim
        If sTexto = "" Then
            MsgBox("Error, el query no tiene from", MsgBoxStyle.Critical)
            Return False
        End If
        ' Each stage cuts up to the next clause keyword. When a keyword is missing, getToken
        ' returns the whole remainder and empties sTexto, so the code puts the text back and tries
        ' the next keyword in clause order.
        sPalabra = getToken(sTexto, "where")
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "group by")
        End If
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "having")
        End If
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "order by")
        End If
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "limit")
        End If
        ' For "select a from t where x=1 group by a having c>1 order by a limit 5" this gives "t",
        ' and sTexto continues after where.
        sFrom = sPalabra.Trim
        sPalabra = getToken(sTexto, "group by")
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "having")
        End If
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "order by")
        End If
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "limit")
        End If
        ' In that example the stages give "x=1", then "c>1" for having, "a" for order by and "5"
        ' for limit.
        sWhere = sPalabra.Trim
        sPalabra = getToken(sTexto, "having")
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "order by")
        End If
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "limit")
        End If
        sHaving = sPalabra.Trim
        sPalabra = getToken(sTexto, "order by")
        If sTexto = "" Then
            sTexto = sPalabra
            sPalabra = getToken(sTexto, "limit")
        End If
        sOrderBy = sPalabra.Trim
        ' Whatever follows limit is the rest of the text. With no limit keyword, getToken returns
        ' the whole remainder.
        sPalabra = getToken(sTexto, "limit")
        sLimit = sPalabra.Trim

        Return True
    End Function
    ''' <summary>
    ''' Takes the first item of a comma-separated field list and splits it into table, name and
    ''' alias. "c.nombre as n, x" gives "c", "nombre" and "n", and leaves " x" in sTexto.
    ''' </summary>
    Sub tokenPrimerCampo(ByRef sTexto As String, ByRef sTabla As String, ByRef sNombre As String, ByRef sAlias As String)
        Dim s As String
        Dim sTem As String = getToken(sTexto, ",")

        ' Without a dot, getToken returns the whole item and empties sTem, so the table stays
        ' empty and the item is put back as the name.
        s = getToken(sTem, ".")
        If sTem = "" Then
            sTabla = ""
            sTem = s
        Else
            sTabla = s
        End If
        ' Without " as ", the alias is the field name itself.
        sNombre = getToken(sTem, " as ")
        If sTem = "" Then
            sAlias = sNombre
        Else
            sAlias = sTem
        End If
    End Sub
    ''' <summary>
    ''' Writes the text to a file through FileSystemObject. On failure it shows the error in a
    ''' message box titled MBString2File.
    ''' </summary>
    Sub string2File(ByVal sFile As String, ByVal sTexto As String)
        Dim oFileSystemObject, oTextStream As Object
        Try
            oFileSystemObject = CreateObject("Scripting.FileSystemObject")
            ' The True argument overwrites an existing file.
            oTextStream = oFileSystemObject.CreateTextFile(sFile, True)
            oTextStream.Write(sTexto)
            oTextStream.Close()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & sFile, , "MBString2File")
        End Try
    End Sub
    ''' <summary>
    ''' Lowers each character code by one. deCrypt reverses it.
    ''' </summary>
    Function crypt(ByVal sDato As String) As String
        Dim sRes As String
        Dim sChar As String
        Dim iAscii As Long
        Dim c As Integer

        sRes = ""
        For c = 1 To Len(sDato)
            sChar = Mid$(sDato, c, 1)
            iAscii = Asc(sChar)
            sRes = sRes & Chr(iAscii - 1)
        Next
        Return sRes
    End Function
    ''' <summary>
    ''' Orders String elements between iFrom and iTo by swapping them around a moving pair of
    ''' indexes, then recurses on both sides. The array reference is passed ByVal, but the swaps
    ''' change the caller's array elements.
    ''' </summary>
    Sub QuickSort(ByVal Value() As String, Optional ByVal iFrom As Integer = -1, Optional ByVal iTo As Integer = -1)
        Dim x, i, j, Temp As Integer

        ' -1 stands for the array bounds, so a call with only the array covers all of it.
        If iFrom = -1 Then iFrom = 0
        If iTo = -1 Then iTo = UBound(Value)
        i = iFrom
        j = iTo
        ' A range of one element or less ends the recursion.
        If (Math.Abs(i - j) < 1) Or i >= j Then Exit Sub
        While (Math.Abs(i - j) >= 1)
            For x = iFrom + 1 To iTo
                If Value(i) <= Value(j) Then
                    i = i + 1
                    Swap(Value(i), Value(j))
                    Exit For
                End If
            Next
            For x = iFrom + 1 To iTo
                If Value(i) < Value(j) Then
                    j = j - 1
                Else
                    Swap(Value(i), Value(j))
                    Exit For
                End If
            Next
        End While
        ' The element at i stays put, and each side is then handled separately.
        QuickSort(Value, iFrom, i - 1)
        QuickSort(Value, i + 1, iTo)
    End Sub
    ''' <summary>
    ''' Exchanges two values through Object. When array elements of another type are passed, VB
    ''' writes the swapped values back into them after the call.
    ''' </summary>
    Sub Swap(ByRef a As Object, ByRef b As Object)
        Dim c As Object
        c = a
        a = b
        b = c
    End Sub
    ''' <summary>
    ''' Shows frmInputBox with a control chosen by sTipo. D and F use a date picker, H and T a time
    ''' picker, N a numeric field, and anything else a text box. It returns the typed value, or a
    ''' type-specific empty value when the dialog is not confirmed.
    ''' </summary>
    Function InputBox(ByVal Pregunta As String, ByVal Titulo As String, ByVal PorOmision As String, ByVal sTipo As String, Optional ByVal PasswordChar As String = "", Optional ByVal Max As Integer = 0, Optional ByVal bPermiteBlanco As Boolean = True, Optional ByVal Min As Integer = 0, Optional ByVal valorMaximo As Integer = 0) As Object
        ' A minimum above the maximum is reported and then lowered to the maximum.
        If Min > Max Then
            MsgBox("El mínimo no debe ser mayor que el máximo", MsgBoxStyle.Critical)
            Min = Max
        End If
        Dim f As New frmInputBox
        With f
            .tipo = sTipo
            .lblPrompt.Text = Pregunta
            .Text = Titulo
            .txt.PasswordChar = PasswordChar
            .txt.MaxLength = Max
            .minimo = Min
            .valorMaximo = valorMaximo
            If sTipo = "D" Or sTipo = "F" Then
                .fec.Value = PorOmision
                .fec.Visible = True
                .num.Visible = False
                .txt.Visible = False
            ElseIf sTipo = "H" Or sTipo = "T" Then
                .fec.Format = DateTimePickerFormat.Time
                .fec.Value = PorOmision
                .fec.Visible = True
                .num.Visible = False
                .txt.Visible = False
            ElseIf sTipo = "N" Then
                .fec.Visible = False
                .txt.Visible = False
                .num.Visible = True
                .num.Text = PorOmision
            Else
                .fec.Visible = False
                .num.Visible = False
                .txt.Visible = True
                .txt.Text = PorOmision
            End If
            .bPermiteBlanco = bPermiteBlanco
            ' If ShowDialog raises, the form is shown non-modally and focused instead, and the
            ' result below is read right away.
            On Error Resume Next
            .ShowDialog()
            If Err.Number Then
                .Show()
                .Focus()
            End If
            ' On OK, dates come back as yyyy-MM-dd text, times as the picker value, numbers
            ' through Valor, and other types as the typed text.
            If .ok Then
                If sTipo = "D" Or sTipo = "F" Then
                    InputBox = Format(.fec.Value, "yyyy-MM-dd")
                ElseIf sTipo = "H" Or sTipo = "T" Then
                    InputBox = .fec.Value
                ElseIf sTipo = "N" Then
                    InputBox = mb.Valor(.num.Text)
                Else
                    InputBox = .txt.Text
                End If
            Else
                ' On cancel, a date returns the 1900-01-01 marker, which date2String and getFecha
                ' map to zero dates. A number returns 0, and text or time returns "".
                If sTipo = "D" Or sTipo = "F" Then
                    InputBox = DateSerial(1900, 1, 1)
                ElseIf sTipo = "H" Or sTipo = "T" Then
                    InputBox = ""
                ElseIf sTipo = "N" Then
                    InputBox = 0
                Else
                    InputBox = ""
                End If
            End If
            .Close()
        End With
    End Function
    ''' <summary>
    ''' Deletes only when File finds a match. Kill accepts wildcards, so a pattern deletes every
    ''' matching file.
    ''' </summary>
    Sub borrarArchivo(ByVal sFiles As String)
        If File(sFiles) Then
            Kill(sFiles)
        End If
    End Sub
    ''' <summary>
    ''' Returns the next table name from FROM and JOIN text and consumes it from sFrom. For "from a
    ''' inner join b on x inner join c on y", successive calls give "a", "b" and "c", and sFrom ends
    ''' up as "".
    ''' </summary>
    Function getNextTabla(ByRef sFrom As String) As String
        getNextTabla = ""
        If sFrom = "" Then Exit Function
        ' A from found anywhere is used first. iPos is 1-based and Substring is 0-based, so iPos+4
        ' skips the keyword and the space after it.
        Dim iPos As Integer = InStr(sFrom.ToLower, "from")
        If Not iPos = 0 Then
            sFrom = sFrom.Substring(iPos + 4)
            Return getToken(sFrom, " ")
        ElseIf Not (left(sFrom.ToLower, 4) = "left" Or left(sFrom.ToLower, 5) = "right" Or left(sFrom.ToLower, 5) = "inner") Then
            ' A bare table name, for example one left at the front after an earlier join was cut,
            ' is taken as the next word. sFrom is emptied when no join follows.
            getNextTabla = getToken(sFrom, " ")
            iPos = InStr(sFrom.ToLower, "join")
            If iPos = 0 Then
                sFrom = ""
            End If
            Return getNextTabla
        End If
        ' For left, right or inner, the table right after join is taken. The text is then advanced
        ' past the next join, which skips the ON condition so that the next call starts at the
        ' following table.
        iPos = InStr(sFrom.ToLower, "join")
        If Not iPos = 0 Then
            sFrom = sFrom.Substring(iPos + 4)
            getNextTabla = getToken(sFrom, " ")
            iPos = InStr(sFrom.ToLower, "join")
            If iPos = 0 Then
                sFrom = ""
            Else
                sFrom = sFrom.Substring(iPos + 4)
            End If
            Return getNextTabla
        Else
            getNextTabla = getToken(sFrom, " ")
            Return sFrom
        End If
    End Function
    ''' <summary>
    ''' The 1900-01-01 marker becomes the zero timestamp. Other values are formatted as yyyy-MM-dd
    ''' HH:mm:ss.
    ''' </summary>
    Function dateTime2String(ByVal dFechaHora As Date) As String
        If dFechaHora = DateSerial(1900, 1, 1) Then
            Return "0000-00-00 00:00:00"
        ElseIf IsDBNull(dFechaHora) Then
            Return "0000-00-00 00:00:00"
        Else
            Return Format(dFechaHora, "yyyy-MM-dd HH:mm:ss")
        End If
    End Function
    ''' <summary>
    ''' The 1900-01-01 marker becomes 0000-00-00. Other dates are formatted as yyyy-MM-dd.
    ''' </summary>
    Function date2String(ByVal dFecha As Date) As String
        If dFecha = DateSerial(1900, 1, 1) Then
            Return "0000-00-00"
        ElseIf IsDBNull(dFecha) Then
            Return "0000-00-00"
        Else
            Return Format(dFecha, "yyyy-MM-dd")
        End If
    End Function
    ''' <summary>
    ''' Blocks the calling thread. On the UI thread the window stops responding for that time.
    ''' </summary>
    Sub delay(ByVal iMilisegundos As Integer)
        System.Threading.Thread.Sleep(iMilisegundos)
    End Sub
    ''' <summary>
    ''' Cuts the first iAncho characters off sTexto. With "abcdef" and 4 it returns "abcd" and
    ''' leaves "ef". Shorter text is returned whole, and sTexto is emptied.
    ''' </summary>
    Function getTokenAncho(ByRef sTexto As String, ByVal iAncho As Integer) As String
        If Len(sTexto) <= iAncho Then
            getTokenAncho = sTexto
            sTexto = ""
        Else
            getTokenAncho = left(sTexto, iAncho)
            sTexto = Mid(sTexto, iAncho + 1)
        End If
    End Function
    ''' <summary>
    ''' Left-pads the trimmed text by half the free space, rounded down. "abc" at width 9 gets 3
    ''' spaces. Text that is too long goes to breakeString with centering on.
    ''' </summary>
    Function centra(ByVal sTexto As String, ByVal iAncho As Integer) As String
        Dim i As Integer = iAncho - Len(sTexto)

        If i < 0 Then
            Return breakeString(sTexto, iAncho, True)
        Else
            ' The padding is computed from the untrimmed length, so surrounding spaces reduce it.
            Return repeat(Int(i / 2), " ") & Trim(sTexto)
        End If
    End Function
    ''' <summary>
    ''' Wraps text into lines of at most iAncho characters. It builds them in a clsString through
    ''' Add and returns its Texto.
    ''' </summary>
    Function breakeString(ByVal sTexto As String, ByVal iAncho As Integer, ByVal bCentra As Boolean) As String
        Dim i As Integer
        Dim x As New clsString
        Dim sT As String = sTexto

        ' Text that already fits skips wrapping, and it is only centered or trimmed.
        If Len(sT) > iAncho Then
            x.Clear()
            Do While Not sT = ""
                ' A line break before the width limit ends the line there. Mid from i+2 skips the
                ' two-character CR LF.
                i = InStr(sT, vbNewLine)
                ' A break at position 1 adds an empty line.
                If i < iAncho And Not i = 0 Then
                    If i = 1 Then
                        x.Add(vbNewLine)
                    Else
                        If bCentra Then
                            x.Add(centra(left(sT, i - 1), iAncho) & vbNewLine)
                        Else
                            x.Add(Trim(left(sT, i - 1)) & vbNewLine)
                        End If
                    End If
                    sT = Mid(sT, i + 2)
                ElseIf Mid(sT, iAncho, 1) = " " Or Mid(sT, iAncho, 1) = "" Then
                    If bCentra Then
                        If Len(sT) > iAncho Then
                            x.Add(centra(Trim(left(sT, iAncho)), iAncho) & vbNewLine)
                        Else
                            x.Add(centra(Trim(left(sT, iAncho)), iAncho))
                        End If
                    Else
                        x.Add(Trim(Trim(left(sT, iAncho))) & vbNewLine)
                    End If
                    ' When the character at the width limit is a space, or lies past the end, the
                    ' text is cut exactly at the width.
                    sT = Mid(sT, iAncho + 1)
                Else
                    ' Otherwise the loop scans back for the last space or . , ; / and breaks after
                    ' it. "hola mundo" at width 6 breaks after the space, giving "hola" and then
                    ' "mundo".
                    For i = iAncho To 1 Step -1
                        If En(Mid(sT, i, 1), " .,;/") Then
                            If bCentra Then
                                x.Add(centra(left(sT, i), iAncho) & vbNewLine)
                            Else
                                x.Add(Trim(left(sT, i)) & vbNewLine)
                            End If
                            sT = Mid(sT, i + 1)
                            Exit For
                        End If
                    Next
                    ' When the scan finds no break character, the For loop leaves i at 0, and the
                    ' text is cut hard at the width.
                    If i = 0 Then
                        x.Add(left(sT, iAncho) & vbNewLine)
                        sT = Mid(sT, iAncho + 1)
                    End If
                End If
            Loop
            ' The loop runs until sT is empty, so this tail is reached with sT already "".
            If bCentra Then
                If sT <> "" Then x.Add(centra(left(sT, iAncho), iAncho))
            Else
                If Not sT = "" Then x.Add(Trim(left(sT, iAncho)))
            End If
        Else
            If bCentra Then
                x.Texto = centra(sT, iAncho)
            Else
                x.Texto = Trim(sT)
            End If
        End If
        Return x.Texto
    End Function
    ''' <summary>
    ''' True when sStr equals one character of sGrupo. A string longer than one character, or an
    ''' empty one, never matches.
    ''' </summary>
    Function En(ByVal sStr As String, ByVal sGrupo As String) As Boolean
        Dim b As Boolean = False

        For x As Integer = 1 To Len(sGrupo)
            If Mid(sGrupo, x, 1) = sStr Then
                b = True
                Exit For
            End If
        Next
        Return b
    End Function
    ''' <summary>
    ''' Turns each byte into one character through Chr.
    ''' </summary>
    Function ArrayToString(ByVal bytes As Byte()) As String
        If bytes.Length = 0 Then
            Return String.Empty
        End If
        Dim sb As New Text.StringBuilder(bytes.Length * 4)
        For Each b As Byte In bytes
            sb.Append(Chr(b))
        Next
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Builds the first day of the month of the date.
    ''' </summary>
    Function getInicioMes(ByVal dFecha As Date) As Date
        Return DateSerial(Year(dFecha), Month(dFecha), 1)
    End Function
    ''' <summary>
    ''' A new PrintDocument starts with the system default printer, so its name is that printer's
    ''' name.
    ''' </summary>
    Function impresoraDefault() As String
        Dim d As New Printing.PrintDocument
        Return d.PrinterSettings.PrinterName
    End Function
    ''' <summary>
    ''' Returns the compatibility Printer whose DeviceName equals PrinterName exactly. Otherwise it
    ''' returns the one for the default printer, or Nothing if neither is found.
    ''' </summary>
    Function impresora(ByVal PrinterName As String) As Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Dim p As Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer = Nothing

        For Each imp As Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer In Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.GlobalModule.Printers
            If imp.DeviceName = PrinterName Then
                Return imp
            ElseIf imp.DeviceName = impresoraDefault() Then
                ' Remembers the default printer while the loop keeps looking for an exact match.
                p = imp
            End If
        Next
        Return p
    End Function
    ''' <summary>
    ''' Unqualified left calls in this class resolve to this wrapper of Microsoft.VisualBasic.Left.
    ''' A width longer than the text returns the whole text.
    ''' </summary>
    Function left(ByVal sTexto As String, ByVal iAncho As Integer) As String
        Return Microsoft.VisualBasic.Left(sTexto, iAncho)
    End Function
End Class
