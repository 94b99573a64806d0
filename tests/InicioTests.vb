Public Class InicioTests
    <Fact>
    Public Sub ConectaDesdeElArchivoYLeeParametros()
        Dim c As conexion = con()
        Assert.True(c.conexionOk)
        Assert.Equal("melrevo_test", c.base)
        Assert.Equal("Sastrería Melre", c.glb.empresa)
        Assert.Equal(Date.Today, c.fecha())
    End Sub

    ''' <summary>
    ''' The connection dialog on its own settings file: Grabar keeps an older profile (no CONEXION
    ''' key) whole, and Eliminar of the only profile empties the file. The question is answered Sí.
    ''' </summary>
    <Fact>
    Public Sub ConexionesGrabaYEliminaPerfiles()
        Dim sArchivo As String = IO.Path.Combine(IO.Path.GetTempPath(), "h4_conexiones.txt")
        mb.string2File(sArchivo, "DRIVER={MySQL ODBC 3.51 Driver};SERVER=srv1;DATABASE=base1;UID=usr1;PWD=clave1;PORT=3307" & vbCrLf &
                                 "CONEXION=local;DRIVER={MySQL ODBC 3.51 Driver};PORT=3306;SERVER=127.0.0.1;DATABASE=otra;UID=usr2;PWD=clave2;OPTION=3" & vbCrLf)
        ' A connection of its own (the dialog sets it from the profile), read from the file con() writes.
        con()
        Dim c As New conexion
        Dim f As New frmConexiones(c)
        f.ODBCFile = sArchivo
        f.Show()
        CType(f.Controls.Find("cbo", True)(0), ComboBox).SelectedIndex = 1
        GetType(frmConexiones).GetMethod("botGrabar_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
        Assert.Contains("CONEXION=srv1-base1;DRIVER={MySQL ODBC 3.51 Driver};SERVER=srv1;DATABASE=base1;UID=usr1;PWD=clave1;PORT=3307", mb.deCrypt(mb.file2String(sArchivo)))
        f.Close()

        mb.string2File(sArchivo, "CONEXION=solo;DRIVER={MySQL ODBC 3.51 Driver};PORT=3306;SERVER=srv3;DATABASE=base3;UID=usr3;PWD=clave3;OPTION=3")
        f = New frmConexiones(c)
        f.ODBCFile = sArchivo
        f.Show()
        Dim reloj As New Timer With {.Interval = 200}
        AddHandler reloj.Tick, Sub()
                                   For Each m As Form In Application.OpenForms
                                       If m.GetType().Name = "MessageBoxForm" Then
                                           reloj.Stop()
                                           m.DialogResult = DialogResult.Yes
                                           Exit For
                                       End If
                                   Next
                               End Sub
        reloj.Start()
        CType(f.Controls.Find("tool", True)(0), ToolStrip).Items("botEliminar").PerformClick()
        reloj.Dispose()
        Assert.Equal(0, f.cuenta)
        Assert.DoesNotContain("solo", mb.deCrypt(mb.file2String(sArchivo)))
        f.Close()
    End Sub
End Class
