''' <summary>
''' Drives an ElteMex through its digit box, its protected key handler and its context menu, then
''' checks Value and the ValueChanged count. Six digits are read as era year, month and day, clamped
''' to the current era's span and echoed back; 1900-01-01 is the cleared date.
''' </summary>
Public Class ElteMexTests

    ''' <summary>
    ''' Reaches the control's protected key handling, as a grid cell's key reaches it.
    ''' </summary>
    Private Class KeyedElteMex
        Inherits BrariDex.ElteMex
        Public Sub Press(ByVal Key As Keys)
            OnKeyDown(New KeyEventArgs(Key))
        End Sub
    End Class

    Private Changes As Integer

    ''' <summary>
    ''' Changes is reset after the start date is set, so each call (several per test) counts only
    ''' what follows.
    ''' </summary>
    Private Function Make(ByVal Start As Date) As KeyedElteMex
        Dim Box As New KeyedElteMex
        Box.Value = Start
        AddHandler Box.ValueChanged, Sub() Changes += 1
        Changes = 0
        Return Box
    End Function

    <Fact>
    Public Sub TypedDigitsSetTheDate()
        Dim Box = Make(#3/5/2024#)
        ' Under Reiwa, 01/01/01 falls before the era's first day, 2019-05-01. The date is clamped
        ' to that day and the box rewrites itself as 010501.
        Box._TB_Dt.Text = "010101"
        Assert.Equal(#5/1/2019#, Box.Value)
        Assert.Equal("010501", Box._TB_Dt.Text)
        Assert.True(Changes > 0)
    End Sub

    <Fact>
    Public Sub EntryIsClampedToTheEra()
        Dim Box = Make(#1/1/1890#)
        ' Meiji 46 lies past Meiji's last day, 1912-07-29. Taisho 1, March 1 lies before Taisho's
        ' first day, 1912-07-30. Showa 64, December 31 lies past 1989-01-07, which the box then
        ' shows as 640107.
        Box._TB_Dt.Text = "461201"
        Assert.Equal(#7/29/1912#, Box.Value)
        Box = Make(#1/1/1920#)
        Box._TB_Dt.Text = "010301"
        Assert.Equal(#7/30/1912#, Box.Value)
        Box = Make(#1/1/1950#)
        Box._TB_Dt.Text = "641231"
        Assert.Equal(#1/7/1989#, Box.Value)
        Assert.Equal("640107", Box._TB_Dt.Text)
    End Sub

    <Fact>
    Public Sub ImpossibleDayKeepsAndZerosClear()
        Dim Box = Make(#3/5/1994#)
        ' February 30 does not exist, so Value stays and no ValueChanged is raised.
        Box._TB_Dt.Text = "060230"
        Assert.Equal(#3/5/1994#, Box.Value)
        Assert.Equal(0, Changes)
        Box._TB_Dt.Text = "000000"
        Assert.Equal(#1/1/1900#, Box.Value)
        Assert.Equal("", Box._L_Gen.Text)
        Assert.Equal(1, Changes)
    End Sub

    <Fact>
    Public Sub EraKeyPicksTheEra()
        Dim Box = Make(#3/5/2024#)
        ' H picks Heisei, so the shown 060305 becomes Heisei 6, March 5, which is 1994.
        Box.Press(Keys.H)
        ' The shown digits are read under the new era at once.
        Assert.Equal(#3/5/1994#, Box.Value)
        Assert.True(Changes > 0)
        Box._TB_Dt.Text = "070101"
        Assert.Equal(#1/1/1995#, Box.Value)
    End Sub

    <Fact>
    Public Sub ContextMenuSetsDates()
        Dim Box = Make(#3/5/1994#)
        Box._MI_Today.PerformClick()
        Assert.Equal(Today, Box.Value)
        Box._MI_Yesterday.PerformClick()
        Assert.Equal(Today.AddDays(-1), Box.Value)
        Box._MI_Tommorrow.PerformClick()
        Assert.Equal(Today.AddDays(1), Box.Value)
        Box._MI_MonthAfter.PerformClick()
        Assert.Equal(Today.AddMonths(1), Box.Value)
        Box._MI_Null.PerformClick()
        Assert.Equal(#1/1/1900#, Box.Value)
    End Sub

End Class
