''' <summary>
''' A DataRow subclass whose count reports how many columns its owning table has.
''' </summary>
Public Class clsDataRow
    Inherits DataRow

    Friend Sub New(ByVal rb As DataRowBuilder)
        MyBase.New(rb)
    End Sub

    Public ReadOnly Property count() As Integer
        Get
            Return Me.Table.Columns.Count

        End Get
    End Property

End Class
