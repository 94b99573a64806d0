''' <summary>
''' Wraps a DataTable with a recordset-style cursor: iPosicion marks the current row, moveFirst and
''' moveNext move it, and eof reports when it has run past the last row. texto, Item and valor read
''' a field of the row at iPosicion, turning null values into empty text or zero.
''' </summary>
Public Class clsDataTable
    Inherits DataTable

    Private iPosicion As Integer
    Private r As DataRow
    Private sSource As String

    Public ReadOnly Property absoluteposition() As Integer
        Get
            Return iPosicion
        End Get
    End Property

    Public ReadOnly Property eof() As Boolean

        Get
            If Me.Rows.Count = 0 Then Return True
            ' With 3 rows, eof becomes true once moveNext has taken iPosicion to 3.
            If iPosicion > recordCount - 1 Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property recordCount() As Integer

        Get

            recordCount = Me.Rows.Count

        End Get
    End Property

    Public Sub moveFirst()
        iPosicion = 0
        ' On an empty table this throws, since row 0 does not exist, so check recordCount first.
        r = Me.Rows.Item(iPosicion)
    End Sub

    Public Sub moveNext()
        iPosicion += 1
        ' Past the end, iPosicion still grows but r keeps the last row, which lets eof report the
        ' end.
        If iPosicion > recordCount - 1 Then Exit Sub
        r = Me.Rows.Item(iPosicion)
    End Sub
    Default Public ReadOnly Property texto(ByVal sCampo As String) As String

        Get
            If Not recordCount = 0 Then r = Me.Rows.Item(iPosicion) Else Return ""

            If IsDBNull(r(sCampo)) Then Return ""
            ' Any value that IsDate accepts, including date-like text, comes back as yyyy-MM-dd.
            If IsDate(r(sCampo)) Then Return Format(r(sCampo), "yyyy-MM-dd")

            Return r(sCampo).ToString

        End Get
    End Property
    ''' <summary>
    ''' The current row's field as texto reads it, for callers that use Item.
    ''' </summary>
    Public ReadOnly Property Item(ByVal sCampo As String) As String
        Get
            Return texto(sCampo)
        End Get
    End Property
    Public ReadOnly Property valor(ByVal sCampo As String) As Double
        Get
            If Not recordCount = 0 Then r = Me.Rows.Item(iPosicion) Else Return 0
            If IsDBNull(r(sCampo)) Then Return 0
            Return mb.Valor(r(sCampo).ToString)
        End Get
    End Property
    Public Property source() As String
        Set(ByVal value As String)
            sSource = value
        End Set
        Get
            Return sSource
        End Get
    End Property

    Public ReadOnly Property fields() As DataRow
        Get
            Return Me.Rows.Item(iPosicion)
        End Get
    End Property

    Sub New()
        MyBase.New()
        iPosicion = 0

        If Not recordCount = 0 Then r = Me.Rows.Item(iPosicion)

    End Sub

End Class
