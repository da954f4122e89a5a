''' <summary>
''' Checks that a CalendarColumn cell passes its date to a CalendarEditingControl, stores the edited
''' date on EndEdit and keeps it when Escape cancels. It also checks that dates are drawn as era
''' text and that 1900-01-01 draws nothing. For the drawing check, the expected text is rendered on
''' a blank cell-sized bitmap, and both pictures are read through TestGrid.Ink, which crops to the
''' dark pixels, so only the text's shape has to match and not its exact position.
''' </summary>
Public Class CalendarTests

    ''' <summary>
    ''' Text drawn as CalendarCell.Paint draws it, cut by TestGrid.Ink.
    ''' </summary>
    Private Shared Function Expected(ByVal Text As String, ByVal Cell As Rectangle, ByVal Font As Font) As String
        Using Picture As New Bitmap(Cell.Width, Cell.Height), G As Graphics = Graphics.FromImage(Picture)
            G.Clear(Color.White)
            TextRenderer.DrawText(G, Text, Font, New Rectangle(2, 2, Cell.Width - 5, Cell.Height - 5), Color.Black, _
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            Return TestGrid.Ink(Picture, New Rectangle(0, 0, Cell.Width, Cell.Height))
        End Using
    End Function

    <Fact>
    Public Sub DateCellsEditAndDrawInEras()
        Dim Grid = TestGrid.Make(New BrariDex.CalendarColumn With {.Name = "Date", .Width = 120}, _
                                 New DataGridViewTextBoxColumn With {.Name = "Note"})
        Grid.Rows.Add(#3/5/1994#, "")
        Grid.Rows.Add(#1/1/1900#, "")
        Grid.CurrentCell = Grid(0, 0)
        Assert.True(Grid.BeginEdit(True))
        Dim Editor = Assert.IsType(Of BrariDex.CalendarEditingControl)(Grid.EditingControl)
        Assert.Equal(#3/5/1994#, Editor.Value)
        Editor.Value = #12/25/2024#
        Grid.EndEdit()
        Assert.Equal(#12/25/2024#, Grid(0, 0).Value)
        ' Esc cancels an edit: the cell keeps its value.
        Grid.BeginEdit(True)
        CType(Grid.EditingControl, BrariDex.CalendarEditingControl).Value = #1/2/2020#
        Grid.DialogKey(Keys.Escape)
        Assert.Equal(#12/25/2024#, Grid(0, 0).Value)
        ' The new row's date cell starts at today's date.
        Assert.Equal(Today, CDate(Grid(0, Grid.NewRowIndex).Value).Date)

        ' Moving the current cell to row 1 and clearing the selection leaves the first date cell
        ' unhighlighted, so only its text counts as ink.
        Grid.CurrentCell = Grid(1, 1)
        Grid.ClearSelection()
        Dim Picture = Grid.Shot()
        Dim Cell = Grid.GetCellDisplayRectangle(0, 0, False)
        Dim Drawn = TestGrid.Ink(Picture, Rectangle.Inflate(Cell, -2, -2))
        ' 12/25/2024 is Reiwa year 6, drawn with a two-digit year.
        Assert.Equal(Expected("令06/12/25", Cell, Grid.Font), Drawn)
        ' Row 1 holds 1900-01-01, which is drawn as an empty cell.
        Assert.Equal("", TestGrid.Ink(Picture, Rectangle.Inflate(Grid.GetCellDisplayRectangle(0, 1, False), -2, -2)))
        Grid.Close()
    End Sub

End Class
