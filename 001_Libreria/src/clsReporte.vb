Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Public Class clsReporte
    Public cnx As conexion
#Region "Reportes"

    Public Function impresionConFormulas(ByVal sDir As String, ByVal sReporte As String, _
                                         ByVal opcion As clsReporte.enumVistaPrevia, _
                                         ByVal ParamArray aFor() As String) As Boolean
        '*REVISADO 04 jul 11
        'Reporte con variables, aFor arreglo que contiene (Variable, Valor, Variable, Valor, ...)
        'variables de tipo presentación (externas ya que el reporte resulta de un query interno) y Parámetros definidos
        Dim bValor As Boolean = False
        Dim sArchivo As String
        Dim sArchivoPDF As String
        Dim sPrinter As String
        Dim iOpcion As frmImpresionPrevia.opciones
        sReporte = sReporte.Trim()
        ' The ".rpt" extension is added only when the name lacks it, in any letter case. For
        ' example, "C:\rep" with "ventas" gives "C:\rep\ventas.rpt", and "C:\rep\" with
        ' "ventas.RPT" gives "C:\rep\ventas.RPT".
        If Microsoft.VisualBasic.Right(sDir, 1) = "\" Then
            If InStr(UCase(sReporte), ".RPT") = 0 Then
                sArchivo = sDir & sReporte & ".rpt"
            Else
                sArchivo = sDir & sReporte
            End If
        Else
            If InStr(UCase(sReporte), ".RPT") = 0 Then
                sArchivo = sDir & "\" & sReporte & ".rpt"
            Else
                sArchivo = sDir & "\" & sReporte
            End If
        End If
        ' This is the base name for exported files. Any dot makes it drop the last four
        ' characters, so "ventas.rpt" becomes "ventas".
        If sReporte.IndexOf(".") = -1 Then
            sArchivoPDF = sReporte
        Else
            sArchivoPDF = sReporte.Substring(0, sReporte.Length - 4)
        End If
        ' When the report file is missing, the user sees a message and the function returns False.
        If Not mb.File(sArchivo, False) Then
            MsgBox("No se encontró el reporte (" & sArchivo & ")", MsgBoxStyle.Critical)
            Exit Function
        End If
        ' The default printer is used unless the dialog below picks another.
        Dim stgPrint As New System.Drawing.Printing.PrinterSettings
        sPrinter = stgPrint.PrinterName
        ' The user chooses both the output and the printer here; choosing exit returns False with
        ' nothing produced.
        If opcion = enumVistaPrevia.Preguntar Then
            Dim fVP As New frmImpresionPrevia(cnx)
            With fVP ' frmVistaPrevia
                .Directorio = sDir
                .reporte = sReporte
                .ShowDialog()
                iOpcion = .Opcion
                sPrinter = .impresora
                .Close()
                If iOpcion = frmImpresionPrevia.opciones.salir Then Exit Function
            End With
        Else
            If opcion = enumVistaPrevia.imprimir Then
                iOpcion = frmImpresionPrevia.opciones.imprimir
            Else
                If opcion = enumVistaPrevia.VistaPrevia Then
                    iOpcion = frmImpresionPrevia.opciones.vistaprevia
                Else
                    MsgBox("Opción no válida", MsgBoxStyle.Critical)
                End If
            End If
        End If
        '-----------------------
        Dim printDoc As New ReportDocument
        With printDoc ' CrystalReport1
            .Load(sArchivo)
            .PrintOptions.PrinterName = sPrinter
            ' Formulas named EMPRESA and USUARIO (in any case) are filled from the connection as
            ' quoted text. A caller pair with the same name is applied afterwards and replaces
            ' that text.
            For Each fml As FormulaFieldDefinition In .DataDefinition.FormulaFields
                'FórmulasFijas
                With fml
                    If UCase(fml.Name) = UCase("EMPRESA") Then
                        fml.Text = """" & cnx.glb.empresa & """" & vbLf & vbCr
                    Else
                        If UCase(fml.Name) = UCase("USUARIO") Then _
                            fml.Text = """" & cnx.usr.nombre & """" & vbLf & vbCr
                    End If
                    ' aFor holds name/value pairs. An empty array runs no pass, and a trailing
                    ' name with no value is ignored. Only the first pair matching the formula name
                    ' is applied.
                    For i As Integer = 0 To UBound(aFor) - 1 Step 2
                        If UCase(fml.Name) = UCase(aFor(i)) Then
                            setFormula(fml, aFor(i), aFor(i + 1))
                            Exit For
                        End If
                    Next
                End With
            Next fml

            '2) Parámetros en el reporte
            '   Aquí cualquier valor que no corresponda exáctamente a un parámetro se toma como "TODO"
            '   y cualquier valor que no cubra el tipo de valor se pone vacío, por lo tanto como valor por defecto
            '   no puede ser un valor obligado
            Dim j As Integer = 0
            Dim sTabla As String = ""
            Dim sCampo As String = ""
            Dim rs As New clsDataTable
            For Each pfl As ParameterField In .ParameterFields
                ' Parameters whose names have no "." get no pick-list.
                j = InStr(pfl.Name, ".")
                If j <> 0 Then
                    ' The first two characters and the last are skipped, so a name shaped like
                    ' "{?clientes.nombre}" gives table "clientes" and field "nombre".
                    sTabla = Mid(pfl.Name, 3, j - 3)
                    sCampo = Mid(pfl.Name, j + 1)
                    sCampo = Left(sCampo, Len(sCampo) - 1)
                    ' The list is sorted by the field itself, so the choices appear in ascending
                    ' order. The schema and table names are lower-cased.
                    cnx.abrir(rs, "SELECT `" & sCampo & "` from " & LCase(cnx.base) & "." & LCase(sTabla) & " ORDER BY `" & sCampo & "`", False, False)
                    With rs
                        If Not .eof Then
                            If cnx.getTipo(.Columns(sCampo).DataType) = "Caracter" Then
                                pfl.DefaultValues.Add("TODO")
                            End If
                        End If
                        While Not .eof
                            ' Numeric values are added as numbers through CDbl. Date fields add
                            ' no values.
                            If cnx.getTipo(.Columns(sCampo).DataType) = "Numérico" Then
                                pfl.DefaultValues.Add(CDbl(.fields(sCampo)))
                            ElseIf cnx.getTipo(.Columns(sCampo).DataType) = "Fecha" Then
                            Else
                                pfl.DefaultValues.Add("" & .fields(sCampo))
                            End If
                            .moveNext()
                        End While
                    End With
                End If
            Next

            ' Any failure while printing or exporting is shown as a message and is not raised to
            ' the caller.
            Try
                'Tipo de salida
                Select Case iOpcion
                    Case frmImpresionPrevia.opciones.imprimir
                        ' One copy, not collated. Page range 0 to 0 prints every page.
                        .PrintToPrinter(1, False, 0, 0)
                    Case frmImpresionPrevia.opciones.vistaprevia
                        ' The preview window is not modal and keeps using printDoc after this
                        ' function returns.
                        With New frmPreview
                            .Text = sArchivo
                            .reporte(printDoc)
                            .Show()
                        End With
                    Case frmImpresionPrevia.opciones.exportarExcel
                        'Export the file. Using default options - so no parameters are set.
                        'Create the export options object to hold formatting and destination 
                        'options to be used in the export.
                        Dim fileOpts As DiskFileDestinationOptions
                        Dim exportOpts As ExportOptions = New ExportOptions
                        'Set the Excel page format.
                        exportOpts.ExportFormatType = ExportFormatType.Excel
                        Dim xlsFmt As New ExcelFormatOptions
                        ' The options object made with New is replaced by the factory result.
                        xlsFmt = ExportOptions.CreateExcelFormatOptions
                        exportOpts.ExportFormatOptions = xlsFmt
                        'Set the export type to disk file
                        exportOpts.ExportDestinationType = ExportDestinationType.DiskFile
                        ' Create the disk file options and specify name and path for the export.
                        fileOpts = New DiskFileDestinationOptions()
                        ' Exports are written to the program folder, named as the base name plus a
                        ' yyyyMMddHHmmss stamp, then opened with the associated program.
                        fileOpts.DiskFileName = cnx.apl.exePath & "\" & sArchivoPDF & Format(cnx.ahora, "yyyyMMddHHmmss") & ".xls"
                        'New method to replace the deprecated "ExportOptions.DestinationOptions" property.
                        'See the Upgrading Reports to Crystal Reports 2008 or later Using a Supported Version of Visual Studio topic in this 
                        ' product's documentation.
                        exportOpts.ExportDestinationOptions = fileOpts
                        .Export(exportOpts)
                        System.Diagnostics.Process.Start(fileOpts.DiskFileName)
                    ' Unlike the excel case, this uses the record (data-only) layout, yet it still
                    ' writes a ".xls" file.
                    Case frmImpresionPrevia.opciones.exportarExcelDatos

                        Dim fileOpts As DiskFileDestinationOptions
                        Dim exportOpts As ExportOptions = New ExportOptions
                        'Set the Excel page format.
                        exportOpts.ExportFormatType = ExportFormatType.ExcelRecord
                        Dim xlsFmt As New ExcelFormatOptions
                        xlsFmt = ExportOptions.CreateExcelFormatOptions
                        exportOpts.ExportFormatOptions = xlsFmt
                        'Set the export type to disk file
                        exportOpts.ExportDestinationType = ExportDestinationType.DiskFile
                        ' Create the disk file options and specify name and path for the export.
                        fileOpts = New DiskFileDestinationOptions()
                        fileOpts.DiskFileName = cnx.apl.exePath & "\" & sArchivoPDF & Format(cnx.ahora, "yyyyMMddHHmmss") & ".xls"
                        'New method to replace the deprecated "ExportOptions.DestinationOptions" property.
                        'See the Upgrading Reports to Crystal Reports 2008 or later Using a Supported Version of Visual Studio topic in this 
                        ' product's documentation.
                        exportOpts.ExportDestinationOptions = fileOpts
                        .Export(exportOpts)
                        System.Diagnostics.Process.Start(fileOpts.DiskFileName)

                    Case frmImpresionPrevia.opciones.exportarHTML

                        Dim fileOpts As DiskFileDestinationOptions
                        Dim exportOpts As ExportOptions = New ExportOptions
                        exportOpts.ExportFormatType = ExportFormatType.HTML32
                        Dim htmlf As New HTMLFormatOptions
                        htmlf = ExportOptions.CreateHTMLFormatOptions
                        ' The HTML export writes into the folder exePath\name\name.htm. That file
                        ' is opened only if it exists, and DiskFileName is not used to locate it.
                        htmlf.HTMLBaseFolderName = cnx.apl.exePath
                        htmlf.HTMLFileName = sArchivoPDF
                        htmlf.HTMLEnableSeparatedPages = True
                        htmlf.HTMLHasPageNavigator = True
                        htmlf.FirstPageNumber = 0
                        htmlf.LastPageNumber = 0
                        exportOpts.ExportFormatOptions = htmlf
                        'Set the export type to disk file
                        exportOpts.ExportDestinationType = ExportDestinationType.DiskFile
                        ' Create the disk file options and specify name and path for the export.
                        fileOpts = New DiskFileDestinationOptions()
                        fileOpts.DiskFileName = cnx.apl.exePath & "\" & sArchivoPDF & Format(cnx.ahora, "yyyyMMddHHmmss") & ".html"

                        'New method to replace the deprecated "ExportOptions.DestinationOptions" property.
                        'See the Upgrading Reports to Crystal Reports 2008 or later Using a Supported Version of Visual Studio topic in this 
                        ' product's documentation.
                        exportOpts.ExportDestinationOptions = fileOpts
                        .Export(exportOpts)
                        If mb.File(htmlf.HTMLBaseFolderName & "\" & htmlf.HTMLFileName & "\" & htmlf.HTMLFileName & ".htm", False) Then
                            System.Diagnostics.Process.Start(htmlf.HTMLBaseFolderName & "\" & htmlf.HTMLFileName & "\" & htmlf.HTMLFileName & ".htm")
                        End If
                    Case frmImpresionPrevia.opciones.exportarPDF
                        Dim fileOpts As DiskFileDestinationOptions
                        Dim exportOpts As ExportOptions = New ExportOptions
                        'Set the export format to PDF.
                        exportOpts.ExportFormatType = ExportFormatType.PortableDocFormat
                        Dim pdf As New PdfFormatOptions
                        pdf = ExportOptions.CreatePdfFormatOptions
                        exportOpts.ExportFormatOptions = pdf
                        'Set the export type to disk file
                        exportOpts.ExportDestinationType = ExportDestinationType.DiskFile
                        ' Create the disk file options and specify name and path for the export.
                        fileOpts = New DiskFileDestinationOptions()
                        fileOpts.DiskFileName = cnx.apl.exePath & "\" & sArchivoPDF & Format(cnx.ahora, "yyyyMMddHHmmss") & ".pdf"
                        'New method to replace the deprecated "ExportOptions.DestinationOptions" property.
                        'See the Upgrading Reports to Crystal Reports 2008 or later Using a Supported Version of Visual Studio topic in this 
                        ' product's documentation.
                        exportOpts.ExportDestinationOptions = fileOpts
                        .Export(exportOpts)
                        System.Diagnostics.Process.Start(fileOpts.DiskFileName)
                    Case frmImpresionPrevia.opciones.exportarTexto
                        Dim fileOpts As DiskFileDestinationOptions
                        Dim exportOpts As ExportOptions = New ExportOptions
                        exportOpts.ExportFormatType = ExportFormatType.Text
                        Dim txt As New TextFormatOptions
                        txt = ExportOptions.CreateTextFormatOptions
                        ' The text export uses fixed pages of 66 lines at 10 characters per inch.
                        txt.LinesPerPage = 66
                        txt.CharactersPerInch = 10
                        exportOpts.ExportFormatOptions = txt
                        'Set the export type to disk file
                        exportOpts.ExportDestinationType = ExportDestinationType.DiskFile
                        ' Create the disk file options and specify name and path for the export.
                        fileOpts = New DiskFileDestinationOptions()
                        fileOpts.DiskFileName = cnx.apl.exePath & "\" & sArchivoPDF & Format(cnx.ahora, "yyyyMMddHHmmss") & ".txt"
                        'New method to replace the deprecated "ExportOptions.DestinationOptions" property.
                        'See the Upgrading Reports to Crystal Reports 2008 or later Using a Supported Version of Visual Studio topic in this 
                        ' product's documentation.
                        exportOpts.ExportDestinationOptions = fileOpts
                        .Export(exportOpts)
                        System.Diagnostics.Process.Start(fileOpts.DiskFileName)
                    Case frmImpresionPrevia.opciones.exportarWord
                        'Export the file. Using default options - so no parameters are set.
                        'Create the export options object to hold formatting and destination 
                        'options to be used in the export.
                        Dim fileOpts As DiskFileDestinationOptions
                        Dim exportOpts As ExportOptions = New ExportOptions
                        ' The file is given a ".doc" extension to match the WordForWindows format.
                        exportOpts.ExportFormatType = ExportFormatType.WordForWindows
                        Dim wrd As New PdfRtfWordFormatOptions
                        wrd = ExportOptions.CreatePdfRtfWordFormatOptions
                        exportOpts.ExportFormatOptions = wrd
                        'Set the export type to disk file
                        exportOpts.ExportDestinationType = ExportDestinationType.DiskFile
                        ' Create the disk file options and specify name and path for the export.
                        fileOpts = New DiskFileDestinationOptions()
                        fileOpts.DiskFileName = cnx.apl.exePath & "\" & sArchivoPDF & Format(cnx.ahora, "yyyyMMddHHmmss") & ".doc"
                        'New method to replace the deprecated "ExportOptions.DestinationOptions" property.
                        'See the Upgrading Reports to Crystal Reports 2008 or later Using a Supported Version of Visual Studio topic in this 
                        ' product's documentation.
                        exportOpts.ExportDestinationOptions = fileOpts
                        .Export(exportOpts)
                        System.Diagnostics.Process.Start(fileOpts.DiskFileName)
                End Select
                bValor = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End With
        Return bValor
    End Function

    ''' <summary>
    ''' This connection supplies the pick-list queries and the EMPRESA and USUARIO values.
    ''' </summary>
    Sub New(ByVal con As conexion)
        cnx = con
        Try
        Catch ex As Exception
        End Try
    End Sub

    Public Sub setFormula(ByVal fml As Object, ByVal sFor As Object, ByVal sVal As Object)
        ' Values are written into the formula as Crystal syntax. A number without double quotes
        ' goes in as-is, as does any value containing "DATE" in any case, and any value starting
        ' with a single quote. Everything else is passed through mb.texto.
        Dim bEsNumero As Boolean = mb.esNumero(sVal) And (sVal.ToString.IndexOf(""""c) = -1)
        'obtener datos de los string que representan datos
        If bEsNumero Then
            fml.Text = sVal & vbLf & vbCr
        Else
            If InStr(UCase(sVal), "DATE") Then
                fml.Text = sVal & vbLf & vbCr
            Else
                If Left(sVal, 1) = "'" Then
                    fml.Text = sVal & vbLf & vbCr
                Else
                    fml.Text = mb.texto(sVal) & vbLf & vbCr
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Values passed to impresionConFormulas. Any other value shows "Opción no válida".
    ''' </summary>
    Enum enumVistaPrevia
        Preguntar = 0
        VistaPrevia = 1
        imprimir = 2
    End Enum

#End Region

End Class
