' Stands in for the mail gateway that 001_Libreria/src/clsMB.vb (correoEnviar) calls over HTTP:
' GET http://www.mensajeria.example/mensajitos/enviar_correo.php?emisor=..&destinatario=..&asunto=..&<message>.
' A listener on loopback only (127.0.0.1), reached as the HTTP proxy: Stubs.PasarelaCorreo.Iniciar(puerto)
' starts it on a background thread (0 = any free port) and returns the port; the calling process then
' points WebRequest at it with the http_proxy variable (http://127.0.0.1:<port>), which Mono's default
' proxy reads. Nothing leaves the machine. Each request is answered "200 OK" with the body "OK" and
' appended to <STUBS_SPOOL>/correo.txt: a header line with the gateway path, then one line per
' parameter ("emisor: ..."), the part without a key as "mensaje: ...", all decoded.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Namespace Stubs
    Public Class PasarelaCorreo
        Private Shared escucha As TcpListener

        Public Shared Function Iniciar(ByVal puerto As Integer) As Integer
            If escucha Is Nothing Then
                escucha = New TcpListener(IPAddress.Loopback, puerto)
                escucha.Start()
                Dim hilo As New Threading.Thread(AddressOf Atender)
                hilo.IsBackground = True
                hilo.Start()
            End If
            Return CType(escucha.LocalEndpoint, IPEndPoint).Port
        End Function

        Private Shared Sub Atender()
            Do
                Using cliente As TcpClient = escucha.AcceptTcpClient()
                    Dim flujo As NetworkStream = cliente.GetStream()
                    Dim lector As New StreamReader(flujo, Ajustes.Ansi)
                    Dim sUrl As String = lector.ReadLine().Split(" "c)(1)   ' GET <url> HTTP/1.1
                    Do While lector.ReadLine() <> ""   ' headers
                    Loop
                    Dim i As Integer = sUrl.IndexOf("?"c)
                    Dim sb As New Text.StringBuilder("=== " & Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & If(i < 0, sUrl, sUrl.Substring(0, i)) & " ===" & vbCrLf)
                    If i >= 0 Then
                        For Each sParte As String In sUrl.Substring(i + 1).Split("&"c)
                            Dim j As Integer = sParte.IndexOf("="c)
                            If j < 0 Then
                                sb.Append("mensaje: " & Uri.UnescapeDataString(sParte) & vbCrLf)
                            Else
                                sb.Append(sParte.Substring(0, j) & ": " & Uri.UnescapeDataString(sParte.Substring(j + 1)) & vbCrLf)
                            End If
                        Next
                    End If
                    Ajustes.AgregarSpool("correo", sb.ToString())
                    Dim respuesta As Byte() = Ajustes.Ansi.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Type: text/plain" & vbCrLf &
                                                                    "Content-Length: 2" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & "OK")
                    flujo.Write(respuesta, 0, respuesta.Length)
                End Using
            Loop
        End Sub
    End Class
End Namespace
