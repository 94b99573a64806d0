Public Class frmSeries

    Public tienda As Integer
    Public tipodoc As Integer
    Public documento As String
    Public plu As String
    Public cantidad As Double

    Public cnx As conexion
    ' Filled by Aceptar with exactly cantidad serials; empty when the user cancels.
    Public series As New Collection

    ''' <summary>
    ''' Prepares the form to type cantidad new serial numbers, one a line (entries).
    ''' </summary>
    Public Function setSeries() As Boolean
        lblPrompt.Text = "Ingrese " & cantidad & " series, una por línea"
        txtSeries.Visible = True
        lstSeries.Visible = False
        Return True
    End Function

    ''' <summary>
    ''' Prepares the form to pick cantidad serials among those of the PLU in stock at the store
    ''' (entries minus exits in detser), and returns the collection as stored.
    ''' </summary>
    Public Function getSeries() As Collection
        Dim r As New clsDataTable
        lblPrompt.Text = "Seleccione " & cantidad & " series"
        txtSeries.Visible = False
        lstSeries.Visible = True
        lstSeries.Items.Clear()
        Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter("select serie from detser where tienda=@tienda and plu=@plu group by serie having sum(movimiento)>0 order by serie", cnx.conexionTexto)
        da.SelectCommand.Parameters.AddWithValue("@tienda", tienda)
        da.SelectCommand.Parameters.AddWithValue("@plu", plu)
        da.Fill(r)
        While r.eof = False
            lstSeries.Items.Add(r("serie"))
            r.moveNext()
        End While
        Return series
    End Function

    Private Sub botOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botOk.Click
        Dim sTmp As String
        series = New Collection
        If txtSeries.Visible Then
            For Each sTmp In txtSeries.Lines
                If Trim(sTmp) <> "" Then series.Add(Trim(sTmp))
            Next
        Else
            For Each sTmp In lstSeries.CheckedItems
                series.Add(sTmp)
            Next
        End If
        If series.Count <> cantidad Then
            MsgBox("Debe ingresar " & cantidad & " series, hay " & series.Count, MsgBoxStyle.Critical)
            series = New Collection
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botCancelar.Click
        series = New Collection
    End Sub

End Class
