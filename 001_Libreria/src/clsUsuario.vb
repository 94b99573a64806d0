''' <summary>
''' Represents the signed-in user, backed by a clsMaeCaj record when iSistema is reparaciones and by
''' a clsMaeUsr record for every other sistema value. login stores the sistema, shows frmLogin
''' modally with this object, and returns valido; buscar sets valido from the record lookup. nombre
''' and codigo return "" and 0 when not valid, and nombre also returns "" for caja. clave, tipo and
''' estaActivo read the record without checking valido, so they need a prior buscar. estaActivo
''' requires activo "S" for cajeros but only rejects status "B" otherwise. The constructor first
''' sets maeusr rows with a null status to 'A'.
''' </summary>
Public Class clsUsuario
    Dim cnx As conexion
    Dim glb As clsParametrosGlobales
    Public cajero As clsMaeCaj
    Public inventario As clsMaeUsr
    Public valido As Boolean = False
    Public esMaster As Boolean
    Public iSistema As sistema
    Public modBloqueo As Boolean

    Enum sistema
        caja
        inventario
        traslados
        reimprime
        bloqueo
        reparaciones
    End Enum

    Public Function login(ByRef sistema As sistema) As Boolean
        iSistema = sistema
        Dim frm As New frmLogin(cnx, Me, iSistema)
        frm.ShowDialog()
        Return valido
    End Function

    Public Function buscar(ByVal sUsuario As String) As Boolean
        If iSistema = sistema.reparaciones Then
            cajero = New clsMaeCaj(cnx)
            valido = cajero.buscar(sUsuario)
        Else
            inventario = New clsMaeUsr(cnx)
            valido = inventario.buscar(sUsuario)
        End If
        Return valido
    End Function

    Public Function trasladosAutorizado() As Boolean
        'Tiene el permiso para transferir
        If cnx("select * from detusr where funcion='mnutra' and usuario=" & cnx.usr.codigo).eof Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function nombre() As String
        If Not valido Then
            Return ""
        End If
        If iSistema = sistema.caja Then
            Return ""
        ElseIf iSistema = sistema.reparaciones Then
            Return cajero.nombre
        Else
            Return inventario.nombre
        End If
    End Function

    Public Function clave() As String
        If iSistema = sistema.reparaciones Then
            Return cajero.clave
        Else
            Return inventario.clave
        End If
    End Function

    Public Function tipo() As Integer
        If iSistema = sistema.reparaciones Then
            Return cajero.tipo
        Else
            Return inventario.tipo
        End If
    End Function
    Public Function codigo() As Integer
        If Not valido Then Return 0
        If iSistema = sistema.reparaciones Then
            Return cajero.cajero
        Else
            Return inventario.usuario
        End If
    End Function

    Public Function estaActivo() As Boolean
        If iSistema = sistema.reparaciones Then
            If cajero.activo = "S" Then
                Return True
            Else
                Return False
            End If
        Else
            If inventario.status = "B" Then
                Return False
            End If
            Return True
        End If
    End Function

    Public Sub New(ByVal con As conexion)

        cnx = con

        If Not cnx.executeNonQuery("update maeusr set status='A' where status is null") Then
            Return
        End If

    End Sub

End Class
