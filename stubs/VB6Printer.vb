' Stands in for the VB6 compatibility printer (Microsoft.VisualBasic.PowerPacks.Printing.
' Compatibility.VB6: Printer and GlobalModule.Printers), with only what 001_Libreria/src/clsTM.vb
' and clsMB.vb (impresora) call: New, DeviceName, FontName, FontSize, Print, NewPage, EndDoc.
' No printing: each finished page (at NewPage or EndDoc) is appended to the device's spool file
' <STUBS_SPOOL>/<DeviceName>.txt after a header line; EndDoc then appends an end-of-document
' line. The installed printers are the STUBS_PRINTERS list, the first being the default one that
' New Printer takes (see StubsAjustes.vb).
Namespace Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6

    Public Class Printer
        Private ReadOnly pagina As New Text.StringBuilder
        Private nPagina As Integer = 1

        Public ReadOnly Property DeviceName As String
        Public Property FontName As String = "Courier New"
        Public Property FontSize As Single = 10

        Public Sub New()
            Me.New(If(Stubs.Ajustes.Impresoras().FirstOrDefault(), ""))
        End Sub

        Friend Sub New(ByVal sDispositivo As String)
            DeviceName = sDispositivo
        End Sub

        ' Prints the text and moves to the next line.
        Public Sub Print(ByVal texto As String)
            pagina.Append(texto).Append(vbCrLf)
        End Sub

        Public Sub NewPage()
            TerminarPagina()
        End Sub

        ' A page started by NewPage with nothing printed on it is not sent.
        Public Sub EndDoc()
            If pagina.Length > 0 Then TerminarPagina()
            If nPagina > 1 Then Stubs.Ajustes.AgregarSpool(DeviceName, "=== fin del documento ===" & vbCrLf)
            nPagina = 1
        End Sub

        Private Sub TerminarPagina()
            Stubs.Ajustes.AgregarSpool(DeviceName, "=== " & Now.ToString("yyyy-MM-dd HH:mm:ss") & " página " & nPagina &
                                       " (" & FontName & " " & FontSize & ") ===" & vbCrLf & pagina.ToString())
            pagina.Clear()
            nPagina += 1
        End Sub
    End Class

    Public Module GlobalModule
        Public ReadOnly Property Printers As List(Of Printer)
            Get
                Dim lista As New List(Of Printer)
                For Each s As String In Stubs.Ajustes.Impresoras()
                    lista.Add(New Printer(s))
                Next
                Return lista
            End Get
        End Property
    End Module
End Namespace
