' Sends a block of text to a printer as a single page, drawn in one font at a fixed position.
Imports System
Imports System.Drawing.Printing

Public Class clsPrinter
    Private sTexto As String
    Private sImpresora As String
    Private sFont As String
    Private iSize As Integer

    Public Sub New(Optional ByVal impresoraNombre As String = "",
                   Optional ByVal fuenteNombre As String = "Courier New",
                   Optional ByVal fuenteTamaño As Integer = 10)

        ' An empty name means the printer named in a fresh PrintDocument's settings, which is the
        ' system default. The temporary document is disposed once the name is read.
        If impresoraNombre = "" Then
            Dim MyDoc As System.Drawing.Printing.PrintDocument
            Dim obSettings As System.Drawing.Printing.PrinterSettings

            MyDoc = New System.Drawing.Printing.PrintDocument
            obSettings = MyDoc.PrinterSettings

            ''Buscar si no hay impresora que tenga como r. m., predeter.
            sImpresora = obSettings.PrinterName
            MyDoc.Dispose()

        Else
            sImpresora = impresoraNombre
        End If
        sFont = fuenteNombre
        iSize = fuenteTamaño

    End Sub

    Public Sub prt(ByVal text As String)
        ' Kept in a field because the PrintPage handler reads it from there, not from this
        ' argument.
        sTexto = text

        Dim pd As PrintDocument = New PrintDocument()
        Using (pd)
            pd.PrinterSettings.PrinterName = sImpresora
            AddHandler pd.PrintPage, AddressOf PrintPageHandler
            ' Print raises PrintPage. The handler never sets HasMorePages, so the output is one
            ' page.
            pd.Print()
            RemoveHandler pd.PrintPage, AddressOf PrintPageHandler
        End Using
    End Sub

    Private Sub PrintPageHandler(ByVal sender As Object, ByVal args As PrintPageEventArgs)
        Using printFont As Drawing.Font = New Drawing.Font(sFont, iSize), fuente As New Drawing.Font(printFont, FontStyle.Regular)
            ' Drawn from the point 50,50 with no bounding rectangle, so lines break only on
            ' newline characters in the text.
            args.Graphics.DrawString(sTexto, fuente, Brushes.Black, 50, 50)
        End Using
    End Sub


End Class
