Public Class InicioTests
    <Fact>
    Public Sub ConectaDesdeElArchivoYLeeParametros()
        Dim c As conexion = con()
        Assert.True(c.conexionOk)
        Assert.Equal("melrevo_test", c.base)
        Assert.Equal("Sastrería Melre", c.glb.empresa)
        Assert.Equal(Date.Today, c.fecha())
    End Sub
End Class
