' WinForms under Mono is not thread-safe: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A BrariDex shown on a form, with its protected key handling reachable from the tests.
''' </summary>
Public Class TestGrid
    Inherits BrariDex.BrariDex

    Public Shared Function Make(ParamArray Cols() As DataGridViewColumn) As TestGrid
        Dim Grid As New TestGrid
        ' Mono throws when a column is added in DisplayedCellsExceptHeader mode.
        Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Grid.Columns.AddRange(Cols)
        Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCellsExceptHeader
        Dim Host As New Form With {.Size = New Size(600, 400)}
        Host.Controls.Add(Grid)
        Grid.Dock = DockStyle.Fill
        Host.Show()
        Return Grid
    End Function

    Public Function DialogKey(ByVal Key As Keys) As Boolean
        Return ProcessDialogKey(Key)
    End Function

    Public Function GridKey(ByVal Key As Keys) As Boolean
        Return ProcessDataGridViewKey(New KeyEventArgs(Key))
    End Function

    Public Sub KeyUpWith(ByVal Key As Keys)
        OnKeyUp(New KeyEventArgs(Key))
    End Sub

    Public Function Shot() As Bitmap
        Dim Picture As New Bitmap(Width, Height)
        DrawToBitmap(Picture, New Rectangle(0, 0, Width, Height))
        Return Picture
    End Function

    ''' <summary>
    ''' The dark pixels inside Area, cut to their bounding box, one text line a pixel row.
    ''' </summary>
    Public Shared Function Ink(ByVal Picture As Bitmap, ByVal Area As Rectangle) As String
        Dim Rows As New List(Of String)
        For Y As Integer = Area.Top To Area.Bottom - 1
            Dim Row As String = ""
            For X As Integer = Area.Left To Area.Right - 1
                Dim C As Color = Picture.GetPixel(X, Y)
                Row &= If(CInt(C.R) + C.G + C.B < 384, "#", ".")
            Next
            If Row.Contains("#") OrElse Rows.Count > 0 Then Rows.Add(Row)
        Next
        While Rows.Count > 0 AndAlso Not Rows(Rows.Count - 1).Contains("#")
            Rows.RemoveAt(Rows.Count - 1)
        End While
        If Rows.Count = 0 Then Return ""
        Dim First As Integer = Rows.Where(Function(R) R.Contains("#")).Min(Function(R) R.IndexOf("#"))
        Dim Last As Integer = Rows.Max(Function(R) R.LastIndexOf("#"))
        Return String.Join(vbLf, Rows.Select(Function(R) R.Substring(First, Last - First + 1)))
    End Function

    Public Sub Close()
        FindForm().Dispose()
    End Sub

End Class
