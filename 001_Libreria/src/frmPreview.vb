Imports CrystalDecisions.CrystalReports.Engine
''' <summary>
''' Vista previa de un reporte, no modal, en el visor de reportes.
''' </summary>
Public Class frmPreview
    Inherits System.Windows.Forms.Form
    Private visor As New CrystalDecisions.Windows.Forms.CrystalReportViewer With {.Dock = DockStyle.Fill}
    Public Sub New()
        Me.ClientSize = New Size(700, 500)
        Me.Controls.Add(visor)
    End Sub
    Public Sub reporte(ByVal doc As ReportDocument)
        visor.ReportSource = doc
    End Sub
End Class
