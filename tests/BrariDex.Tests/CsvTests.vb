Public Class CsvTests

    Private Shared ReadOnly Saved As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(BrariDex.BrariDex).Assembly.Location), "OutFile.csv")

    ''' <summary>
    ''' Presses Ctrl+O and answers each form that opens with its AcceptButton (under Mono the
    ''' SaveFileDialog and message boxes are open forms); returns those forms in order.
    ''' </summary>
    Private Shared Function Export(ByVal Grid As TestGrid) As List(Of Form)
        Dim Seen As New List(Of Form)
        Dim Host As Form = Grid.FindForm()
        Dim Accept As New Timer With {.Interval = 300}
        AddHandler Accept.Tick, Sub()
                                    Dim Open As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                    If Open Is Host OrElse Seen.Contains(Open) Then Exit Sub
                                    Seen.Add(Open)
                                    ' Clicked from the message loop, so a box it opens still gets ticks.
                                    Host.BeginInvoke(Sub() Open.AcceptButton.PerformClick())
                                End Sub
        Accept.Start()
        Grid.KeyUpWith(Keys.Control Or Keys.O)
        Accept.Dispose()
        Grid.Close()
        Return Seen
    End Function

    <Fact>
    Public Sub CtrlOWritesEraDatesInShiftJis()
        Dim Kind As New DataGridViewComboBoxColumn With {.Name = "Kind"}
        Kind.Items.AddRange("A", "B")
        Dim Grid = TestGrid.Make(New DataGridViewCheckBoxColumn With {.Name = "Check"}, _
                                 New DataGridViewTextBoxColumn With {.Name = "Name"}, Kind, _
                                 New BrariDex.CalendarColumn With {.Name = "Date"})
        Grid.AllowUserToAddRows = False
        Grid.Rows.Add(True, "Alpha", "A", #3/5/2024#)
        Grid.Rows.Add(False, "Beta", "B", #3/5/1994#)
        ' Empty cells: a null check box and a date never set.
        Grid.Rows.Add(DBNull.Value, "Empty", "A", Nothing)
        Grid.Rows.Add(True, "Gamma", "A", #12/25/1926#)
        Grid.Rows.Add(False, "Delta", "B", #1/1/1900#)
        ' The dialog opens on OutFile.csv beside the library.
        IO.File.Delete(Saved)
        Export(Grid)
        Assert.Equal({"""Check"",""Name"",""Kind"",""Date""", _
                      "True,""Alpha"",""A"",""令6/03/05""", _
                      "False,""Beta"",""B"",""平6/03/05""", _
                      "False,""Empty"",""A"",""""", _
                      "True,""Gamma"",""A"",""昭1/12/25""", _
                      "False,""Delta"",""B"","""""}, IO.File.ReadAllLines(Saved, Text.Encoding.GetEncoding(932)))
    End Sub

    <Fact>
    Public Sub ALockedFileIsReported()
        Dim Grid = TestGrid.Make(New DataGridViewTextBoxColumn With {.Name = "Name"})
        Grid.Rows.Add("Alpha")
        Dim Seen As List(Of Form)
        Using Lock As New IO.FileStream(Saved, IO.FileMode.Create, IO.FileAccess.ReadWrite, IO.FileShare.None)
            Seen = Export(Grid)
        End Using
        ' The save dialog, Mono's overwrite prompt ("Save"), then a message box with no caption.
        Assert.Equal(3, Seen.Count)
        Assert.Equal("MessageBoxForm", Seen(2).GetType().Name)
        Assert.Equal("", Seen(2).Text)
    End Sub

End Class
