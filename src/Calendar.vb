''' <summary>
''' The column containing the CalendarCell
''' </summary>
Public Class CalendarColumn
    Inherits DataGridViewColumn

    ''' <summary>
    ''' Creates a new Calendar Column
    ''' </summary>
    Public Sub New()
        ' Every cell created for this column is a CalendarCell unless CellTemplate is replaced.
        MyBase.New(New CalendarCell())
    End Sub

    ''' <summary>
    ''' The template cell for this column
    ''' </summary>
    ''' <remarks>
    ''' The cell must be of type CalendarCell
    ''' </remarks>
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Nothing is accepted. Any other value must pass the CalendarCell type check, or an
            ' InvalidCastException is thrown.
            If Not (value Is Nothing) AndAlso _
             Not GetType(CalendarCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("Must Be a CalendarCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property

End Class

''' <summary>
''' A Calendar datagridviewcell
''' </summary>
Public Class CalendarCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' The CalendarEditingControl type
    ''' </summary>
    Public Overrides ReadOnly Property EditType() As Type
        Get
            ' Return the type of the editing control that CalendarCell uses.
            Return GetType(CalendarEditingControl)
        End Get
    End Property

    ''' <summary>
    ''' The DateTime value type
    ''' </summary>
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' Values entered through this cell are stored as DateTime.
            Return GetType(DateTime)
        End Get
    End Property

    ''' <summary>
    ''' The default value for Calendar cells (current date)
    ''' </summary>
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' New rows start with the current date and time, time of day included.
            Return Date.Now()
        End Get
    End Property

    ''' <summary>
    ''' Creates a new CalendarCell
    ''' </summary>
    Public Sub New()
        ' Short date pattern of the current culture. This applies to the grid's formatted value,
        ' while Paint draws its own era text.
        Style.Format = "d"
    End Sub

    ''' <summary>
    ''' Prepares the editing control with this cell's value
    ''' </summary>
    ''' <param name="rowIndex">The rowIndex in the DataGridView</param>
    ''' <param name="initialFormattedValue">The value currently inside the cell</param>
    ''' <param name="dataGridViewCellStyle">The current style on the dataGridView?</param>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, _
        ByVal initialFormattedValue As Object, _
        ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' Set the value of the editing control to the current cell value.
        ' Mono's base call swaps in its own TextBox editor and disposes this one, so it is skipped there.
        If Type.GetType("Mono.Runtime") Is Nothing Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, _
        dataGridViewCellStyle)
        ' The grid creates the editing control from EditType, so this cast holds while EditType
        ' returns CalendarEditingControl.
        Dim ctl As CalendarEditingControl = CType( _
         DataGridView.EditingControl,     _
         CalendarEditingControl)

        ' Use the default row value when Value property is null.
        If (IsDBNull(Me.Value) = True) OrElse (Me.Value Is Nothing = True) Then
            ' Empty cells open the editor on this sentinel date. Paint and the printer both leave
            ' this date blank.
            ctl.Value = DateValue("1900/1/1")
        Else
            ctl.Value = CDate(Me.Value)
        End If
    End Sub

    ''' <summary>
    ''' Draws this cell
    ''' </summary>
    ''' <param name="graphics">The graphics object to draw with.</param>
    ''' <param name="clipBounds">Clip rectangle.</param>
    ''' <param name="cellBounds">Cell bounds.</param>
    ''' <param name="rowIndex">The row index of the cell to draw</param>
    ''' <param name="cellState">The current state of the cell</param>
    ''' <param name="value">The value to draw</param>
    ''' <param name="formattedValue">The formatted value to draw</param>
    ''' <param name="errorText">The error text, if any.</param>
    ''' <param name="cellStyle">The current cell style</param>
    ''' <param name="advancedBorderStyle">The current advanced border style</param>
    ''' <param name="paintParts">Flags specifying which parts of the cell needs to be painted.</param>
    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, _
            ByVal clipBounds As System.Drawing.Rectangle, _
            ByVal cellBounds As System.Drawing.Rectangle, _
            ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, _
            ByVal value As Object, ByVal formattedValue As Object, _
            ByVal errorText As String, _
            ByVal cellStyle As DataGridViewCellStyle, _
            ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, _
            ByVal paintParts As DataGridViewPaintParts)

        ' Border, background, focus and content are each drawn only when their paint part is
        ' requested.
        If (paintParts And DataGridViewPaintParts.Border) = DataGridViewPaintParts.Border Then
            Me.PaintBorder(graphics, clipBounds, cellBounds, cellStyle, _
                advancedBorderStyle)
        End If

        Dim borderRect As Rectangle = Me.BorderWidths(advancedBorderStyle)
        Dim valBounds As New Rectangle(cellBounds.Left + borderRect.Left, _
            cellBounds.Top + borderRect.Top, _
            cellBounds.Width - borderRect.Right, _
            cellBounds.Height - borderRect.Bottom)

        ' The selection background is used only when the cell is selected and that paint part is
        ' requested. The text colour follows selection alone.
        Dim isSelected As Boolean = (cellState And DataGridViewElementStates.Selected) = _
            DataGridViewElementStates.Selected
        Dim back As Color
        If isSelected AndAlso _
            (paintParts And DataGridViewPaintParts.SelectionBackground) = _
                DataGridViewPaintParts.SelectionBackground Then
            back = cellStyle.SelectionBackColor
        Else
            back = cellStyle.BackColor
        End If

        If (paintParts And DataGridViewPaintParts.Background) = _
            DataGridViewPaintParts.Background Then
            Using backColorBrush As New SolidBrush(back)
                graphics.FillRectangle(backColorBrush, valBounds)
            End Using
        End If
        ' The focus rectangle is drawn only for the current cell while the grid itself has focus.
        ' It is inset 3 pixels from the value area.
        If DataGridView.CurrentCellAddress.X = Me.ColumnIndex AndAlso _
            DataGridView.CurrentCellAddress.Y = Me.RowIndex AndAlso _
            (paintParts And DataGridViewPaintParts.Focus) = _
                DataGridViewPaintParts.Focus AndAlso _
            DataGridView.Focused Then

            Dim focusBounds As Rectangle = valBounds
            focusBounds.Inflate(-3, -3)
            ControlPaint.DrawFocusRectangle(graphics, focusBounds)
        End If

        If (paintParts And DataGridViewPaintParts.ContentForeground) = _
            DataGridViewPaintParts.ContentForeground Then
            ' Values that are not DateTime, such as DBNull or Nothing, show no text. Background
            ' and border are still drawn.
            If TypeOf value Is DateTime Then
                Dim JCal As New System.Globalization.JapaneseCalendar
                Dim d As DateTime = CDate(value)
                Dim str As String
                Dim dispText As String
                ' The sentinel date from InitializeEditingControl counts as empty and draws no
                ' text.
                If d <> DateValue("1900/1/1") Then
                    If d >= DateValue("2019/05/01") Then
                        str = "令"
                        ' The era year is the western year minus 2018, padded to two digits, so
                        ' the first era year shows as 01.
                        dispText = str & (d.Year - 2018).ToString("00") & d.ToString("/MM/dd")
                    Else
                        ' Era numbers outside 1 to 5 get no abbreviation, leaving only the year.
                        Select Case JCal.GetEra(d)
                            Case 1
                                str = "明"
                            Case 2
                                str = "大"
                            Case 3
                                str = "昭"
                            Case 4
                                str = "平"
                            Case 5
                                str = "令"
                            Case Else
                                str = ""
                        End Select
                        dispText = str & (JCal.GetYear(d)).ToString("00") & d.ToString("/MM/dd")
                    End If
                    Dim flags As TextFormatFlags = TextFormatFlags.HorizontalCenter Or _
                        TextFormatFlags.VerticalCenter

                    Dim foreColor As Color
                    If (isSelected) Then
                        foreColor = cellStyle.SelectionForeColor
                    Else
                        foreColor = cellStyle.ForeColor
                    End If

                    ' The text area is inset 2 pixels on each side inside the border.
                    valBounds.Inflate(-2, -2)

                    ' Drawn with TextRenderer in the cell style font, centred both ways.
                    TextRenderer.DrawText(graphics, dispText, cellStyle.Font, _
                        valBounds, foreColor, flags)
                End If

            End If
        End If

    End Sub


End Class

''' <summary>
''' The CalendarEditingControl
''' </summary>
''' <remarks>
''' The editing control must implement the IDataGridViewEditingControl interface.
''' </remarks>
Public Class CalendarEditingControl
    Inherits ElteMex
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' What DataGridView I'm attached to
    ''' </summary>
    Dim dataGridViewControl As DataGridView

    ''' <summary>
    ''' Has my value changed?
    ''' </summary>
    Dim valueIsChanged As Boolean

    ''' <summary>
    ''' What row do I belong to
    ''' </summary>
    Dim rowIndexNum As Integer

    ''' <summary>
    ''' Creates a new CalendarEditingControl
    ''' </summary>
    Public Sub New()
        ' After construction, value changes (ValChg) and the EditingControlValueChanged setter
        ' change this flag.
        MyBase.New()
        valueIsChanged = False
    End Sub

    ''' <summary>
    ''' The formatted value of the cell when it is in edit mode
    ''' </summary>
    Property EditingControlFormattedValue() As Object Implements _
        IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' Short date string in the current culture. The setter parses the same form back.
            Return Me.Value.ToShortDateString()
        End Get
        Set(ByVal value As Object)
            Try
                ' Text that Date.Parse cannot read sets the current date and time instead of
                ' raising an error.
                Me.Value = Date.Parse(CStr(value))
            Catch  ex As Exception
                Me.Value = Date.Now()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The Row index that my container cell resides in
    ''' </summary>
    Property EditingControlRowIndex() As Integer Implements _
        IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

    ''' <summary>
    ''' Property which indicates whether the cell value changes when 
    ''' any control keys are invoked, 
    ''' ex. return, tab, arrow, escape.
    ''' </summary>
    Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements _
        IDataGridViewEditingControl.EditingControlWantsInputKey

        ' Let the ElteMex handle the keys listed.
        Select Case (key And Keys.KeyCode)
            ' Navigation keys stay with the editing control, so they move within the date rather
            ' than between cells.
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, _
                Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp
                Return True
            Case Else
                ' Other keys go to the control only when the grid does not want them.
                Return Not dataGridViewWantsInputKey
        End Select
    End Function


    ''' <summary>
    ''' The cursor to display when the mouse enters the editing panel
    ''' </summary>
    Public ReadOnly Property EditingPanelCursor() As Cursor Implements _
        IDataGridViewEditingControl.EditingPanelCursor
        Get
            ' The editing panel shows the control's own cursor.
            Return MyBase.Cursor
        End Get
    End Property

    ''' <summary>
    ''' When the control is recycled, this should assume it's default values
    ''' </summary>
    Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements _
        IDataGridViewEditingControl.PrepareEditingControlForEdit

    End Sub

    ''' <summary>
    ''' Get the value of this cell formatted
    ''' </summary>
    ''' <param name="context">Please see DataGridViewDataErrorContexts documentation</param>
    ''' <returns>The value</returns>
    Public Function GetEditingControlFormattedValue(ByVal context As _
        DataGridViewDataErrorContexts) As Object Implements _
        IDataGridViewEditingControl.GetEditingControlFormattedValue
        ' Same short date form as EditingControlFormattedValue, whatever the error context.
        Return Value.ToShortDateString()
    End Function

    ''' <summary>
    ''' Handles the change in style of the cell
    ''' </summary>
    ''' <param name="dataGridViewCellStyle">The style to apply to the cell</param>
    Public Sub ApplyCellStyleToEditingControl(ByVal datagridviewcellstyle As _
        DataGridViewCellStyle) Implements _
        IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' Only the font is taken from the cell style. Colours and alignment are not applied.
        Font = datagridviewcellstyle.Font

    End Sub

    ''' <summary>
    ''' Property which indicates whether the value of the editing control has
    ''' changed or not.
    ''' </summary>
    Property EditingControlValueChanged() As Boolean Implements _
        IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Property for the DataGridView hosting the editing control
    ''' </summary>
    Property EditingControlDataGridView() As DataGridView Implements _
        IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    ''' <summary>
    ''' Fired when the value changes
    ''' </summary>
    ''' <param name="sender">The source control</param>
    ''' <param name="e">The parameters</param>
    Private Sub ValChg(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ValueChanged
        ' Each change marks the current cell dirty; the grid writes the value into the cell when
        ' the edit ends, and a cancelled edit leaves the cell as it was.
        ' EditingControlDataGridView must be set before the value first changes.
        valueIsChanged = True
        dataGridViewControl.NotifyCurrentCellDirty(True)
    End Sub

    ''' <summary>
    ''' Determines whether the editing control needs to be repositioned
    ''' when the value changes
    ''' </summary>
    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean _
        Implements _
         IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' Value changes never move or resize the editing control.
            Return False
        End Get
    End Property

End Class
