''' <summary>
''' Pide lote y cantidad de cada ingrediente con trazabilidad de la receta de plu, y los deja en
''' formula_lote para el usuario y el documento.
''' </summary>
Public Class frmLotes
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The caller sets tienda, tipodoc, documento, plu and cantidad before showing the form. Load
    ''' reads plu and cantidad, and Ok writes all five with the current user.
    ''' </summary>
    Public tienda As Integer
    Public tipodoc As Integer
    Public documento As String
    Public plu As String
    Public cantidad As Double
    ''' <summary>
    ''' Set only after every row has been inserted; it stays False on Cancel, on an empty connection
    ''' or on any failed statement.
    ''' </summary>
    Private bOK As Boolean
    Private grd As New DataGridView
    Private WithEvents botOk As New Button
    Private cnx As conexion
    Public ReadOnly Property Ok() As Boolean
        Get
            Return bOK
        End Get
    End Property
    Public Sub New(ByVal con As conexion)
        cnx = con
        Me.Text = "Lotes"
        Me.ClientSize = New Size(420, 260)
        grd.SetBounds(5, 5, 410, 220)
        botOk.SetBounds(340, 230, 75, 25)
        botOk.Text = "Ok"
        Me.Controls.AddRange(New Control() {grd, botOk})
    End Sub
    Private Sub frmLotes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Lotes de " & plu & " (" & cantidad & ")"
        Dim t As New DataTable
        ' Lists the ingredients of plu's recipe in detfor whose product has trazabilidad 'S'. lote
        ' starts empty for the user to type, and lote_cantidad scales the recipe amount by
        ' cantidad, e.g. 2 per unit × 4 = 8.
        Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter("select detfor.envplu, '' as lote, detfor.cantidad*@cantidad as lote_cantidad from detfor inner join maeplu on detfor.envplu=maeplu.plu where detfor.plu=@plu and maeplu.trazabilidad='S'", cnx.conexionTexto)
        da.SelectCommand.Parameters.AddWithValue("@cantidad", cantidad)
        da.SelectCommand.Parameters.AddWithValue("@plu", plu)
        da.Fill(t)
        grd.DataSource = t
    End Sub
    Private Sub botOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles botOk.Click
        Dim r As New clsRegistro
        Dim cn As MySql.Data.MySqlClient.MySqlConnection = cnx.c
        ' Without a connection nothing is deleted or saved, and the form stays open.
        If cn Is Nothing Then Exit Sub
        Try
            ' Lots saved earlier for the same user, store, document type, document and plu are
            ' removed first, so pressing Ok again replaces them instead of adding duplicates.
            Dim cmd As New MySql.Data.MySqlClient.MySqlCommand("delete from formula_lote where usuario=@usuario and tienda=@tienda and tipodoc=@tipodoc and documento=@documento and plu=@plu", cn)
            cmd.Parameters.AddWithValue("@usuario", cnx.usr.codigo)
            cmd.Parameters.AddWithValue("@tienda", tienda)
            cmd.Parameters.AddWithValue("@tipodoc", tipodoc)
            cmd.Parameters.AddWithValue("@documento", documento)
            cmd.Parameters.AddWithValue("@plu", plu)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Exit Sub
        Finally
            ' Finally closes the connection also when the delete fails.
            cn.Close()
        End Try
        For Each f As DataRow In CType(grd.DataSource, DataTable).Rows
            r.limpiar()
            r.Add("usuario", cnx.usr.codigo)
            r.Add("tienda", tienda)
            r.Add("tipodoc", tipodoc)
            r.Add("documento", documento)
            r.Add("plu", plu)
            r.Add("envplu", f("envplu").ToString)
            r.Add("lote", f("lote").ToString)
            r.Add("lote_cantidad", mb.Valor(f("lote_cantidad")))
            ' A failed insert leaves the loop with the rows before it already stored, bOK False
            ' and the form open.
            If Not cnx.executeNonQuery("insert into formula_lote " & r.getString) Then Exit Sub
        Next
        bOK = True
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
