''' <summary>
''' Example host: a form with a BrariDex grid and an ElteMex under it, as a user's program would
''' build them.
''' </summary>
Module Program

    Sub Main()
        Application.Run(New ExampleForm)
    End Sub

End Module

Public Class ExampleForm
    Inherits Form

    Private ReadOnly Grid As New BrariDex.BrariDex
    Private ReadOnly DateBox As New BrariDex.ElteMex
    Private ReadOnly DateLabel As New Label

    Public Sub New()
        Text = "BrariDex"
        Size = New Size(640, 320)

        Dim Kind As New DataGridViewComboBoxColumn With {.Name = "Kind"}
        Kind.Items.AddRange("A", "B", "C")
        ' Mono throws when a column is added in DisplayedCellsExceptHeader mode.
        Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Grid.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = "Check"})
        Grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "Name"})
        Grid.Columns.Add(Kind)
        Grid.Columns.Add(New BrariDex.CalendarColumn With {.Name = "Date"})
        ' Back to DisplayedCellsExceptHeader once all four columns are in, so column widths fit
        ' the displayed cell contents and ignore the header text.
        Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCellsExceptHeader
        ' Values go in column order: check state, name, a Kind item that has to be one of A, B or
        ' C, and a Date for the calendar column.
        Grid.Rows.Add(True, "Alpha", "A", #3/5/2024#)
        Grid.Rows.Add(False, "Beta", "B", #3/5/1994#)
        Grid.Rows.Add(True, "Gamma", "C", #12/25/1926#)
        Grid.SelectionMode = DataGridViewSelectionMode.CellSelect
        Grid.Dock = DockStyle.Fill

        Dim Bottom As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
        DateLabel.AutoSize = True
        ' The label stays empty until DateBox first raises ValueChanged. After that it shows each
        ' new Value as year/month/day.
        AddHandler DateBox.ValueChanged, Sub() DateLabel.Text = DateBox.Value.ToString("yyyy/MM/dd")
        Bottom.Controls.Add(DateBox)
        Bottom.Controls.Add(DateLabel)

        ' The grid is added before the bottom panel because WinForms docks the last-added control
        ' first. The panel takes its 32-pixel strip, and the Fill grid gets only the space left
        ' above it.
        Controls.Add(Grid)
        Controls.Add(Bottom)
    End Sub

End Class
