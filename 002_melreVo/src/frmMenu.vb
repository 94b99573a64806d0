' Main MDI window: on load it opens a database connection, locks its maintenance menus until a
' sign-in succeeds, then opens editors and a report over that same connection. The con field
' created in Load is handed to every editor and report object, so no menu handler can work before
' Load has run. Each maintenance menu item builds a fresh helper object, then calls estructura
' followed by mostrar, passing this form.
Imports Libreria
Public Class frmMenu
#Region "Variables"
    ''' <summary>
    ''' Shared connection used by every handler; it stays Nothing until frmMenu_Load assigns it.
    ''' </summary>
    Public con As conexion
#End Region
#Region "Eventos"
    Private Sub ExitToolsStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSalida.Click
        Me.Close()
    End Sub
    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CascadeToolStripMenuItem.Click
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub
    Private Sub TileVerticalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileVerticalToolStripMenuItem.Click
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub
    Private Sub TileHorizontalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileHorizontalToolStripMenuItem.Click
        Me.LayoutMdi(MdiLayout.TileHorizontal)
    End Sub
    Private Sub ArrangeIconsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArrangeIconsToolStripMenuItem.Click
        Me.LayoutMdi(MdiLayout.ArrangeIcons)
    End Sub
    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseAllToolStripMenuItem.Click
        ' Close all child forms of the parent.
        Dim ChildForm As Form
        For Each ChildForm In Me.MdiChildren
            ChildForm.Close()
        Next
    End Sub
    Private Sub frmMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setBackGroundColorOfMDIForm()
        con = New conexion
        ' Sign-in is only offered when the connection succeeded; otherwise this window closes
        ' without prompting, once Load has returned (Mono cannot close a main form inside Load).
        If con.conexionOk Then
            login()
        Else
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
        End If
    End Sub
    Private Sub mnuFirmar_Click(sender As System.Object, e As System.EventArgs) Handles mnuFirmar.Click
        login()
    End Sub
    Private Sub mnuReparaciones_Click(sender As System.Object, e As System.EventArgs) Handles mnuReparaciones.Click
        ' A new helper object is built on each click, so every click shows its own window rather
        ' than reusing an earlier one.
        Dim reparaciones As New clsReparaciones(con)
        reparaciones.estructura()
        reparaciones.mostrar(Me)
    End Sub
    Private Sub mnuReparadores_Click(sender As System.Object, e As System.EventArgs) Handles mnuReparadores.Click
        Dim reparadores As New clsReparadores(con)
        reparadores.estructura()
        reparadores.mostrar(Me)
    End Sub
    Private Sub mnuEstado_Click(sender As System.Object, e As System.EventArgs) Handles mnuEstado.Click
        Dim estado As New clsEstado(con)
        estado.estructura()
        estado.mostrar(Me)
    End Sub
    Private Sub mnuTipos_Click(sender As System.Object, e As System.EventArgs) Handles mnuTipos.Click
        Dim tipos As New clsTipos(con)
        tipos.estructura()
        tipos.mostrar(Me)
    End Sub
    Private Sub repReparaciones_Click(sender As System.Object, e As System.EventArgs) Handles repReparaciones.Click
        Dim reporte As New clsReporte(con)
        With reporte
            ' dirrep is concatenated directly with the subfolder, so it must already end in a path
            ' separator; the empty array passes no formulas, and Preguntar is passed as the
            ' preview mode.
            .impresionConFormulas(con.glb.dirrep & "reparaciones\", "Reparaciones.rpt", clsReporte.enumVistaPrevia.Preguntar, New String() {})
        End With
    End Sub
#End Region
#Region "Rutinas"
    Private Sub login()
        ' Menus are locked first, so a repeated sign-in from mnuFirmar that fails leaves them
        ' locked even if an earlier sign-in had unlocked them.
        menuOff()
        ' The status bar is refreshed before the prompt so it shows no user, and again afterwards
        ' so it shows whoever signed in.
        status()
        If con.usr.login(clsUsuario.sistema.reparaciones) Then menuOn()
        status()
    End Sub
    Private Sub menuOff()
        mnuEstado.Enabled = False
        mnuReparadores.Enabled = False
        mnuReparaciones.Enabled = False
        mnuTipos.Enabled = False
        ' The window list and report items are hidden, while the maintenance items are only greyed
        ' out.
        mnuVentanas.Visible = False
        repReparaciones.Visible = False
    End Sub
    Private Sub menuOn()
        mnuEstado.Enabled = True
        mnuReparadores.Enabled = True
        mnuReparaciones.Enabled = True
        mnuTipos.Enabled = True
        mnuVentanas.Visible = True
        repReparaciones.Visible = True
    End Sub
    Private Sub setBackGroundColorOfMDIForm()
        ' The MDI client area is a separate MdiClient control, so setting the form's own BackColor
        ' would not recolour the area behind child windows.
        For Each ctl As Control In Me.Controls
            If TypeOf ctl Is MdiClient Then
                ctl.BackColor = Color.White
            End If
        Next
    End Sub
    Private Sub status()
        ' An empty name counts as not signed in, giving e.g. "SRV:s|BASE:b|PC:h"; a signed-in user
        ' adds "|USR:" plus code and name.
        If con.usr.nombre = "" Then
            sta.Items(0).Text = "SRV:" + con.servidor + "|BASE:" + con.base + "|PC:" + con.apl.pcHostName
        Else
            sta.Items(0).Text = "SRV:" & con.servidor & "|BASE:" & con.base & "|PC:" & con.apl.pcHostName & "|USR:" & con.usr.codigo & " " & con.usr.nombre
        End If
    End Sub
#End Region
End Class
