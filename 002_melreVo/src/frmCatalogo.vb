Imports Libreria

Public Class frmCatalogo

    ''' <summary>
    ''' clase is late-bound; it must expose grid_catalogo, used as the title.
    ''' </summary>
    Public Sub New(ByVal con As Libreria.conexion, ByVal clase As Object)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Text = CStr(clase.grid_catalogo)

        grd.conexion = con
        grd.catalogo(clase, Libreria.mbGrid.modo.esCatalogo, "", "", "")
    End Sub

    Private Sub frmCatalogo_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        mb.forma.guardarParametros(Me)
    End Sub

    ''' <summary>
    ''' Restores what the Disposed handler saved.
    ''' </summary>
    Private Sub frmCatalogo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mb.forma.obtenerParametros(Me)
    End Sub
End Class
