' Stands in for Crystal Reports' report viewer control (CrystalDecisions.Windows.Forms), as the
' preview form frmPreview hosts it. A plain control that shows the report's text (see
' CrystalReports.vb) in a read-only multiline text box filling it.
Imports System.Drawing
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits Control

        Private ReadOnly caja As New TextBox With {.Font = New Font(FontFamily.GenericMonospace, 9.0F), .Multiline = True,
            .ReadOnly = True, .WordWrap = False, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}
        Private fuente As ReportDocument

        Public Sub New()
            Controls.Add(caja)
        End Sub

        ' Under Mono the text box takes a one-line height when its handle is made, after the
        ' layout: lay it out again once the control and its children exist.
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            PerformLayout()
        End Sub

        ' Only a ReportDocument (or Nothing) is taken.
        Public Property ReportSource As Object
            Get
                Return fuente
            End Get
            Set(ByVal value As Object)
                fuente = CType(value, ReportDocument)
                caja.Text = If(fuente Is Nothing, "", fuente.Texto())
            End Set
        End Property
    End Class
End Namespace
