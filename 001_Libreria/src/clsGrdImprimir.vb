Imports System.Drawing.Printing
''' <summary>
''' Dibuja las columnas y filas visibles de un DataGridView en las páginas de un PrintDocument.
''' </summary>
Public Class clsGrdImprimir
    Private grd As DataGridView
    Private doc As PrintDocument
    Private bCentrar As Boolean
    Private bConTitulo As Boolean
    Private sTitulo As String
    Private fuenteTitulo As Font
    Private colorTitulo As Color
    Private bPaginar As Boolean
    ''' <summary>
    ''' Index of the next grid row to print. It survives between calls, so each page resumes where
    ''' the previous one stopped.
    ''' </summary>
    Private iFila As Integer = 0
    Public Sub New(ByVal grid As DataGridView, ByVal documento As PrintDocument, ByVal centrar As Boolean, ByVal conTitulo As Boolean, ByVal titulo As String, ByVal fuente As Font, ByVal color As Color, ByVal paginar As Boolean)
        grd = grid
        doc = documento
        bCentrar = centrar
        bConTitulo = conTitulo
        sTitulo = titulo
        fuenteTitulo = fuente
        colorTitulo = color
        bPaginar = paginar
    End Sub
    ''' <summary>
    ''' Draws one page; True while more rows are left for the next page.
    ''' </summary>
    Public Function DrawDataGridView(ByVal g As Graphics) As Boolean
        ' Page size and margins come from the document's default page settings, so every page uses
        ' the same layout.
        Dim m As Rectangle = doc.DefaultPageSettings.Bounds
        Dim mg As Margins = doc.DefaultPageSettings.Margins
        Dim columnas As New List(Of DataGridViewColumn)
        Dim ancho As Integer = 0
        For Each c As DataGridViewColumn In grd.Columns
            If c.Visible Then columnas.Add(c) : ancho += c.Width
        Next
        Dim x0 As Integer = mg.Left, y As Integer = mg.Top
        ' Centering uses the sum of the visible column widths. For example, a page 850 wide with
        ' columns totalling 500 gives x0 = 175, but the table never starts left of the left
        ' margin.
        If bCentrar Then x0 = Math.Max(mg.Left, (m.Width - ancho) \ 2)
        If bConTitulo Then
            g.DrawString(sTitulo, fuenteTitulo, New SolidBrush(colorTitulo), x0, y)
            y += CInt(g.MeasureString(sTitulo, fuenteTitulo).Height) + 5
        End If
        ' The header row is drawn on every call, so each page starts with the column titles, and
        ' with the title when conTitulo is set.
        Dim alto As Integer = grd.ColumnHeadersHeight
        Dim x As Integer = x0
        For Each c As DataGridViewColumn In columnas
            g.FillRectangle(Brushes.LightGray, x, y, c.Width, alto)
            g.DrawRectangle(Pens.Black, x, y, c.Width, alto)
            g.DrawString(c.HeaderText, grd.Font, Brushes.Black, New RectangleF(x, y, c.Width, alto))
            x += c.Width
        Next
        y += alto
        Do While iFila < grd.Rows.Count
            Dim r As DataGridViewRow = grd.Rows(iFila)
            If r.Visible And Not r.IsNewRow Then
                ' The row that does not fit is not counted. Returning True with iFila unchanged
                ' makes the next page start with that row. Without paginar, rows keep being drawn
                ' past the bottom margin.
                If bPaginar And y + r.Height > m.Height - mg.Bottom Then
                    Return True
                End If
                x = x0
                For Each c As DataGridViewColumn In columnas
                    g.DrawRectangle(Pens.Black, x, y, c.Width, r.Height)
                    g.DrawString(CStr(r.Cells(c.Index).FormattedValue), grd.Font, Brushes.Black, New RectangleF(x, y, c.Width, r.Height))
                    x += c.Width
                Next
                y += r.Height
            End If
            iFila += 1
        Loop
        ' Resetting after the last row lets the same object print the grid again from the first
        ' row.
        iFila = 0
        Return False
    End Function
End Class
