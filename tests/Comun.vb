''' <summary>
''' One connection for all tests, built the way frmMenu_Load builds it: New conexion reads the
''' settings file beside the running exe, here a copy of the shipped one pointed at melrevo_test.
''' </summary>
Public Module Comun
    Private cnx As conexion
    Public Function con() As conexion
        If cnx Is Nothing Then
            Dim sPlano As String = IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Comun).Assembly.Location), "../../../002_melreVo/melreVoodbc.txt"))
            IO.File.WriteAllText(Application.StartupPath & "\" & Application.ProductName & "odbc.txt", sPlano.Replace("DATABASE=melrevo;", "DATABASE=melrevo_test;"))
            cnx = New conexion
        End If
        Return cnx
    End Function
    ''' <summary>The seeded active cashier, signed in through the members frmLogin uses.</summary>
    Public Function conFirmado() As conexion
        con().usr.iSistema = clsUsuario.sistema.reparaciones
        cnx.usr.buscar("1")
        Return cnx
    End Function
    ''' <summary>
    ''' Closes every message box that shows while it runs, keeping the last text, and hands a shown
    ''' frmImpresionPrevia to enElDialogo.
    ''' </summary>
    Public Function cerrarMensajes(Optional ByVal enElDialogo As Action(Of Form) = Nothing) As Timer
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     If f.GetType().Name = "MessageBoxForm" Then
                                         tmr.Tag = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                                         f.Close()
                                         Exit For
                                     ElseIf enElDialogo IsNot Nothing AndAlso TypeOf f Is frmImpresionPrevia AndAlso f.Visible Then
                                         enElDialogo(f)
                                         Exit For
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Return tmr
    End Function
    ''' <summary>What the stand-ins spooled for a device so far (stubs/StubsAjustes.vb), "" before anything.</summary>
    Public Function spool(ByVal sDispositivo As String) As String
        Dim sArchivo As String = IO.Path.Combine(Environment.GetEnvironmentVariable("STUBS_SPOOL"), sDispositivo & ".txt")
        Return If(IO.File.Exists(sArchivo), IO.File.ReadAllText(sArchivo, Text.Encoding.GetEncoding(28591)), "")
    End Function
End Module
