Public Class CsvTests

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
        Grid.Rows.Add(True, "Gamma", "A", #12/25/1926#)
        Grid.Rows.Add(False, "Delta", "B", #1/1/1900#)
        ' The dialog opens on OutFile.csv beside the library.
        Dim Saved As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(BrariDex.BrariDex).Assembly.Location), "OutFile.csv")
        IO.File.Delete(Saved)
        ' Under Mono the SaveFileDialog is an open form whose AcceptButton saves.
        Dim Accept As New Timer With {.Interval = 300}
        AddHandler Accept.Tick, Sub()
                                    For Each Open As Form In Application.OpenForms
                                        If Open.AcceptButton IsNot Nothing Then
                                            Accept.Stop()
                                            Open.AcceptButton.PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        Accept.Start()
        Grid.KeyUpWith(Keys.Control Or Keys.O)
        Accept.Dispose()
        Grid.Close()
        Assert.Equal({"""Check"",""Name"",""Kind"",""Date"",", _
                      "True,""Alpha"",""A"",""令6/03/05""", _
                      "False,""Beta"",""B"",""平6/03/05""", _
                      "True,""Gamma"",""A"",""昭1/12/25""", _
                      "False,""Delta"",""B"","""""}, IO.File.ReadAllLines(Saved, Text.Encoding.GetEncoding(932)))
    End Sub

End Class
