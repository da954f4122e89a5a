' A DataGridView subclass that reworks keyboard movement: Enter and Right step forward like Tab,
' Left and Backspace step back like Shift+Tab, and Up and Down wrap between the first and last
' visible rows. When a text edit starts, the cell's value is recorded so Escape can put it back.
' Ctrl+P prints through a print document whose pages come from a DataGridViewPrinter built on each
' press, and Ctrl+O writes every row to a quoted CSV file. Row headers get one-based numbers
' painted after each row. Exceptions in these handlers go to the debug output and are swallowed,
' except in the CSV export, which also shows a message.
Imports System.Security.Permissions

Public Class BrariDex
    Inherits DataGridView

#Region " Variable declaration and initialization "

    ''' <summary>
    ''' PD is created once, with its PrintPage handler attached in the constructor, while DGVP is
    ''' rebuilt on each Ctrl+P just before PD.Print, so each print's pages are drawn from the
    ''' printer made for it.
    ''' </summary>
    Private PD As Printing.PrintDocument
    Private DGVP As DataGridViewPrinter
    ''' <summary>
    ''' FirstRow, LastRow and FirstCol are recomputed on each key in ProcessDataGridViewKey and fall
    ''' back to 0 when no row or column matches.
    ''' </summary>
    Private FirstRow, LastRow As Integer
    ''' <summary>
    ''' PrvCol and PrvRow start at 0 and PrvVal at Nothing until an edit with a non-blank value is
    ''' recorded in EditingControlShowing.
    ''' </summary>
    Private FirstCol, PrvCol, PrvRow As Integer
    ''' <summary>
    ''' OutFile starts as OutFile.csv in the application directory and then keeps the last name
    ''' chosen in the save dialog, which is offered again next time.
    ''' </summary>
    Private OutFile As String
    Private PrvVal As String
    ''' <summary>
    ''' JCal gives the era number and era-relative year written for CalendarColumn cells in the CSV.
    ''' </summary>
    Private JCal As Globalization.JapaneseCalendar

    ''' <summary>
    ''' With AutoGenerateColumns off, binding a data source adds no columns, so the host must add
    ''' them; rows keep fixed heights while columns size to displayed cells, ignoring headers.
    ''' </summary>
    Public Sub New()
        PD = New Printing.PrintDocument
        JCal = New Globalization.JapaneseCalendar

        Try
            OutFile = My.Application.Info.DirectoryPath + "\OutFile.csv"
            AutoGenerateColumns = False
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCellsExceptHeader
            AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

            PD.DocumentName = "DataGridView"
            AddHandler PD.PrintPage, AddressOf PD_PrintPage
        Catch ex As Exception
            Diagnostics.Debug.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Specify appropriate behavior of Tab key "

    ''' <summary>
    ''' Outside edit mode Enter and Right become a Tab step and Left and Backspace a Shift+Tab step;
    ''' in edit mode only Enter is redirected, so arrows and Backspace still work inside the text.
    ''' Other keys reach the base handler.
    ''' </summary>
    <UIPermission(SecurityAction.LinkDemand, Window:=UIPermissionWindow.AllWindows)> _
    Protected Overloads Overrides Function ProcessDialogKey( _
ByVal keyData As Keys) As Boolean
        Try
            If Not Me.IsCurrentCellInEditMode Then
                If (keyData And Keys.KeyCode) = Keys.Enter OrElse _
                   (keyData And Keys.KeyCode) = Keys.Right Then
                    Return Me.ProcessTabKey(keyData)
                ElseIf (keyData And Keys.KeyCode) = Keys.Left OrElse _
                       (keyData And Keys.KeyCode) = Keys.Back Then
                    Return MyBase.ProcessDialogKey(Keys.Shift Or Keys.Tab)
                End If
            Else
                If (keyData And Keys.KeyCode) = Keys.Enter Then
                    Return Me.ProcessTabKey(keyData)
                End If
            End If
        Catch ex As Exception
            Diagnostics.Debug.WriteLine(ex.ToString)
        End Try

        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Handles keys while the current cell is not a text cell, or is a text cell not being edited;
    ''' an edited text cell only has Enter turned into a Tab step.
    ''' </summary>
    <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overloads Overrides Function ProcessDataGridViewKey( _
ByVal e As KeyEventArgs) As Boolean
        Try
            If (TypeOf Me.CurrentCell Is DataGridViewTextBoxCell AndAlso _
               Not Me.IsCurrentCellInEditMode) OrElse _
               Not TypeOf Me.CurrentCell Is DataGridViewTextBoxCell Then
                FirstRow = 0
                For LoopCount As Integer = 0 To Rows.Count - 1
                    If Rows(LoopCount).Visible AndAlso Not Rows(LoopCount).Frozen Then
                        FirstRow = LoopCount
                        Exit For
                    End If
                Next
                ' Unlike FirstRow, LastRow does not skip frozen rows, so with rows 0 to 9 visible
                ' and row 0 frozen, FirstRow is 1 and LastRow is 9.
                LastRow = 0
                For LoopCount As Integer = Rows.Count - 1 To 0 Step -1
                    If Rows(LoopCount).Visible Then
                        LastRow = LoopCount
                        Exit For
                    End If
                Next
                FirstCol = 0
                For LoopCount As Integer = 0 To Columns.Count - 1
                    If Columns(LoopCount).Visible AndAlso Not Columns(LoopCount).Frozen Then
                        FirstCol = LoopCount
                        Exit For
                    End If
                Next
                Select Case e.KeyCode
                    ' Tab
                    Case Keys.Enter, Keys.Right
                        ' In FullRowSelect the forward keys move down a row and the back keys move
                        ' up a row, instead of across cells.
                        If SelectionMode = DataGridViewSelectionMode.FullRowSelect Then
                            Return ProcessDownKey(e.KeyCode)
                        Else
                            Return ProcessTabKey(e.KeyCode)
                        End If
                        ' Back Tab
                    Case Keys.Back, Keys.Left
                        If SelectionMode = DataGridViewSelectionMode.FullRowSelect Then
                            Return ProcessUpKey(e.KeyCode)
                        Else
                            Return ProcessTabKey(Keys.Shift Or Keys.Tab)
                        End If
                        ' UpArrow
                    Case Keys.Up
                        ' Up on FirstRow wraps to LastRow: with FirstRow 1 and LastRow 9, Up on
                        ' row 1 scrolls to row 9 and selects it. In modes other than CellSelect
                        ' and FullRowSelect the grid only scrolls, and the ordinary up key then
                        ' runs.
                        If CurrentRow.Index <= FirstRow Then
                            FirstDisplayedScrollingRowIndex = LastRow
                            If SelectionMode = DataGridViewSelectionMode.CellSelect Then
                                CurrentCell = Me(CurrentCell.ColumnIndex, LastRow)
                                Return True
                            ElseIf SelectionMode = DataGridViewSelectionMode.FullRowSelect Then
                                ' In FullRowSelect the target is the row's first visible
                                ' non-frozen column.
                                CurrentCell = Me(FirstCol, LastRow)
                                Return True
                            End If
                        End If
                        Return ProcessUpKey(e.KeyCode)
                        ' DownArrow
                    Case Keys.Down
                        ' Down on LastRow wraps the same way to FirstRow, e.g. from row 9 back to
                        ' row 1.
                        If CurrentRow.Index >= LastRow Then
                            FirstDisplayedScrollingRowIndex = FirstRow
                            If SelectionMode = DataGridViewSelectionMode.CellSelect Then
                                CurrentCell = Me(CurrentCell.ColumnIndex, FirstRow)
                                Return True
                            ElseIf SelectionMode = DataGridViewSelectionMode.FullRowSelect Then
                                CurrentCell = Me(FirstCol, FirstRow)
                                Return True
                            End If
                        End If
                        Return ProcessDownKey(e.KeyCode)
                End Select
            ElseIf TypeOf Me.CurrentCell Is DataGridViewTextBoxCell AndAlso _
                   Me.IsCurrentCellInEditMode AndAlso e.KeyCode = Keys.Enter Then
                Return ProcessTabKey(e.KeyCode)
            End If
        Catch ex As Exception
            Diagnostics.Debug.WriteLine(ex.ToString)
        End Try

        ' Keys outside the handled set, such as Home or Page Down, fall through to the base
        ' handling.
        Return MyBase.ProcessDataGridViewKey(e)
    End Function

    Private Sub BrariDex_EditingControlShowing( _
ByVal sender As Object, _
ByVal e As DataGridViewEditingControlShowingEventArgs) Handles Me.EditingControlShowing
        Dim Cell As DataGridViewCell

        Try
            ' Only text box editing controls are looked at, so edits in combo box or other editors
            ' leave the recorded value unchanged.
            If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
                Cell = CType(e.Control, DataGridViewTextBoxEditingControl).EditingControlDataGridView.CurrentCell
                ' Only a cell whose edit begins with a value is recorded; a blank or Nothing value
                ' leaves PrvVal, PrvCol and PrvRow as they were.
                If Trim(Cell.Value.ToString) <> "" Then
                    PrvVal = Cell.Value.ToString
                    PrvCol = Cell.ColumnIndex
                    PrvRow = Cell.RowIndex
                End If
            End If
        Catch ex As Exception
            Diagnostics.Debug.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Ctrl+P = print, Ctrl+O = Save as csv, Esc = Reset Cell Contents"

    ''' <summary>
    ''' Escape writes PrvVal back only when the current cell sits at PrvCol and PrvRow: an edit of
    ''' cell (2,5) that began as "abc" gets "abc" back, and any other cell is left alone.
    ''' </summary>
    Private Sub BrariDex_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Try
            If e.KeyCode = Keys.P AndAlso e.Control Then
                DGVP = New DataGridViewPrinter(Me, PD)
                PD.Print()
            ElseIf e.KeyCode = Keys.O AndAlso e.Control Then
                CSVOut()
            ElseIf e.KeyCode = Keys.Escape Then
                If Me.CurrentCell.ColumnIndex = PrvCol AndAlso Me.CurrentCell.RowIndex = PrvRow Then Me.CurrentCell.Value = PrvVal
            End If
        Catch ex As Exception
            Diagnostics.Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' HasMorePages takes DrawDataGridView's result, so the print document raises this event again
    ''' for each further page until it returns False.
    ''' </summary>
    Private Sub PD_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            e.HasMorePages = DGVP.DrawDataGridView(e.Graphics)
        Catch ex As Exception
            Diagnostics.Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A header line of column Names is written, then one line per row in Rows. Text and combo box
    ''' columns write their FormattedValue, check boxes an unquoted Boolean, and CalendarColumn
    ''' cells an era date. A text column and a check box column give a line such as "x",True.
    ''' </summary>
    Private Sub CSVOut()
        Dim OutStream As System.IO.StreamWriter
        Dim Line As String
        Dim DateGet As DateTime
        Dim sfd As New SaveFileDialog

        Try
            sfd.FileName = OutFile
            If sfd.ShowDialog() <> DialogResult.Cancel Then
                OutFile = sfd.FileName
                ' The file is overwritten, not appended, and is written in code page 932.
                OutStream = New System.IO.StreamWriter(OutFile, False, System.Text.Encoding.GetEncoding(932))
                Try
                    Line = Chr(34)
                    For loopC As Integer = 0 To Me.Columns.Count - 1
                        Line = Line & Me.Columns(loopC).Name & Chr(34) & "," & Chr(34)
                    Next loopC
                    ' Cuts the trailing ," as the data lines do, e.g. columns A and B give
                    ' "A","B"," and write "A","B".
                    Line = Line.Substring(0, Line.Length - 2)
                    OutStream.WriteLine(Line)
                    For loopR As Integer = 0 To Me.Rows.Count - 1
                        Line = Chr(34)
                        For loopC As Integer = 0 To Me.Columns.Count - 1
                            If TypeOf Me.Columns(loopC) Is DataGridViewTextBoxColumn OrElse TypeOf Me.Columns(loopC) Is DataGridViewComboBoxColumn Then
                                Line = Line & CStr(Me.Rows(loopR).Cells(loopC).FormattedValue) & Chr(34) & "," & Chr(34)
                            ElseIf TypeOf Me.Columns(loopC) Is DataGridViewCheckBoxColumn Then
                                ' The opening quote is cut off so the Boolean is written unquoted,
                                ' e.g. "x",True," and the next field's quote follows. DBNull is False.
                                Line = Line.Substring(0, Line.Length - 1) & (Not IsDBNull(Me.Rows(loopR).Cells(loopC).Value) AndAlso CBool(Me.Rows(loopR).Cells(loopC).Value)).ToString & "," & Chr(34)
                            ElseIf TypeOf Me.Columns(loopC) Is CalendarColumn Then
                                ' DBNull becomes Nothing, the DateTime minimum, so the test below
                                ' writes it as an empty field.
                                DateGet = If(IsDBNull(Me.Rows(loopR).Cells(loopC).Value), Nothing, CDate(Me.Rows(loopR).Cells(loopC).Value))
                                ' A cell holding 1900/1/1, Nothing or DBNull is written as an empty
                                ' quoted field rather than as an era date.
                                If DateGet <> DateValue("1900/1/1") AndAlso DateGet <> Nothing Then
                                    ' Eras 1 to 5 get their own mark, as in CalendarCell.Paint; any
                                    ' other era number gets none.
                                    Select Case JCal.GetEra(DateGet)
                                        Case 1
                                            Line = Line & "明"
                                        Case 2
                                            Line = Line & "大"
                                        Case 3
                                            Line = Line & "昭"
                                        Case 4
                                            Line = Line & "平"
                                        Case 5
                                            Line = Line & "令"
                                    End Select
                                    ' The slash in "/MM/dd" is the current culture's date
                                    ' separator. A date in era 4, era year 31, April 30 gives
                                    ' 平31/04/30 under a slash separator.
                                    Line = Line & JCal.GetYear(DateGet).ToString & DateGet.ToString("/MM/dd") & Chr(34) & "," & Chr(34)
                                Else
                                    Line = Line & Chr(34) & "," & Chr(34)
                                End If
                            Else
                                ' Any other column type gets an empty quoted field, so each line
                                ' keeps one field per header column.
                                Line = Line & Chr(34) & "," & Chr(34)
                            End If
                        Next loopC
                        ' Cuts the trailing ," left after the last field, keeping that field's
                        ' closing quote.
                        Line = Line.Substring(0, Line.Length - 2)
                        OutStream.WriteLine(Line)
                    Next loopR
                Finally
                    ' The writer is disposed even when a row throws, so the file is closed and the
                    ' lines already written stay in it.
                    If OutStream IsNot Nothing Then
                        OutStream.Dispose()
                    End If
                End Try
            End If
        Catch ex As Exception
            Diagnostics.Debug.WriteLine(ex.ToString)
            ' The user is told when the file can't be written, e.g. while another program holds it.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#End Region

#Region " Row Header → Row Index "

    ''' <summary>
    ''' The number is drawn after the row is painted, on top of the header cell, and is
    ''' right-aligned and vertically centred in the header's font and colour. Row index 0 shows 1.
    ''' The bounds are widened on each side by the row style's left and top padding.
    ''' </summary>
    Private Sub Me_RowPostPaint(ByVal sender As Object, _
ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles Me.RowPostPaint
        If Me.RowHeadersVisible Then
            Dim strRowNumber As String = (e.RowIndex + 1).ToString()
            Dim HeaderBounds As Rectangle = New Rectangle(e.RowBounds.Left, e.RowBounds.Top, Me.RowHeadersWidth, e.RowBounds.Height)
            HeaderBounds.Inflate(e.InheritedRowStyle.Padding.Left, e.InheritedRowStyle.Padding.Top)
            TextRenderer.DrawText(e.Graphics, _
                                  strRowNumber, _
                                  Me.Rows(e.RowIndex).HeaderCell.InheritedStyle.Font, _
                                  HeaderBounds, _
                                  Me.Rows(e.RowIndex).HeaderCell.InheritedStyle.ForeColor, _
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Right)
        End If
    End Sub

#End Region

End Class
