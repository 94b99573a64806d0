' Stands in for no outside product: the settings and helpers shared by every stand-in in stubs/.
'
' Settings (environment variables, read on every use):
'   STUBS_SPOOL     folder where the stand-ins write what would have gone to a printer or to Excel
'                   (printer spool files <device>.txt, Excel CSV files). Default: the folder
'                   "spool" under the program's folder (AppDomain BaseDirectory). Made when needed.
'   STUBS_PRINTERS  comma-separated list of the "installed" printers, seen by the VB6 Printers
'                   collection; the first one is the default printer. Default: "TM-T88,PDF".
'
' Text files are written and read as ANSI, taken as Latin-1 (ISO-8859-1): every byte is one
' character, so files round-trip byte for byte and printer control codes stay as they are.
Imports System.IO

Namespace Stubs
    Friend Module Ajustes
        Public ReadOnly Ansi As Text.Encoding = Text.Encoding.GetEncoding(28591)

        Public Function CarpetaSpool() As String
            Dim sCarpeta As String = Environment.GetEnvironmentVariable("STUBS_SPOOL")
            If String.IsNullOrEmpty(sCarpeta) Then sCarpeta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "spool")
            sCarpeta = Ruta(sCarpeta)
            Directory.CreateDirectory(sCarpeta)
            Return sCarpeta
        End Function

        Public Function Impresoras() As String()
            Dim sLista As String = Environment.GetEnvironmentVariable("STUBS_PRINTERS")
            If sLista Is Nothing Then sLista = "TM-T88,PDF"
            Dim lista As New List(Of String)
            For Each s As String In sLista.Split(","c)
                If s.Trim() <> "" Then lista.Add(s.Trim())
            Next
            Return lista.ToArray()
        End Function

        ' Spool file of a device: <spool>\<device>.txt, with characters not allowed in a file name
        ' (and path separators) turned into "_"; an empty device name gives "default".
        Public Function ArchivoSpool(ByVal sDispositivo As String) As String
            Dim sNombre As String = If(String.IsNullOrEmpty(sDispositivo), "default", sDispositivo)
            For Each c As Char In Path.GetInvalidFileNameChars()
                sNombre = sNombre.Replace(c, "_"c)
            Next
            sNombre = sNombre.Replace("\"c, "_"c).Replace("/"c, "_"c).Replace(":"c, "_"c)
            Return Path.Combine(CarpetaSpool(), sNombre & ".txt")
        End Function

        Public Sub AgregarSpool(ByVal sDispositivo As String, ByVal sTexto As String)
            File.AppendAllText(ArchivoSpool(sDispositivo), sTexto, Ansi)
        End Sub

        ' Paths come from Windows-minded code ("C:\x\y" style separators): outside Windows the
        ' backslashes become the system's separator.
        Public Function Ruta(ByVal sRuta As String) As String
            If Path.DirectorySeparatorChar <> "\"c AndAlso sRuta IsNot Nothing Then
                Return sRuta.Replace("\"c, Path.DirectorySeparatorChar)
            End If
            Return sRuta
        End Function
    End Module
End Namespace
