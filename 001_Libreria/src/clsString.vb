''' <summary>
''' Esta clase se usa como un método efectivo y eficiente para concentrar cadenas
''' optimizando memoria y procesador. 
''' En lugar de concentrar la salida a una cadena directa, se usa esta clase para
''' acumular la salida de texto.Una vez finalizadas las concatenaciones se accede 
''' a la propiedad Texto de esta clase la cual contiene el texto para imprimir
''' </summary>
''' <remarks>En desarrollo </remarks>
Public Class clsString
    ''' <summary>
    ''' Texto starts as Nothing, which behaves as an empty string in &amp; and Len, so Largo gives
    ''' 0.
    ''' </summary>
    Public Texto As String
    ''' <summary>
    ''' Permite limpiar el contenido de la cadena de salida
    ''' </summary>
    ''' <remarks>En desarrollo </remarks>
    Public Sub Clear()
        Texto = ""
    End Sub
    ''' <summary>
    ''' Permite concatenar una cadena con el contenido de la propiedad Texto
    ''' </summary>
    ''' <param name="Cadena">Cadena que se desea concatenar. No se agrega el terminador de nulo porque esto afectaría
    ''' el valor especificado en la función "Largo" </param>
    ''' <remarks>En desarrollo </remarks>
    Public Sub Add(ByVal Cadena As String)
        Texto = Texto & Cadena
    End Sub
    ''' <summary>
    ''' Permite obtener el largo de la cadena
    ''' </summary>
    ''' <returns>Un long con el largo de la cadena existente en la propiedad Texto</returns>
    ''' <remarks>En desarrollo </remarks>
    Public Function Largo() As Long
        Largo = Len(Me.Texto)
    End Function
    Public Sub linea(ByVal Cadena As String)
        ' Ends the line with CR LF.
        Texto = Texto & Cadena & vbCrLf
    End Sub
    Public Sub salto()
        Texto = Texto & vbCrLf
    End Sub
    Public Sub Campo(ByVal Cadena As String)
        ' The field is followed by a tab, including after the last field on a line.
        Texto = Texto & Cadena & vbTab
    End Sub

    Sub New()
    End Sub

    Public Sub addCampo(ByVal campo As String, ByVal valor As String, Optional ByVal separador As String = ",")
        ' Appends "campo=" with the value passed through mb.texto, then the separator. The
        ' separator is also left after the last pair, for example "a='x',b='y'," when the default
        ' comma is used.
        Texto = Texto & campo & "=" & mb.texto(valor) & separador
    End Sub

End Class
