''' <summary>
''' Shows a modal dialog that asks the user how to output a report: print it, preview it, export it
''' in one of several formats, or exit. The caller sets reporte before showing the form, because
''' Load uses that name to look up the printer last saved for the report. Each button records its
''' choice in iOpcion and ends the dialog with OK, including salir, so the caller must read Opcion
''' to tell exit from the other choices.
''' </summary>
Public Class frmImpresionPrevia

    Public cnx As conexion
    Private sReporte As String
    Private sDir As String
    ''' <summary>
    ''' If the window closes without a button press, this keeps its default, imprimir, because that
    ''' is the enum's first member.
    ''' </summary>
    Private iOpcion As opciones

    Public Enum opciones
        imprimir
        vistaprevia
        exportarExcel
        exportarExcelDatos
        exportarWord
        exportarPDF
        exportarHTML
        exportarTexto
        salir
    End Enum

    Public ReadOnly Property impresora() As String
        Get
            ' Returns the combo's text as it stands when read.
            Return cbo.Text
        End Get
    End Property
    ''' <summary>
    ''' Besides storing the name, this shows it on the label, and Load uses it as the settings
    ''' section.
    ''' </summary>
    WriteOnly Property reporte() As String
        Set(ByVal s As String)
            sReporte = s
            lblReporte.Text = s
        End Set
    End Property
    WriteOnly Property Directorio() As String
        Set(ByVal s As String)
            sDir = s
        End Set
    End Property

    ReadOnly Property Opcion() As opciones
        Get
            Opcion = iOpcion
        End Get
    End Property
    ''' <summary>
    ''' The connection is kept for its application name, which Load uses as the settings key.
    ''' </summary>
    Public Sub New(ByVal con As conexion)
        ' Llamada al Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        cnx = con
    End Sub

    Private Sub frmImpresionPrevia_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mb.llenarPrinter(cbo)
        'En caso que ya este seleccionada por default.
        'Se busca en el archivo de configuración.

        On Error Resume Next
        ' Reads the IMPRESORA value saved under this application and report. The current combo
        ' text is passed as the default, so the selection stays unchanged when nothing is saved.
        cbo.Text = GetSetting(cnx.apl.exeName, sReporte, "IMPRESORA", cbo.Text)
        ' Any error while reading the setting leaves the combo as llenarPrinter filled it.
        On Error GoTo 0
    End Sub

    Private Sub botImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botImprimir.Click
        iOpcion = opciones.imprimir
        ' Ending through DialogResult rather than Close keeps the form alive, so the caller can still read Opcion and
        ' impresora once the dialog returns.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botVistaPrevia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botVistaPrevia.Click
        iOpcion = opciones.vistaprevia
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botExcel.Click
        iOpcion = opciones.exportarExcel
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botSalir.Click
        iOpcion = opciones.salir
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botExcelDatos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botExcelDatos.Click
        iOpcion = opciones.exportarExcelDatos
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botHTML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botHTML.Click
        iOpcion = opciones.exportarHTML
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botPDF.Click
        iOpcion = opciones.exportarPDF
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botTexto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botTexto.Click
        iOpcion = opciones.exportarTexto
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub botWord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botWord.Click
        iOpcion = opciones.exportarWord
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
