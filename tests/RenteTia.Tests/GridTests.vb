Imports System.Reflection

''' <summary>
''' The grid on a form: cell values through Cell(row, col), the paint that draws them, and the
''' layout rules the paint and the mouse rest on.
''' </summary>
Public Class GridTests

    Private Shared Function ShowGrid(ByVal form As Form) As grdView
        Dim grid As New grdView()
        grid.Dock = DockStyle.Fill
        form.ClientSize = New Size(400, 300)
        form.Controls.Add(grid)
        form.Show()
        Application.DoEvents()
        Return grid
    End Function

    ''' <summary>Dark pixels, as text leaves them, inside one cell of the painted grid.</summary>
    Private Shared Function InkIn(ByVal grid As grdView, ByVal row As Integer, ByVal col As Integer) As Integer
        Dim cell As RectangleF = CType(Invoke(grid, "GetCellBounds", row, col), RectangleF)
        Dim ink As Integer
        Using bmp As New Bitmap(grid.Width, grid.Height)
            grid.DrawToBitmap(bmp, New Rectangle(0, 0, grid.Width, grid.Height))
            For x As Integer = CInt(cell.Left) + 2 To CInt(cell.Right) - 3
                For y As Integer = CInt(cell.Top) + 2 To CInt(cell.Bottom) - 3
                    If bmp.GetPixel(x, y).GetBrightness() < 0.4 Then ink += 1
                Next
            Next
        End Using
        Return ink
    End Function

    <Fact>
    Public Sub CellValueReadsBackAndIsPainted()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Assert.Equal(0, InkIn(grid, 1, 1))

            grid.Cell(1, 1).Value = "Cherries"
            grid.Refresh()
            Assert.Equal("Cherries", grid.Cell(1, 1).Value)
            Assert.True(InkIn(grid, 1, 1) > 0)
        End Using
    End Sub

    <Fact>
    Public Sub PointsMapToRowsAndColumnsInTheScrolledLayout()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim cell As RectangleF = CType(Invoke(grid, "GetCellBounds", 2, 3), RectangleF)
            Assert.Equal(2, Invoke(grid, "GetRowAt", CInt(cell.Top) + 1))
            Assert.Equal(3, Invoke(grid, "GetColumnAt", CInt(cell.Left) + 1))
            ' The last pixel of a cell still belongs to it, the next one to its neighbour.
            Assert.Equal(2, Invoke(grid, "GetRowAt", CInt(cell.Bottom) - 1))
            Assert.Equal(3, Invoke(grid, "GetRowAt", CInt(cell.Bottom)))
            ' Outside the grid there is no row.
            Assert.True(CInt(Invoke(grid, "GetRowAt", grid.Height + 5)) < 0)
        End Using
    End Sub

    <Fact>
    Public Sub VisibleRangeFollowsTheGridsSize()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim lastRow As Integer = CInt(Invoke(grid, "GetLastVisibleRow"))
            Dim lastCol As Integer = CInt(Invoke(grid, "GetLastVisibleColumn"))
            ' The last visible row is the one that reaches the bottom edge.
            Dim bottom As RectangleF = CType(Invoke(grid, "GetCellBounds", lastRow, 1), RectangleF)
            Assert.True(bottom.Bottom >= grid.ClientSize.Height - SystemInformation.HorizontalScrollBarHeight - 2)

            form.ClientSize = New Size(800, 600)
            Application.DoEvents()
            Assert.True(CInt(Invoke(grid, "GetLastVisibleRow")) > lastRow)
            Assert.True(CInt(Invoke(grid, "GetLastVisibleColumn")) > lastCol)
        End Using
    End Sub

    <Fact>
    Public Sub MergingOverAMergedBlockWidensToCoverIt()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            grid.MergeCells(1, 1, 2, 2)
            grid.MergeCells(2, 2, 3, 3)
            Dim one As RectangleF = CType(Invoke(grid, "GetCellBounds", 1, 1), RectangleF)
            Dim corner As RectangleF = CType(Invoke(grid, "GetCellBounds", 3, 3), RectangleF)
            Assert.Equal(one, corner)
            Dim cell As RectangleF = CType(Invoke(grid, "GetCellBounds", 4, 4), RectangleF)
            Assert.Equal(cell.Left, one.Right)
            Assert.Equal(cell.Top, one.Bottom)
        End Using
    End Sub

End Class
