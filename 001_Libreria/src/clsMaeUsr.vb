' Loads one user record from the maeusr table into public fields: numeric permission flags, status
' and ten catalog strings. The constructor stores the connection and resets the fields through
' limpiar. buscar clears the fields, finds a row by numeric id or by name, and keeps only that
' row's id. It then calls llenar, which queries again by that id and copies every column.
Imports System.Data.OleDb

Public Class clsMaeUsr

    ''' <summary>
    ''' Set only in the constructor; llenar and buscar call it with SQL text to get a clsDataTable.
    ''' </summary>
    Dim cnx As conexion

    Public usuario As Double
    Public nombre, clave As String
    Public tipo As Double
    Public status As String
    Public modcosto As Integer
    Public modprecio As Integer
    Public vercosto As Integer
    Public verprecio As Integer
    Public modcatalogos As Integer
    Public bloqueo As Integer
    Public vercxc As Integer
    Public modcxc As Integer
    Public catalogo1 As String
    Public catalogo2 As String
    Public catalogo3 As String
    Public catalogo4 As String
    Public catalogo5 As String
    Public catalogo6 As String
    Public catalogo7 As String
    Public catalogo8 As String
    Public catalogo9 As String
    Public catalogo10 As String
    Public reimprime As Integer
    Public autorizardoc As Integer
    Public recibe_pedido As Integer
    Public autoriza_pedido As Integer
    Public deshace_recepcion As Integer
    Public hace_despachos As Integer
    Public modproveedores As Integer

    Sub limpiar()
        usuario = 0
        nombre = ""
        clave = ""
        tipo = 0
        ' status starts as "A", not empty, while every numeric field starts at 0.
        status = "A"
        modcosto = 0
        modprecio = 0
        vercosto = 0
        verprecio = 0
        modcatalogos = 0
        bloqueo = 0
        vercxc = 0
        modcxc = 0
        catalogo1 = ""
        catalogo2 = ""
        catalogo3 = ""
        catalogo4 = ""
        catalogo5 = ""
        catalogo6 = ""
        catalogo7 = ""
        catalogo8 = ""
        catalogo9 = ""
        catalogo10 = ""
        reimprime = 0
        autorizardoc = 0
        recibe_pedido = 0
        autoriza_pedido = 0
        deshace_recepcion = 0
        hace_despachos = 0
        modproveedores = 0
    End Sub

    Sub New(ByVal con As conexion)
        cnx = con
        limpiar()
    End Sub

    ''' <summary>
    ''' usuario must already hold the id to look up; if no row matches, the method returns and the
    ''' fields keep their current values.
    ''' </summary>
    Sub llenar()
        Dim row As DataRow, tmp As New clsDataTable

        tmp = cnx("select * from maeusr where usuario=" & usuario)
        If tmp.eof Then Exit Sub

        row = tmp.Rows(0)

        usuario = row("usuario")
        ' ToString turns a null text column into an empty string.
        nombre = row("nombre").ToString
        clave = row("clave").ToString
        tipo = row("tipo")
        status = row("status").ToString
        modcosto = row("modcosto")
        modprecio = row("modprecio")
        vercosto = row("vercosto")
        verprecio = row("verprecio")
        modcatalogos = row("modcatalogos")
        bloqueo = row("bloqueo")
        vercxc = row("vercxc")
        modcxc = row("modcxc")
        catalogo1 = row("catalogo1").ToString
        catalogo2 = row("catalogo2").ToString
        catalogo3 = row("catalogo3").ToString
        catalogo4 = row("catalogo4").ToString
        catalogo5 = row("catalogo5").ToString
        catalogo6 = row("catalogo6").ToString
        catalogo7 = row("catalogo7").ToString
        catalogo8 = row("catalogo8").ToString
        catalogo9 = row("catalogo9").ToString
        catalogo10 = row("catalogo10").ToString
        reimprime = row("reimprime")
        autorizardoc = row("autorizardoc")
        recibe_pedido = row("recibe_pedido")
        autoriza_pedido = row("autoriza_pedido")
        deshace_recepcion = row("deshace_recepcion")
        hace_despachos = row("hace_despachos")
        modproveedores = row("modproveedores")
    End Sub
    Function buscar(ByVal sUsuario As String) As Boolean
        Dim rs As New clsDataTable
        limpiar()
        ' A numeric string such as "7" searches by id; any other text compares the uppercased
        ' Nombre column with the value mb.texto returns.
        If IsNumeric(sUsuario) Then
            rs = cnx("SELECT * from maeusr WHERE Usuario = " & sUsuario)
        Else
            rs = cnx("SELECT * from maeusr WHERE UCase(Nombre) = " & mb.texto(sUsuario))
        End If
        ' When nothing matches, the fields stay at the defaults limpiar set.
        If rs.eof Then Return False
        ' If several rows match a name, the first row's id is used, and llenar loads only that
        ' user.
        usuario = rs("usuario")

        Call llenar()

        Return True
    End Function

End Class
