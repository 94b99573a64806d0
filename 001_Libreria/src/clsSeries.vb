''' <summary>
''' Collects serial numbers for a PLU through frmSeries, using the conexion given to the
''' constructor, which every method reads. usaSerie asks maeplu whether the PLU takes serials;
''' setSeries and getSeries fill the form's store, document type, document, PLU and quantity, call
''' the form's matching method, show it modally, and return its series collection.
''' </summary>
Public Class clsSeries
    Private cnx As conexion

    ''' <summary>
    ''' Returns True only when this PLU's maeplu.usaserie is exactly "S".
    ''' </summary>
    Public Function usaSerie(ByVal sPLU As String) As Boolean
        ' The PLU is passed through mb.texto before being joined into the query.
        If cnx.executeString("SELECT usaserie from maeplu WHERE PLU = " & mb.texto(sPLU)) = "S" Then
            Return True
        End If
        Return False
    End Function
    Public Function setSeries(ByVal iTienda As Integer, ByVal iTipoDoc As Integer, ByVal sDocumento As String, ByVal sPLU As String, ByVal iCantidad As Integer) As Collection
        Dim frm As New frmSeries
        With frm
            .cnx = cnx
            .Text = "Ingreso de Número de Serie PLU: " & sPLU
            .tienda = iTienda
            .tipodoc = iTipoDoc
            .documento = sDocumento
            .plu = sPLU
            .cantidad = iCantidad
            ' The form's setSeries runs before ShowDialog so the dialog opens already set up for
            ' entering serials.
            .setSeries()
            .ShowDialog()
            setSeries = .series
            .Close()
        End With
    End Function
    Public Function getSeries(ByVal iTienda As Integer, ByVal iTipoDoc As Integer, ByVal sDocumento As String, ByVal sPLU As String, ByVal iCantidad As Integer) As Collection
        Dim frm As New frmSeries
        With frm
            .cnx = cnx
            .Text = "Selección de Número de Serie PLU: " & sPLU
            .tienda = iTienda
            .tipodoc = iTipoDoc
            .documento = sDocumento
            .plu = sPLU
            .cantidad = iCantidad
            .getSeries()
            .ShowDialog()
            getSeries = .series
            .Close()
        End With
    End Function

    Sub New(ByVal con As conexion)
        cnx = con
    End Sub

End Class
