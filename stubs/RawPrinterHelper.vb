' Stands in for RawPrinterHelper, the helper that hands a string straight to a Windows printer
' through the spooler, as 001_Libreria/src/clsTM.vb calls it (unqualified, so it lives in the
' global namespace). No spooler: the text is appended as it is, control codes and all, to the
' printer's spool file <STUBS_SPOOL>/<printer>.txt (see StubsAjustes.vb). A failure raises.
Public Class RawPrinterHelper
    Public Shared Sub SendStringToPrinter(ByVal szPrinterName As String, ByVal szString As String)
        Stubs.Ajustes.AgregarSpool(szPrinterName, szString)
    End Sub
End Class
