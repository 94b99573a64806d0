Public Class frmSeries

    Public tienda As Integer
    Public tipodoc As Integer
    Public documento As String
    Public plu As String
    Public cantidad As Double

    Public series As Collection

    Public Function setSeries() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns the collection as stored; it stays Nothing until something assigns series.
    ''' </summary>
    Public Function getSeries() As Collection
        Return series
    End Function

End Class
