''' <summary>
''' A form with the grid on it, filled through the grid's public members.
''' </summary>
Module Program

    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Dim form As New Form()
        form.Text = "RenteTia example"
        form.ClientSize = New Size(480, 300)

        Dim grid As New RenteTia.grdView()
        grid.Dock = DockStyle.Fill
        form.Controls.Add(grid)

        For col As Integer = 0 To 2
            grid.AddCol()
        Next
        grid.Cell(0, 1).Value = "Fruit"
        grid.Cell(0, 2).Value = "Count"
        grid.Cell(0, 3).Value = "Picked"
        ' A new grid has empty rows; these go in at the top, below the header row.
        grid.AddItem("1" & vbTab & "Apples" & vbTab & "12" & vbTab & "2026-01-05", 1)
        grid.AddItem("2" & vbTab & "Pears" & vbTab & "7" & vbTab & "2026-02-11", 2)
        grid.AddItem("3" & vbTab & "Plums" & vbTab & "30" & vbTab & "2026-03-20", 3)
        grid.Cell(4, 1).Value = "Cherries"

        Application.Run(form)
    End Sub

End Module
