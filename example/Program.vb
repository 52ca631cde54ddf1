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
        grid.AddItem("Apples" & vbTab & "12" & vbTab & "2026-01-05")
        grid.AddItem("Pears" & vbTab & "7" & vbTab & "2026-02-11")
        grid.AddItem("Plums" & vbTab & "30" & vbTab & "2026-03-20")
        grid.Cell(1, 1).Value = "Cherries"

        Application.Run(form)
    End Sub

End Module
