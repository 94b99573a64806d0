' Stands in for Excel's automation interface (Microsoft.Office.Interop.Excel), with only what
' 001_Libreria/src/mbGrid.vb gridAExcel calls: Application.Workbooks.Add, Workbook.Worksheets.Add,
' Worksheet.Cells(row, col) = value, Rows(n).Font.Bold, Columns.AutoFit, Application.Visible.
' No Excel: when the application is made visible, every worksheet that holds cells is written
' as a CSV file (comma-separated, Latin-1) into the spool folder (STUBS_SPOOL, see
' StubsAjustes.vb), named excel_<yyyyMMdd_HHmmss_fff>_<workbook>_<sheet>.csv. Changes made
' after that are not written. A CSV file keeps no bold nor column widths.
Imports System.IO
Imports System.Globalization

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Private bVisible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return bVisible
            End Get
            Set(ByVal value As Boolean)
                If value AndAlso Not bVisible Then Guardar()
                bVisible = value
            End Set
        End Property

        Private Sub Guardar()
            Dim sSello As String = Now.ToString("yyyyMMdd_HHmmss_fff")
            For l As Integer = 0 To Workbooks.libros.Count - 1
                Dim hojas As List(Of Worksheet) = Workbooks.libros(l).Worksheets.hojas
                For h As Integer = 0 To hojas.Count - 1
                    If hojas(h).celdas.Count > 0 Then
                        File.WriteAllText(Path.Combine(Stubs.Ajustes.CarpetaSpool(), "excel_" & sSello & "_" & (l + 1) & "_" & (h + 1) & ".csv"),
                                          hojas(h).Csv(), Stubs.Ajustes.Ansi)
                    End If
                Next
            Next
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly libros As New List(Of Workbook)
        Public Function Add() As Workbook
            Dim libro As New Workbook
            libros.Add(libro)
            Return libro
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Worksheets As New Sheets
    End Class

    Public Class Sheets
        Friend ReadOnly hojas As New List(Of Worksheet)
        Public Function Add() As Object
            Dim hoja As New Worksheet
            hojas.Add(hoja)
            Return hoja
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly celdas As New Dictionary(Of Tuple(Of Integer, Integer), Object)
        Private nFilas, nColumnas As Integer

        Public Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Object
            Get
                Dim v As Object = Nothing
                celdas.TryGetValue(Tuple.Create(RowIndex, ColumnIndex), v)
                Return v
            End Get
            Set(ByVal value As Object)
                celdas(Tuple.Create(RowIndex, ColumnIndex)) = value
                nFilas = Math.Max(nFilas, RowIndex)
                nColumnas = Math.Max(nColumnas, ColumnIndex)
            End Set
        End Property

        Public ReadOnly Property Rows(ByVal RowIndex As Integer) As Range
            Get
                Return New Range
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range
            End Get
        End Property

        Friend Function Csv() As String
            Dim sb As New Text.StringBuilder
            For f As Integer = 1 To nFilas
                For c As Integer = 1 To nColumnas
                    If c > 1 Then sb.Append(","c)
                    sb.Append(CampoCsv(Cells(f, c)))
                Next
                sb.Append(vbCrLf)
            Next
            Return sb.ToString()
        End Function

        Private Shared Function CampoCsv(ByVal v As Object) As String
            Dim s As String
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                s = ""
            ElseIf TypeOf v Is Date Then
                s = CDate(v).ToString(If(CDate(v).TimeOfDay.Ticks = 0, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), CultureInfo.InvariantCulture)
            Else
                s = Convert.ToString(v, CultureInfo.InvariantCulture)
            End If
            If s.IndexOfAny(New Char() {","c, """"c, ChrW(13), ChrW(10)}) >= 0 Then s = """" & s.Replace("""", """""") & """"
            Return s
        End Function
    End Class

    ' Rows and columns of a worksheet: a CSV file has no formats, so what is set here is kept
    ' by this object only.
    Public Class Range
        Public ReadOnly Property Font As New Font
        Public Sub AutoFit()
        End Sub
    End Class

    Public Class Font
        Public Property Bold As Object
    End Class
End Namespace
