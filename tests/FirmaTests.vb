Public Class FirmaTests
    ''' <summary>The dialog's own OK path: user, password and active flag accepted.</summary>
    <Fact>
    Public Sub FirmaAceptadaPorElDialogo()
        Dim usr As New clsUsuario(con())
        Dim f As New frmLogin(con(), usr, clsUsuario.sistema.reparaciones)
        f.Controls(1).Text = "1"
        f.Controls(3).Text = "1234"
        f.Show()
        CType(f.Controls(4), Button).PerformClick()
        Assert.True(usr.valido)
        Assert.Equal(1, usr.codigo())
        Assert.Equal("ADMINISTRADOR", usr.nombre())
        f.Dispose()
    End Sub
    ''' <summary>Before sign-in the log row is written with user 0 instead of failing.</summary>
    <Fact>
    Public Sub BitacoraAntesDeFirmarYConRegistro()
        Dim c As conexion = con()
        c.usr = New clsUsuario(c)
        Dim sSQL As String = "insert into vvendedores set codvendedor='T1',nombre='PRUEBA " & Now.Ticks & "'"
        Assert.True(c.executeNonQuery(sSQL))
        Dim t As clsDataTable = c.tabla("select * from " & c.glb.bitacora & " where `sql`=" & mb.texto(sSQL))
        Assert.Equal(1, t.recordCount)
        Assert.Equal("0", t("usuario"))
        Assert.Equal("vvendedores", Trim(t("tabla")))
    End Sub
End Class
