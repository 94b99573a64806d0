' Records an audit message: evento fills a clsRegistro with store, register, user, program name
' plus version, host name and message fields. It then runs an insert into mensajitos_auditoria
' through the connection passed to the constructor.
Imports MySql.Data.MySqlClient

Public Class clsMensajes
    Private cnx As conexion

    Sub evento(ByVal sTipo As String, ByVal nTienda As Double, ByVal iCaja As Integer, ByVal sMensaje As String, ByVal iUsuario As Integer)
        Dim lr As New clsRegistro
        lr.limpiar()
        lr.Add("tienda", nTienda)
        lr.Add("caja", iCaja)
        lr.Add("usuario", iUsuario)

        'enviando la versión de la aplicacion
        Select Case LCase(IO.Path.GetFileNameWithoutExtension(cnx.apl.exeName))
            ' The executable name is lowercased and stripped of its extension before matching.
            ' "MBCaja.exe" takes the glb.versionCaja branch, and any other name falls back to the
            ' product version.
            Case "mbinventario"
                lr.Add("programa", cnx.apl.exeName & " " & cnx.glb.versionInv)

            Case "mbcaja"
                lr.Add("programa", cnx.apl.exeName & " " & cnx.glb.versionCaja)

            Case Else
                lr.Add("programa", cnx.apl.exeName & " " & cnx.apl.versionEXE)

        End Select

        lr.Add("computadora", cnx.apl.pcHostName)
        lr.Add("mensaje_tipo", sTipo)
        lr.Add("mensaje_texto", sMensaje)
        lr.Add("mensaje_servido", 0)

        If cnx.executeNonQuery("insert into mensajitos_auditoria " & lr.getString) Then

        End If

    End Sub

   Public Sub New(ByVal con As conexion)
        cnx = con
    End Sub
End Class
