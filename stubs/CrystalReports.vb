' Stands in for Crystal Reports' engine (namespaces CrystalDecisions.CrystalReports.Engine and
' CrystalDecisions.Shared), with only the members that 001_Libreria/src/clsReporte.vb calls.
' No renderer: a report file is plain text, one "KEY=value" a line (keys in any letter case):
'   TITLE=Reparaciones            title of the report (optional)
'   FORMULA=EMPRESA               a formula field; its Name is the text after "=" as written
'   PARAMETER={?sastres.nombre}   a parameter field; its Name is the text after "=" as written
'                                 (clsReporte reads names shaped "{?table.field}")
' Blank lines and lines starting with "#" are skipped; any other line, or a missing file, fails
' the load. PrintToPrinter appends the report's text (file, title, printer, formula texts,
' parameter values) to the printer's spool file (see StubsAjustes.vb); Export writes that text to
' the DiskFileDestinationOptions.DiskFileName (for HTML32 inside a <pre> of an HTML page).
Imports System.IO
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Private sArchivo As String = ""
        Private sTitulo As String = ""
        Private ReadOnly formulas As New List(Of FormulaFieldDefinition)
        Private ReadOnly parametros As New List(Of ParameterField)

        Public ReadOnly Property PrintOptions As New PrintOptions
        Public ReadOnly Property DataDefinition As DataDefinition
        Public ReadOnly Property ParameterFields As ParameterFields

        Public Sub New()
            DataDefinition = New DataDefinition(New FormulaFieldDefinitions(formulas))
            ParameterFields = New ParameterFields(parametros)
        End Sub

        Public Sub Load(ByVal filename As String)
            Dim sRuta As String = Stubs.Ajustes.Ruta(filename)
            If Not File.Exists(sRuta) Then
                Throw New FileNotFoundException("No se pudo cargar el reporte: " & filename, filename)
            End If
            formulas.Clear()
            parametros.Clear()
            sTitulo = ""
            Dim n As Integer = 0
            For Each sLinea As String In File.ReadAllLines(sRuta, Stubs.Ajustes.Ansi)
                n += 1
                sLinea = sLinea.Trim()
                If sLinea = "" OrElse sLinea.StartsWith("#") Then Continue For
                Dim i As Integer = sLinea.IndexOf("="c)
                Dim sClave As String = If(i > 0, sLinea.Substring(0, i).Trim().ToUpperInvariant(), "")
                Dim sValor As String = If(i > 0, sLinea.Substring(i + 1).Trim(), "")
                Select Case sClave
                    Case "TITLE" : sTitulo = sValor
                    Case "FORMULA" : formulas.Add(New FormulaFieldDefinition(sValor))
                    Case "PARAMETER" : parametros.Add(New ParameterField(sValor))
                    Case Else
                        Throw New InvalidDataException("No se pudo cargar el reporte: " & filename & " (línea " & n & " no válida)")
                End Select
            Next
            sArchivo = filename
        End Sub

        ''' <summary>
        ''' The collated, startPageN and endPageN arguments are ignored in this stub, so each copy
        ''' appends the whole report text. Crystal Reports instead prints only the requested page
        ''' range and collates the copies as asked. An nCopies of zero or less appends nothing.
        ''' </summary>
        Public Sub PrintToPrinter(ByVal nCopies As Integer, ByVal collated As Boolean, ByVal startPageN As Integer, ByVal endPageN As Integer)
            For i As Integer = 1 To nCopies
                Stubs.Ajustes.AgregarSpool(PrintOptions.PrinterName,
                    "=== " & Now.ToString("yyyy-MM-dd HH:mm:ss") & " copia " & i & " de " & nCopies & " ===" & vbCrLf & Texto() & vbCrLf)
            Next
        End Sub

        Public Sub Export(ByVal options As ExportOptions)
            Dim destino As DiskFileDestinationOptions = TryCast(options.ExportDestinationOptions, DiskFileDestinationOptions)
            If options.ExportDestinationType <> ExportDestinationType.DiskFile OrElse destino Is Nothing _
               OrElse String.IsNullOrEmpty(destino.DiskFileName) Then
                Throw New ArgumentException("Exportación sin archivo de destino")
            End If
            Dim sTexto As String = Texto()
            ' This stub formats only HTML32. Every other format, PDF and Excel included, gets the
            ' plain report text, unlike Crystal Reports, which writes a file in the chosen format.
            If options.ExportFormatType = ExportFormatType.HTML32 Then
                sTexto = "<html><head><meta charset=""iso-8859-1""><title>" & Net.WebUtility.HtmlEncode(sTitulo) & "</title></head><body><pre>" & vbCrLf &
                         Net.WebUtility.HtmlEncode(sTexto) & "</pre></body></html>" & vbCrLf
            End If
            File.WriteAllText(Stubs.Ajustes.Ruta(destino.DiskFileName), sTexto, Stubs.Ajustes.Ansi)
        End Sub

        ' The report as text: what the code set on it, shown by the viewer, printed and exported.
        Friend Function Texto() As String
            Dim sb As New Text.StringBuilder
            sb.Append("REPORTE: ").Append(sArchivo).Append(vbCrLf)
            sb.Append("TITULO: ").Append(sTitulo).Append(vbCrLf)
            sb.Append("IMPRESORA: ").Append(PrintOptions.PrinterName).Append(vbCrLf)
            For Each f As FormulaFieldDefinition In formulas
                sb.Append("FORMULA ").Append(f.Name).Append(": ").Append(("" & f.Text).TrimEnd(ChrW(13), ChrW(10))).Append(vbCrLf)
            Next
            For Each p As ParameterField In parametros
                Dim valores As New List(Of String)
                For Each v As Object In p.DefaultValues
                    valores.Add(Convert.ToString(v))
                Next
                sb.Append("PARAMETRO ").Append(p.Name).Append(": ").Append(String.Join("; ", valores)).Append(vbCrLf)
            Next
            Return sb.ToString()
        End Function
    End Class

    Public Class PrintOptions
        Public Property PrinterName As String = ""
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As FormulaFieldDefinitions
        Friend Sub New(ByVal campos As FormulaFieldDefinitions)
            FormulaFields = campos
        End Sub
    End Class

    Public Class FormulaFieldDefinitions
        Inherits ObjectModel.ReadOnlyCollection(Of FormulaFieldDefinition)
        Friend Sub New(ByVal lista As IList(Of FormulaFieldDefinition))
            MyBase.New(lista)
        End Sub
    End Class

    Public Class FormulaFieldDefinition
        Public ReadOnly Property Name As String
        Public Property Text As String = ""
        Friend Sub New(ByVal sNombre As String)
            Name = sNombre
        End Sub
    End Class
End Namespace

Namespace CrystalDecisions.Shared

    Public Class ParameterFields
        Inherits ObjectModel.ReadOnlyCollection(Of ParameterField)
        Friend Sub New(ByVal lista As IList(Of ParameterField))
            MyBase.New(lista)
        End Sub
    End Class

    Public Class ParameterField
        Public ReadOnly Property Name As String
        Public ReadOnly Property DefaultValues As New List(Of Object)
        Friend Sub New(ByVal sNombre As String)
            Name = sNombre
        End Sub
    End Class

    ' DiskFile is 1 so that options whose destination was never set are told apart (0).
    Public Enum ExportDestinationType
        DiskFile = 1
    End Enum

    Public Enum ExportFormatType
        Excel = 1
        ExcelRecord
        HTML32
        PortableDocFormat
        Text
        WordForWindows
    End Enum

    Public Class ExportOptions
        Public Property ExportFormatType As ExportFormatType
        Public Property ExportFormatOptions As Object
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportDestinationOptions As Object

        Public Shared Function CreateExcelFormatOptions() As ExcelFormatOptions
            Return New ExcelFormatOptions
        End Function
        Public Shared Function CreateHTMLFormatOptions() As HTMLFormatOptions
            Return New HTMLFormatOptions
        End Function
        Public Shared Function CreatePdfFormatOptions() As PdfFormatOptions
            Return New PdfFormatOptions
        End Function
        Public Shared Function CreateTextFormatOptions() As TextFormatOptions
            Return New TextFormatOptions
        End Function
        Public Shared Function CreatePdfRtfWordFormatOptions() As PdfRtfWordFormatOptions
            Return New PdfRtfWordFormatOptions
        End Function
    End Class

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class ExcelFormatOptions
    End Class

    Public Class PdfFormatOptions
    End Class

    Public Class PdfRtfWordFormatOptions
    End Class

    Public Class HTMLFormatOptions
        Public Property HTMLBaseFolderName As String
        Public Property HTMLFileName As String
        Public Property HTMLEnableSeparatedPages As Boolean
        Public Property HTMLHasPageNavigator As Boolean
        Public Property FirstPageNumber As Integer
        Public Property LastPageNumber As Integer
    End Class

    Public Class TextFormatOptions
        Public Property LinesPerPage As Integer
        Public Property CharactersPerInch As Integer
    End Class
End Namespace
