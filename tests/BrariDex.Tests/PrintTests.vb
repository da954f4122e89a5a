''' <summary>
''' Checks that DataGridViewPrinter prints a BrariDex, both through Ctrl+P and by drawing pages onto
''' bitmaps of the default paper size. Pages are read by counting dark horizontal lines down one
''' pixel column and by looking for ink inside a cell's box. The test numbers imply margins of 30
''' and a scale of 2. DrawDataGridView returns True while rows remain for another page and False on
''' the last page.
''' </summary>
Public Class PrintTests

    <Fact>
    Public Sub CtrlPPrintsToThePrinter()
        Dim Folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        ' This test passes only where the default printer writes a new PDF into the profile's PDF
        ' folder within 60 seconds. Files already in that folder are counted first.
        Dim Before As Integer = If(IO.Directory.Exists(Folder), IO.Directory.GetFiles(Folder, "*.pdf").Length, 0)
        Dim Grid = TestGrid.Make(New DataGridViewTextBoxColumn With {.Name = "Name"}, _
                                 New BrariDex.CalendarColumn With {.Name = "Date"})
        Grid.Rows.Add("Alpha", #3/5/2024#)
        Grid.KeyUpWith(Keys.Control Or Keys.P)
        Grid.Close()
        Dim Waited = Stopwatch.StartNew()
        While Waited.Elapsed.TotalSeconds < 60 AndAlso _
              Not (IO.Directory.Exists(Folder) AndAlso IO.Directory.GetFiles(Folder, "*.pdf").Length > Before)
            Threading.Thread.Sleep(500)
        End While
        Assert.True(IO.Directory.GetFiles(Folder, "*.pdf").Length > Before, "no new PDF in " & Folder)
    End Sub

    ''' <summary>
    ''' How many horizontal lines cross the page at X.
    ''' </summary>
    Private Shared Function Lines(ByVal Page As Bitmap, ByVal X As Integer) As Integer
        Dim Count As Integer = 0
        For Y As Integer = 1 To Page.Height - 1
            ' A dark pixel under a light one marks a line's top edge, so each line counts once
            ' however thick it is.
            If Page.GetPixel(X, Y).R < 128 AndAlso Page.GetPixel(X, Y - 1).R >= 128 Then Count += 1
        Next
        Return Count
    End Function

    <Fact>
    Public Sub RowsGoOnTheNextPageUnderAFilledHeader()
        Dim Grid = TestGrid.Make(New DataGridViewTextBoxColumn With {.Name = "Number"})
        Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Grid.Columns(0).Width = 200
        Grid.AllowUserToAddRows = False
        For N As Integer = 1 To 40
            Grid.Rows.Add("r" & N)
        Next
        Dim Doc As New Printing.PrintDocument
        Dim Printer As New BrariDex.DataGridViewPrinter(Grid, Doc)
        Dim Paper = Doc.DefaultPageSettings.PaperSize
        ' Margins of 30 and a scale of 2: the column is 400 wide on paper.
        Dim Header As New Rectangle(33, 33, 394, CInt(Grid.ColumnHeadersHeight * 2) - 6)
        Using Page As New Bitmap(Paper.Width, Paper.Height), G As Graphics = Graphics.FromImage(Page)
            G.Clear(Color.White)
            Assert.True(Printer.DrawDataGridView(G))
            Assert.NotEqual("", TestGrid.Ink(Page, Header))
            ' An X of 425 lies inside the 30-to-430 column and to the right of the short row text.
            Dim First As Integer = Lines(Page, 425)
            G.Clear(Color.White)
            Assert.False(Printer.DrawDataGridView(G))
            ' Each page: the header's top line, then one line above and below every row.
            Assert.Equal(40 + 4, First + Lines(Page, 425))
            Assert.True(First > 2)
        End Using
        Grid.Close()
    End Sub

    <Fact>
    Public Sub NullChecksAndTextButtonsPrint()
        Dim Grid = TestGrid.Make(New DataGridViewCheckBoxColumn With {.Name = "Check"}, _
                                 New DataGridViewButtonColumn With {.Name = "Go"})
        Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Grid.Columns(0).Width = 100
        Grid.Columns(1).Width = 100
        Grid.AllowUserToAddRows = False
        Grid.Rows.Add(DBNull.Value, "Go")
        Grid.Rows.Add(True, "Go")
        Dim Doc As New Printing.PrintDocument
        Dim Printer As New BrariDex.DataGridViewPrinter(Grid, Doc)
        Dim Paper = Doc.DefaultPageSettings.PaperSize
        Using Page As New Bitmap(Paper.Width, Paper.Height), G As Graphics = Graphics.FromImage(Page)
            G.Clear(Color.White)
            ' Both rows fit on one page, so the first call is already the last.
            Assert.False(Printer.DrawDataGridView(G))
            ' At a scale of 2 the check column spans 30 to 230: both rows are printed under the header.
            Assert.Equal(2 + 2, Lines(Page, 225))
            Dim Row = CInt(Grid.Rows(0).Height * 2)
            ' The box starts 5 pixels into the button column at 230 and 3 pixels below the header,
            ' and covers the first row's button less a 3-pixel border, where its Go text is drawn.
            Dim Button As New Rectangle(235, 30 + CInt(Grid.ColumnHeadersHeight * 2) + 3, 190, Row - 6)
            Assert.NotEqual("", TestGrid.Ink(Page, Button))
        End Using
        Grid.Close()
    End Sub

End Class
