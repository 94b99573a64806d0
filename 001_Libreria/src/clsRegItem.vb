''' <summary>
''' Un campo de un registro: nombre, dato y el dato listo para SQL.
''' </summary>
Public Class clsRegItem
    Public nombre As String
    Public Dato As Object
    Public Property text() As String
        Get
            If Dato Is Nothing OrElse IsDBNull(Dato) Then Return ""
            Return Dato.ToString
        End Get
        Set(ByVal value As String)
            Dato = value
        End Set
    End Property
    ''' <summary>
    ''' Numbers go as they are (with a point for decimals); anything else goes quoted by mb.texto.
    ''' </summary>
    Public ReadOnly Property Comillas() As String
        Get
            If TypeOf Dato Is String OrElse Not IsNumeric(Dato) Then Return mb.texto(text)
            Return CDbl(Dato).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property
End Class
