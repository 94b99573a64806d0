' Drives a receipt printer through one of three outputs chosen in the constructor from the
' cash-register settings in cnx.caj: a Windows printer object that buffers text in sDoc, a serial
' port, or raw strings sent to the printer named in parametros_tienda. Text output flows through
' imprime into imprimeBloque, which splits it into tiquete_buffer-sized chunks for the serial and
' parallel paths. Most control sequences are configuration strings that the database evaluates
' through getValor; a few are fixed escape strings. The serial port opens on the first write and
' is closed by Eject or cerrarPuerto.
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
Imports System.IO.Ports

Public Class clsTM
    Dim mb As New clsMB

    Public com As SerialPort
    Public cnx As conexion
    ''' <summary>
    ''' usaSerial and usaParalelo are kept opposite by esSerial; in Windows mode neither is set, so
    ''' both stay False.
    ''' </summary>
    Public usaSerial As Boolean
    Public usaParalelo As Boolean
    Public puertoNumero As Integer
    ''' <summary>
    ''' Only set by abrirPuerto.
    ''' </summary>
    Public Transac As String
    Dim sTiquete As New clsString
    ''' <summary>
    ''' Holds the text for the Windows printer until fullCut or Eject prints it and clears it.
    ''' </summary>
    Dim sDoc As New clsString

    'Windows Tiquetes
    Dim prt As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer

    Public Property esSerial() As Boolean
        Get
            Return usaSerial
        End Get
        Set(ByVal value As Boolean)
            If value Then
                usaSerial = True
                usaParalelo = False
            Else
                usaSerial = False
                usaParalelo = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Closes the serial port first because SerialPort.PortName cannot be changed while open. A
    ''' value n names the port COMn; 0 keeps the current name.
    ''' </summary>
    Public Property Puerto() As Integer
        Get
            Return puertoNumero
        End Get
        Set(ByVal value As Integer)
            puertoNumero = value
            ' com exists only when the constructor chose serial, so this guard keeps the setter
            ' from touching a null port in the other modes.
            If usaSerial Then
                If com.IsOpen Then com.Close()
                If value <> 0 Then
                    com.PortName = "COM" & value
                End If
            End If
        End Set
    End Property

    Public Sub parallelOn()
        imprimirLF(getParallelOn())
    End Sub
    ''' <summary>
    ''' An empty configuration value makes getValor return "", so parallelOn then prints only a line
    ''' break.
    ''' </summary>
    Public Function getParallelOn() As String
        Return getValor(cnx.caj.tiquete_parallel_on)
    End Function

    Public Sub parallelOff()
        imprimirLF(getParallelOff)
    End Sub
    Public Function getParallelOff() As String
        Return getValor(cnx.caj.tiquete_parallel_off)
    End Function

    Public Sub journalOn()
        imprime(getJournalOn & vbCrLf)
    End Sub
    Public Function getJournalOn() As String
        ' A fixed sequence, not read from configuration like the other get methods.
        Return Chr(27) & "c0" & Chr(1)
    End Function


    Public Sub fullCut()
        ' In Windows mode a cut means printing the buffered text and starting a new page, not
        ' sending a cut sequence.
        If cnx.caj.usa_impresora_windows = "S" Then
            prt.Print(sDoc.Texto)
            prt.NewPage()
            sDoc.Clear()
        Else
            imprime(getFullCutStr)
        End If
    End Sub

    Public Function getFullCutStr() As String
        ' The warning is modal, so the caller continues only after it is dismissed; the returned
        ' sequence is the same either way.
        If cnx.caj.tiquete_cut_paper = "" And cnx.caj.tiquete_dos_rollos = "S" Then
            MsgBox("Espere que termine la impresión y luego Corte el tiquete", vbInformation)
        End If
        Return Chr(27) & "c02" & Chr(10) & Chr(27) & "i"
    End Function
    ''' <summary>
    ''' Configuration strings are written as expressions and rewritten into MySQL-style concat
    ''' arguments for the database to evaluate. Single quotes become double quotes, chr becomes
    ''' char, and + becomes a comma. For example, 'X'+chr(13) becomes select concat("X",char(13)) as
    ''' x. An empty setting returns "" without a query.
    ''' </summary>
    Function getValor(ByVal sTexto As String) As String
        If sTexto = "" Then Return ""
        Dim param As String = Replace(sTexto, "'", """")
        param = Replace(param, "chr", "char")
        param = Replace(param, "+", ",")
        Return cnx.executeByte("select concat(" & param & ") as x")
    End Function
    Public Sub wait()
        imprime(getWait() & vbCrLf)
    End Sub
    Public Function getWait() As String
        Return getValor(cnx.caj.tiquete_wait)
    End Function
    Public Sub slipOn()
        imprime(getSlipOn() & vbCrLf)
    End Sub
    Public Function getSlipOn() As String
        Return getValor(cnx.caj.tiquete_slip_on)
    End Function
    Public Sub slipOff()
        imprime(getSlipOff() & vbCrLf)
    End Sub
    Public Function getSlipOff() As String
        Return getValor(cnx.caj.tiquete_slip_off)
    End Function
    Public Sub init()
        imprime(getInit() & vbCrLf)
    End Sub
    Public Function getInit() As String
        Return getValor(cnx.caj.tiquete_inicializar)
    End Function
    ''' <summary>
    ''' Windows printer: prints the buffer, ends the document and empties the buffer. Otherwise
    ''' feeds iLineas blank lines, cuts and closes the serial port.
    ''' </summary>
    Public Sub Eject(ByVal iLineas As Integer)
        If cnx.caj.usa_impresora_windows = "S" Then
            prt.Print(sDoc.Texto)
            prt.EndDoc()
            sDoc.Clear()
        Else
            ' Feeds, then cuts, then closes the port, so the close happens only after the cut
            ' sequence has been written.
            imprime(mb.repeat(iLineas, vbCrLf))
            fullCut()
            cerrarPuerto()
        End If
    End Sub

    Private Function archivoImpresion() As String
        ' Read on every call, so each parallel chunk looks up the printer name for this store and
        ' register again.
        Return cnx.executeString("select tiquete_impresora from parametros_tienda where tienda=" & cnx.caj.tienda & " and caja=" & cnx.caj.caja)
    End Function

    Public Sub slipEject()
        ' Sends an ASCII form feed before the slip-off sequence.
        imprimirLF(Chr(&HC))
        imprimirLF(getSlipOff)
    End Sub
    Public Sub dobleDoble(ByVal sTexto As String)
        imprime(getDobleDoble(sTexto))
    End Sub

    Public Sub dobleDobleLF(ByVal sTexto As String)
        imprimirLF(getDobleDoble(sTexto))
    End Sub
    ''' <summary>
    ''' The text sits between a style sequence and a reset sequence. The get variants return the
    ''' string so callers can embed it, and the Sub variants print it with or without a line break.
    ''' </summary>
    Public Function getDobleDoble(ByVal sTexto As String) As String
        Return Chr(&H1B) & "!0" & sTexto & Chr(&H1B) & "!" & Chr(1)
    End Function
    Public Sub dobleSimple(ByVal sTexto As String)
        imprime(getDobleSimple(sTexto))
    End Sub
    Public Sub dobleSimpleLF(ByVal sTexto As String)
        imprimirLF(getDobleSimple(sTexto))
    End Sub
    Public Function getDobleSimple(ByVal sTexto As String) As String
        Return Chr(&H1B) & "! " & sTexto & Chr(&H1B) & "!" & Chr(1)
    End Function
    Public Sub simpleDoble(ByVal sTexto As String)
        imprime(getSimpleDoble(sTexto))
    End Sub
    Public Sub simpleDobleLF(ByVal sTexto As String)
        imprimirLF(getSimpleDoble(sTexto))
    End Sub
    Public Function getSimpleDoble(ByVal sTexto As String) As String
        Return Chr(&H1B) & "!" & Chr(&H10) & sTexto & Chr(&H1B) & "!" & Chr(&H1)
    End Function
    Public Sub abrirGaveta()
        imprime(getAbrirGaveta)
    End Sub
    Public Function getAbrirGaveta() As String
        Return getValor(cnx.caj.tiquete_abrir_gaveta)
    End Function
    ''' <summary>
    ''' Windows mode flushes any earlier buffered text as its own page, then buffers sTexto; sTexto
    ''' prints at the next fullCut or Eject. Otherwise the method prints line by line and counts
    ''' lines in i. The eighth printed line is written without a line break and followed by a cut.
    ''' That cut happens only once (fueExtenso), and later lines print with no further cut.
    ''' </summary>
    Public Sub imprimeConEject(ByVal sTexto As String)
        Dim fueExtenso As Boolean

        If cnx.caj.usa_impresora_windows = "S" Then
            fullCut()
            imprime(sTexto)
        Else
            fueExtenso = False

            Dim sTiquete As String = sTexto
            Dim sLinea As String = mb.getToken(sTiquete, vbCrLf, True)
            Dim i As Integer = 0
            ' The loop stops only when both the token and the remaining text are empty. An empty
            ' token with text still left prints as a blank line.
            Do While sLinea <> "" Or sTiquete <> ""
                If Len(sLinea) > cnx.caj.tiquete_ancho Then
                    ' A line wider than tiquete_ancho is printed in slices. With width 40, a
                    ' 95-character line gives slices starting at 1, 41 and 81, of 40, 40 and 15
                    ' characters.
                    For j As Integer = 1 To Len(sLinea) Step cnx.caj.tiquete_ancho
                        ' The eighth-line check also applies to slices, so the cut can fall inside
                        ' a wrapped line.
                        If i >= 7 And Not fueExtenso Then
                            fueExtenso = True
                            imprime(Mid(sLinea, j, cnx.caj.tiquete_ancho))
                            fullCut()
                            i = 0
                        Else
                            imprimirLF(Mid(sLinea, j, cnx.caj.tiquete_ancho))
                            i += 1
                        End If
                    Next
                Else
                    If i >= 7 And Not fueExtenso Then
                        imprime(sLinea)
                        fueExtenso = True
                        fullCut()
                        i = 0
                    Else
                        imprimirLF(sLinea)
                        i += 1
                    End If
                End If
                sLinea = mb.getToken(sTiquete, vbCrLf, True)
            Loop

            ' Short tickets are padded before the cut with 9 - i line breaks. For example, i = 3
            ' runs j from 3 to 8, giving 6 breaks.
            If i <> 0 And Not fueExtenso Then
                Dim sCad As String = ""
                For j As Integer = i To 8
                    sCad += vbCrLf
                Next
                imprime(sCad)
                fullCut()
            End If
        End If
    End Sub
    Public Sub imprime(ByVal sLinea As String)
        imprimeBloque(sLinea)
    End Sub

    Private Sub paraleloEscribir(ByVal sTexto As String)
        Dim puerto As String = archivoImpresion()
        RawPrinterHelper.SendStringToPrinter(puerto, sTexto)
    End Sub

    Public Sub imprimeBloque(ByVal sLinea As String)

        If cnx.caj.usa_impresora_windows = "S" Then
            sDoc.Add(sLinea)
        Else
            Dim Retry As Boolean

            ' Retry is local, so each call gets one retry. Parallel repeats the failing
            ' statement once; serial reopens the port before repeating. A second failure, or a
            ' port that cannot be reopened, only shows a message with the unsent text.
            On Error GoTo errorImprimir

            ' Empty text returns before the port is opened or the database is queried.
            If sLinea = "" Then Exit Sub

            If Len(sLinea) > cnx.caj.tiquete_ancho Then
            End If

            ' Unless the register is configured for CRLF, each CR LF pair is reduced to CR alone.
            If cnx.caj.tiquete_chr_lf <> "CRLF" Then
                sLinea = Replace(sLinea, vbCrLf, vbCr)
            End If

            If usaSerial Then
                If Not com.IsOpen Then com.Open()
                If Not com.IsOpen Then
                    MsgBox("clsTM:imprimeBloque" & vbCrLf & _
                    "El puerto no se pudo abrir. Se cerrará el programa por integridad de los datos", MsgBoxStyle.Critical)
                    Exit Sub
                End If
                ' The first chunk is up to tiquete_buffer characters.
                Dim sTemp As String = mb.getTokenAncho(sLinea, cnx.caj.tiquete_buffer)

                ' The status setting is read from the database. When it is S, each write waits for
                ' DSR. While DSR stays low, a message appears after every fifth delay and the wait
                ' continues with no limit. After the first chunk, the text is sent one character
                ' at a time.
                If cnx.executeString("select tiquete_status_impresora from parametros_tienda where tienda=" & cnx.caj.tienda & " and caja=" & cnx.caj.caja) = "S" Then
                    Do While sTemp <> ""
                        Dim contador As Integer = 0
                        If cnx.executeString("select tiquete_status_impresora from parametros_tienda where tienda=" & cnx.caj.tienda & " and caja=" & cnx.caj.caja) = "S" Then
                            Do While Not com.DsrHolding
                                contador += 1
                                If contador = 5 Then
                                    MsgBox("Impresora fuera de línea (DSRHolding)", MsgBoxStyle.Critical)
                                    contador = 0
                                End If
                                mb.delay(cnx.caj.tiquete_delay * 1000)
                            Loop
                        End If
                        com.Write(sTemp)
                        sTemp = mb.getTokenAncho(sLinea, 1)
                    Loop
                Else
                    ' Without status checking, chunks of tiquete_buffer characters are written
                    ' with a fixed delay after each one.
                    Do While sTemp <> ""
                        com.Write(sTemp)
                        mb.delay(cnx.caj.tiquete_delay * 1000)
                        sTemp = mb.getTokenAncho(sLinea, cnx.caj.tiquete_buffer)
                    Loop
                End If
            ElseIf usaParalelo Then
                Dim iPosicion As Integer
                Dim bBufferLleno As Boolean
                Dim sTemp As String = mb.getTokenAncho(sLinea, cnx.caj.tiquete_buffer)
                Dim sParte As String
                iPosicion = 0
                bBufferLleno = False
                ' Each chunk is trimmed to end before its last CR, unless that CR is absent,
                ' first, or at the buffer limit. The part from the CR onward goes back to the
                ' front of sLinea. With buffer 10 and chunk ABC CR DEFGHI, the CR is at 4, so ABC
                ' is sent and CR DEFGHI is read again next.
                Do While sTemp <> ""
                    If Len(sTemp) = cnx.caj.tiquete_buffer Then
                        bBufferLleno = True
                    Else
                        bBufferLleno = False
                    End If
                    iPosicion = InStrRev(sTemp, vbCr)
                    If iPosicion = 0 Then
                        'No hace nada, se cerrará el add bloque
                    ElseIf iPosicion = cnx.caj.tiquete_buffer Then
                        'no hace nada se cerrará el add bloque
                    ElseIf iPosicion = 1 Then
                        'No hace nada se cerrard el add bloque
                    Else
                        sParte = Left(sTemp, iPosicion - 1)
                        If Left(sLinea, 1) = vbLf Then
                            sLinea = Mid(sTemp, iPosicion) + sLinea
                        Else
                            sLinea = Mid(sTemp, iPosicion) + sLinea
                        End If
                        sTemp = sParte
                    End If
                    ' Each chunk goes separately to the printer named by archivoImpresion via
                    ' RawPrinterHelper.
                    paraleloEscribir(sTemp)
                    If bBufferLleno Then
                        If Len(sTemp) > 10 Then
                        End If
                    End If
                    sTemp = mb.getTokenAncho(sLinea, cnx.caj.tiquete_buffer)
                Loop
            End If

            Exit Sub
errorImprimir:
            If Not Retry And usaParalelo Then
                Retry = True
                Resume
            End If
            If Not Retry And usaSerial Then
                Retry = True
                If com.IsOpen Then
                    com.Close()
                End If
                If puertoAbrir() Then Resume
            End If
            MsgBox("Error: " & Err.Description & vbCrLf & "imprimiendo: " & sLinea, MsgBoxStyle.Critical)

        End If
    End Sub
    ''' <summary>
    ''' Reopens the serial port for imprimeBloque's retry; False when it cannot be opened.
    ''' </summary>
    Private Function puertoAbrir() As Boolean
        Try
            com.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The added CRLF may be reduced to CR by imprimeBloque, depending on tiquete_chr_lf.
    ''' </summary>
    Public Sub imprimirLF(ByVal sLinea As String)
        imprime(sLinea & vbCrLf)
    End Sub
    ''' <summary>
    ''' Only records the transaction; the serial port is opened when imprimeBloque first writes.
    ''' </summary>
    Public Sub abrirPuerto(ByVal sTransac As String)
        Transac = sTransac
    End Sub

    ''' <summary>
    ''' Only a serial port is closed; in parallel and Windows modes this does nothing. If closing
    ''' fails, the user is asked whether to retry, and Yes repeats the statement that failed.
    ''' </summary>
    Public Sub cerrarPuerto()
        Dim sCadena As New clsString
        Dim sDetalle As String
        On Error GoTo errorCerrar

        If usaSerial Then
            If com.IsOpen Then
                com.Close()
            End If
        End If

        Exit Sub
errorCerrar:

        If MsgBox("Error:" & vbCrLf & Err.Description & vbCrLf & "Linea:" & Erl() & vbCrLf & sDetalle & vbCrLf & "¿Desea reintentar?", vbQuestion + vbYesNo) = vbYes Then
            Resume
        End If

    End Sub

    ''' <summary>
    ''' Windows printing is chosen by usa_impresora_windows = "S". Otherwise a port name
    ''' starting with COM means serial, anything else parallel.
    ''' </summary>
    Public Sub New(ByVal con As conexion)
        cnx = con
        If cnx.caj.usa_impresora_windows = "S" Then
            ' The font size is fixed at 10, while the font name comes from configuration.
            prt = mb.impresora(cnx.caj.tiquete_impresora)
            prt.FontName = cnx.caj.tiquete_font_normal
            prt.FontSize = 10
            sDoc.Clear()
        Else
            If Left(cnx.caj.impresora_puerto.ToUpper, 3) = "COM" Then
                ' Only the port name is set here, so baud rate and the other settings stay at the
                ' SerialPort defaults.
                com = New SerialPort(cnx.caj.impresora_puerto)
                esSerial = True
            Else
                ' No SerialPort is created on this path, so com stays Nothing.
                esSerial = False
            End If
        End If
    End Sub
End Class
