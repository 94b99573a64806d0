''' <summary>
''' Grid column whose cells edit dates with a calendar picker; every cell comes from a
''' celdaCalendario template.
''' </summary>
Public Class grdColumnaFecha
    Inherits DataGridViewColumn

    'Constructor de la clase
    Sub New()
        MyBase.New(New celdaCalendario())
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Nothing is accepted; otherwise the value's type must be celdaCalendario or a type it
            ' inherits from, else InvalidCastException.
            If (value IsNot Nothing) AndAlso _
               (Not value.GetType().IsAssignableFrom(GetType(celdaCalendario))) Then
                Throw New InvalidCastException("Debería ser celda Calendario")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

Public Class celdaCalendario
    Inherits DataGridViewTextBoxCell

    'Constructor de la clase
    Public Sub New()
        ' Short date pattern of the current culture, matching the picker's Short format and
        ' ToShortDateString.
        Style.Format = "d"
    End Sub

    Public Overrides Sub InitializeEditingControl(rowIndex As Integer, _
        initialFormattedValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)
        'Base calls the Cell template
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, _
                         dataGridViewCellStyle)

        ' EditType makes the grid create a CalendarioControlEdicion; Mono edits a text box cell
        ' through its own text box whatever EditType says, and the date is then typed there.
        Dim ctl As CalendarioControlEdicion = _
       TryCast(DataGridView.EditingControl, CalendarioControlEdicion)
        If ctl Is Nothing Then Exit Sub
        'Sets the Value of the User Control with the value of the cell
        ' or the default value when the cell has none
        If Value Is Nothing OrElse IsDBNull(Value) _
            OrElse Value <= DateTime.MinValue Then
            ' Reached for Nothing, DBNull or dates at or below MinValue; OrElse stops before a
            ' DBNull is compared.
            ctl.Value = DefaultNewRowValue
        Else
            ctl.Value = CDate(Value)
        End If
    End Sub

    Public Overrides ReadOnly Property EditType As Type
        Get
            'Return the User Control type the Cell uses
            Return GetType(CalendarioControlEdicion)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType As Type
        Get
            'Return the type of the value that the cell contains
            Return GetType(DateTime)
        End Get
    End Property

    ''' <summary>
    ''' Read on each access, so each new row gets the date and time of that moment.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultNewRowValue As Object
        Get
            'Utiliza la fecha actual como fecha por defecto para una nueva celda
            Return DateTime.Now
        End Get
    End Property

End Class

Class CalendarioControlEdicion
    Inherits DateTimePicker
    Implements IDataGridViewEditingControl

    Private dataGridViewControl As DataGridView
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    'constructor de la clase
    Public Sub New()
        Format = DateTimePickerFormat.Short
    End Sub

    Public Property EditingControlFormattedValue() As Object _
              Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' Short date text under the current culture, which the setter parses back.
            Return Value.ToShortDateString()
        End Get
        Set(value As Object)
            ' Text that DateTime.Parse rejects, including Nothing, becomes the current date and
            ' time instead of raising an error.
            Try
                'Asigna el valor de la propiedad Valor
                Me.Value = DateTime.Parse(value)
            Catch
                'Asigna la fecha actual en caso de error
                Me.Value = DateTime.Now
            End Try
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(ByVal context _
           As DataGridViewDataErrorContexts) As Object _
           Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Value.ToShortDateString()

    End Function

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As  _
           System.Windows.Forms.DataGridViewCellStyle) _
           Implements System.Windows.Forms.IDataGridViewEditingControl. _
           ApplyCellStyleToEditingControl
        ' Only the font and the drop-down calendar colors follow the cell style.
        Font = dataGridViewCellStyle.Font
        'Establece los colores del calendario
        CalendarForeColor = dataGridViewCellStyle.ForeColor
        CalendarMonthBackground = dataGridViewCellStyle.BackColor
    End Sub

    Public Property EditingControlRowIndex() As Integer _
           Implements System.Windows.Forms.IDataGridViewEditingControl. _
           EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

    Public Function EditingControlWantsInputKey(ByVal key As System.Windows.Forms.Keys,  _
           ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements  _
System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey
        'Deja que el control acepte teclas de flecha, inicio, fin y de página
        ' el resto se los deja a la celda
        Select Case key And Keys.KeyCode
            ' Navigation keys stay in the picker to move between date parts; other keys go to the
            ' grid when it wants them.
            Case Keys.Right, Keys.Left, Keys.Down, Keys.Up, Keys.PageDown, _
                Keys.PageUp, Keys.Home, Keys.End
                Return True
            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll _
            As Boolean) Implements _
       System.Windows.Forms.IDataGridViewEditingControl. _
           PrepareEditingControlForEdit
        'No es necesario que haga nada
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange()  _
           As Boolean _
           Implements System.Windows.Forms.IDataGridViewEditingControl. _
           RepositionEditingControlOnValueChange
        Get
            ' Returning False keeps the grid from repositioning the control after each date
            ' change.
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView() As  _
           System.Windows.Forms.DataGridView _
           Implements System.Windows.Forms.IDataGridViewEditingControl. _
           EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As System.Windows.Forms.DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean _
       Implements System.Windows.Forms.IDataGridViewEditingControl. _
           EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor() As  _
           System.Windows.Forms.Cursor _
           Implements System.Windows.Forms.IDataGridViewEditingControl. _
           EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    Protected Overrides Sub OnValueChanged(ByVal eventargs As System.EventArgs)
        'Notifica a la DataGridView que cambió el valor
        valueIsChanged = True
        ' Marks the cell dirty before ValueChanged is raised, so the grid knows to commit the
        ' edit; the grid must already be assigned.
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnValueChanged(eventargs)
    End Sub

End Class
