''' <summary>
''' Tests BrariDex key movement, Escape restoring an edited cell, and row-header numbers, each on a
''' grid shown by TestGrid.Make. TextGrid builds 3 rows by 2 columns with no new row, so every wrap
''' lands on an exact address (Point is column, row).
''' </summary>
Public Class GridTests

    Private Shared Function TextGrid() As TestGrid
        Dim Grid = TestGrid.Make(New DataGridViewTextBoxColumn With {.Name = "A"}, _
                                 New DataGridViewTextBoxColumn With {.Name = "B"})
        Grid.AllowUserToAddRows = False
        Grid.Rows.Add("a1", "b1")
        Grid.Rows.Add("a2", "b2")
        Grid.Rows.Add("a3", "b3")
        Return Grid
    End Function

    <Fact>
    Public Sub KeysMoveLikeTabAndWrap()
        Dim Grid = TextGrid()
        Grid.SelectionMode = DataGridViewSelectionMode.CellSelect
        Grid.CurrentCell = Grid(1, 0)
        ' From column 1 of row 0, Enter goes to column 0 of the next row, as Tab would.
        Grid.DialogKey(Keys.Enter)
        Assert.Equal(New Point(0, 1), Grid.CurrentCellAddress)
        Grid.GridKey(Keys.Right)
        Assert.Equal(New Point(1, 1), Grid.CurrentCellAddress)
        Grid.GridKey(Keys.Left)
        Assert.Equal(New Point(0, 1), Grid.CurrentCellAddress)
        ' Back steps back across the row boundary to the last column of row 0.
        Grid.DialogKey(Keys.Back)
        Assert.Equal(New Point(1, 0), Grid.CurrentCellAddress)
        ' Up from the first row wraps to the last row, and Down from the last row wraps to the
        ' first, keeping the column.
        Grid.GridKey(Keys.Up)
        Assert.Equal(New Point(1, 2), Grid.CurrentCellAddress)
        Grid.GridKey(Keys.Down)
        Assert.Equal(New Point(1, 0), Grid.CurrentCellAddress)
        ' While a text cell is edited, Enter still moves as Tab.
        Grid.BeginEdit(True)
        Grid.GridKey(Keys.Enter)
        Assert.Equal(New Point(0, 1), Grid.CurrentCellAddress)
        Grid.EndEdit()
        Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' With whole rows selected, Enter moves down from row 1 to row 2 instead of across.
        Grid.GridKey(Keys.Enter)
        Assert.Equal(2, Grid.CurrentCellAddress.Y)
        Grid.GridKey(Keys.Down)
        ' Down from the last row wraps to row 0, column 0.
        Assert.Equal(New Point(0, 0), Grid.CurrentCellAddress)
        Grid.Close()
    End Sub

    <Fact>
    Public Sub EscRestoresTheEditedCell()
        Dim Grid = TextGrid()
        Grid.CurrentCell = Grid(0, 1)
        Grid.BeginEdit(True)
        Grid.EditingControl.Text = "changed"
        Grid.EndEdit()
        Assert.Equal("changed", Grid(0, 1).Value)
        ' Escape on key-up restores the value the cell held before its last edit, even though that
        ' edit was already committed.
        Grid.KeyUpWith(Keys.Escape)
        Assert.Equal("a2", Grid(0, 1).Value)
        ' After the current cell moves, Escape leaves both the new cell and the earlier edited
        ' cell as they are.
        Grid(0, 1).Value = "changed"
        Grid.CurrentCell = Grid(1, 2)
        Grid.KeyUpWith(Keys.Escape)
        Assert.Equal("b3", Grid(1, 2).Value)
        Assert.Equal("changed", Grid(0, 1).Value)
        ' An edit that begins on a blank cell leaves it blank on Esc.
        Grid(1, 2).Value = ""
        Grid.BeginEdit(True)
        Grid.EndEdit()
        Grid.KeyUpWith(Keys.Escape)
        Assert.Equal("", Grid(1, 2).Value)
        Grid.Close()
    End Sub

    <Fact>
    Public Sub RowHeadersShowRowNumbers()
        Dim Grid = TestGrid.Make(New DataGridViewTextBoxColumn With {.Name = "A"})
        ' Three rows plus the new row make four row headers.
        Grid.Rows.Add(3)
        ' With no current cell, no header carries the current-row glyph, so each header's right
        ' half holds only its number.
        Grid.CurrentCell = Nothing
        ' The right half of each row header, where the number is drawn.
        Dim Numbers = Function() Enumerable.Range(0, Grid.Rows.Count).Select(Function(R)
                          Dim Row = Grid.GetRowDisplayRectangle(R, False)
                          Return TestGrid.Ink(Grid.Shot(), New Rectangle(Grid.RowHeadersWidth \ 2, Row.Top + 2, Grid.RowHeadersWidth \ 2 - 2, Row.Height - 4))
                      End Function).ToList()
        Dim Shown = Numbers()
        Assert.DoesNotContain("", Shown)
        ' Four different drawings means each row shows its own number.
        Assert.Equal(4, Shown.Distinct().Count())
        Grid.RowHeadersVisible = False
        Assert.All(Numbers(), Sub(Drawn) Assert.Equal("", Drawn))
        Grid.Close()
    End Sub

End Class
