''' <summary>
''' Guarda y recupera la posición y el tamaño de una forma entre corridas.
''' </summary>
Public Class clsForma
    Public Sub obtenerParametros(ByVal f As Form)
        Dim sAncho As String = GetSetting(Application.ProductName, f.Name, "Width", "")
        ' An empty saved width means the form was never stored, so it keeps its designed start
        ' position and size; Val turns any missing or non-numeric coordinate into 0.
        If sAncho = "" Then Exit Sub
        f.StartPosition = FormStartPosition.Manual
        f.SetBounds(Val(GetSetting(Application.ProductName, f.Name, "Left", "0")), Val(GetSetting(Application.ProductName, f.Name, "Top", "0")), Val(sAncho), Val(GetSetting(Application.ProductName, f.Name, "Height", "0")))
    End Sub
    Public Sub guardarParametros(ByVal f As Form)
        ' Minimized or maximized bounds are not saved, so the last normal size and place are the
        ' ones restored on the next run.
        If f.WindowState <> FormWindowState.Normal Then Exit Sub
        SaveSetting(Application.ProductName, f.Name, "Left", f.Left)
        SaveSetting(Application.ProductName, f.Name, "Top", f.Top)
        SaveSetting(Application.ProductName, f.Name, "Width", f.Width)
        SaveSetting(Application.ProductName, f.Name, "Height", f.Height)
    End Sub
End Class
