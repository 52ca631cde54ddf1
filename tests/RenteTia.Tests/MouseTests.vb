Imports System.Diagnostics
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The grid's mouse jobs, driven through its own WndProc as Windows Forms would deliver the
''' messages: selection, resizing and auto-fit, moving columns and rows, hover and scrolling. The
''' drag auto-scroll, the move start, the wheel and the tooltip run on the grid's timers (WM_TIMER
''' from SetTimer in the native stand-in). The default grid has 51 rows of 21 pixels and 11
''' columns of 80 pixels inside a 2 pixel border, so row r starts at y = 2 + 21 * r and column c
''' at x = 2 + 80 * c.
''' </summary>
Public Class MouseTests

    Private Const WM_MOUSEMOVE As Integer = &H200
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_LBUTTONUP As Integer = &H202
    Private Const WM_LBUTTONDBLCLK As Integer = &H203
    Private Const WM_MOUSEWHEEL As Integer = &H20A

    Private Shared Function ShowGrid(ByVal form As Form) As grdView
        Dim grid As New grdView()
        grid.Dock = DockStyle.Fill
        form.ClientSize = New Size(480, 300)
        form.Controls.Add(grid)
        For r As Integer = 1 To 6
            grid.Cell(r, 1).Value = "r" & r
            grid.Cell(r, 2).Value = "v" & r
        Next
        form.Show()
        Pump(100)
        Return grid
    End Function

    ''' <summary>
    ''' Hands a mouse message to the grid's WndProc. The pointer is put there first for a press or a
    ''' move with no button held, since the grid also reads Control.MousePosition. During a drag it
    ''' stays at the press unless warp is set (a resize compares the pointer with the press), as
    ''' the pointer's own moves would reach the grid with no button held.
    ''' </summary>
    Private Shared Sub Send(ByVal grid As grdView, ByVal msg As Integer, ByVal x As Integer, ByVal y As Integer, Optional ByVal wParam As Integer = 1, Optional ByVal warp As Boolean = False)
        If warp OrElse msg = WM_LBUTTONDOWN OrElse msg = WM_LBUTTONDBLCLK OrElse (msg = WM_MOUSEMOVE AndAlso wParam = 0) Then
            Cursor.Position = grid.PointToScreen(New Point(x, y))
            Pump(20)
        End If
        Dim m As Message = Message.Create(grid.Handle, msg, New IntPtr(wParam), New IntPtr((y << 16) Or (x And &HFFFF)))
        GetType(grdView).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {m})
    End Sub

    Private Shared Sub Click(ByVal grid As grdView, ByVal x As Integer, ByVal y As Integer)
        Send(grid, WM_LBUTTONDOWN, x, y)
        Send(grid, WM_LBUTTONUP, x, y, 0)
    End Sub

    ''' <summary>
    ''' Pumps messages until what the grid's timers bring about holds, or three seconds pass, and
    ''' says whether it holds.
    ''' </summary>
    Private Shared Function Within(ByVal condition As Func(Of Boolean)) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Not condition() AndAlso sw.ElapsedMilliseconds < 3000
            Pump(20)
        End While
        Return condition()
    End Function

    Private Shared Sub Pump(ByVal ms As Integer)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Thread.Sleep(5)
        End While
    End Sub

    Private Shared Function Current(ByVal grid As grdView) As String
        Return Field(grid, "_currentRow") & "," & Field(grid, "_currentColumn")
    End Function

    Private Shared Function ColumnWidth(ByVal grid As grdView, ByVal col As Integer) As Integer
        Return CInt(Invoke(grid, "CellWidth", 1, col))
    End Function

    ' ---- the jobs ----

    <Fact>
    Public Sub AClickMakesTheClickedCellCurrent()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim seen As New List(Of String)
            AddHandler grid.AfterRowColChange, Sub(s, e) seen.Add("rowcol " & e.OldRow & "," & e.OldCol & ">" & e.NewRow & "," & e.NewCol)
            AddHandler grid.CellMouseDown, Sub(s, e) seen.Add("down " & e.Row & "," & e.Col)
            AddHandler grid.CellMouseUp, Sub(s, e) seen.Add("up " & e.Row & "," & e.Col)
            AddHandler grid.CellClick, Sub(s, e) seen.Add("click " & e.Row & "," & e.Col)

            Click(grid, 202, 54)
            Assert.Equal("2,2", Current(grid))
            Assert.Equal("2,2-2,2", Selection(grid))
            Assert.Equal({"down 2,2", "rowcol 1,1>2,2", "click 2,2", "up 2,2"}, seen.ToArray())
            Assert.Equal(2, grid.MouseRow)
            Assert.Equal(2, grid.MouseCol)
        End Using
    End Sub

    <Fact>
    Public Sub DraggingPastTheBottomEdgeSelectsAndScrolls()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Send(grid, WM_LBUTTONDOWN, 122, 33)
            Send(grid, WM_MOUSEMOVE, 202, 100)
            Assert.True(Within(Function() Selection(grid) = "1,1-4,2"), Selection(grid))

            Send(grid, WM_MOUSEMOVE, 202, 320)
            Assert.True(Within(Function() Selection(grid) = "1,1-50,2"), Selection(grid))
            Send(grid, WM_LBUTTONUP, 202, 320, 0)
            Assert.True(CInt(Field(grid, "_scrollTopRow")) > 10, "the grid did not scroll")
            Assert.Equal("1,1", Current(grid))
            Assert.False(CType(Field(grid, "TimerRunningFlags"), Boolean())(CInt(Field(grid, "EdgeScrollTimerId"))))
        End Using
    End Sub

    <Fact>
    Public Sub DraggingAColumnEdgeResizesItAndADoubleClickFitsIt()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim resized As String = ""
            AddHandler grid.AfterUserResize, Sub(s, e) resized = e.Row & "," & e.Col

            Send(grid, WM_LBUTTONDOWN, 162, 12)
            Send(grid, WM_MOUSEMOVE, 200, 12, 1, True)
            Send(grid, WM_MOUSEMOVE, 222, 12, 1, True)
            Send(grid, WM_LBUTTONUP, 222, 12, 0)
            Assert.Equal(140, ColumnWidth(grid, 1))
            Assert.Equal("-1,1", resized)

            grid.Cell(4, 3).Value = "a text much wider than the eighty pixels of a column"
            Dim edge As Integer = 2 + 80 + 140 + 80 + 80
            Send(grid, WM_LBUTTONDOWN, edge, 12)
            Send(grid, WM_LBUTTONUP, edge, 12, 0)
            Send(grid, WM_LBUTTONDBLCLK, edge, 12)
            Send(grid, WM_LBUTTONUP, edge, 12, 0)
            Dim fitted As Integer = ColumnWidth(grid, 3)
            Dim needed As SizeF = CType(Invoke(grid, "MeasureText", grid.Cell(4, 3).Value, 4, 3, True), SizeF)
            Assert.Equal(CInt(Math.Ceiling(needed.Width)), fitted)
            Assert.True(fitted > 200, "fitted to " & fitted)
        End Using
    End Sub

    <Fact>
    Public Sub DraggingAHeldColumnHeaderMovesTheColumn()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            SetField(grid, "_reorderMode", RenteTia.ReorderMode.Both)
            Dim moved As String = ""
            AddHandler grid.AfterMoveColumn, Sub(s, e) moved = e.Col & ">" & e.Position

            ' The move starts when the pointer has rested 500 ms on the pressed header.
            Send(grid, WM_LBUTTONDOWN, 122, 12)
            Assert.True(Within(Function() CBool(Field(grid, "IsMouseDown"))))
            Send(grid, WM_MOUSEMOVE, 200, 12)
            Pump(60)
            Send(grid, WM_MOUSEMOVE, 300, 12)
            Send(grid, WM_LBUTTONUP, 300, 12, 0)
            Assert.Equal("1>3", moved)
            Assert.Equal("v1", grid.Cell(1, 1).Value)
            Assert.Equal("r1", grid.Cell(1, 3).Value)
            ' The moved column stays current and selected.
            Assert.Equal("1,3", Current(grid))
            Assert.Equal("1,3-50,3", Selection(grid))
        End Using
    End Sub

    <Fact>
    Public Sub TheWheelAndAHeldArrowScrollTheGrid()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim lines As Integer = SystemInformation.MouseWheelScrollLines
            Send(grid, WM_MOUSEWHEEL, 200, 100, -120 << 16)
            Send(grid, WM_MOUSEWHEEL, 200, 100, -120 << 16)
            Assert.True(Within(Function() CInt(Field(grid, "_scrollTopRow")) = 1 + 2 * lines))
            Send(grid, WM_MOUSEWHEEL, 200, 100, 120 << 16)
            Assert.True(Within(Function() CInt(Field(grid, "_scrollTopRow")) = 1 + lines))

            ' The vertical bar's down arrow, held, repeats on the bar's timers and the grid follows.
            Dim bar As Control = CType(Field(grid, "_verticalScrollBar"), Control)
            Dim arrow As New Point(8, bar.Height - 8)
            Cursor.Position = bar.PointToScreen(arrow)
            Pump(20)
            Dim barProc As MethodInfo = bar.GetType().GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
            barProc.Invoke(bar, New Object() {Message.Create(bar.Handle, WM_LBUTTONDOWN, New IntPtr(1), New IntPtr((arrow.Y << 16) Or arrow.X))})
            Assert.True(Within(Function() CInt(Field(grid, "_scrollTopRow")) > 3 + lines), "the grid stopped at row " & CInt(Field(grid, "_scrollTopRow")))
            barProc.Invoke(bar, New Object() {Message.Create(bar.Handle, WM_LBUTTONUP, IntPtr.Zero, New IntPtr((arrow.Y << 16) Or arrow.X))})
        End Using
    End Sub

    <Fact>
    Public Sub DraggedThumbsScrollAndTheScrollEventTellsTheNewTopRowOrLeftColumn()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim seen As New List(Of String)
            AddHandler grid.Scroll, Sub(s, e) seen.Add(e.Row & "," & e.Col)
            ' Each thumb starts where the bar's first arrow, as long as the bar is thick, ends.
            For Each drag In {Tuple.Create("_verticalScrollBar", New Point(8, 20), New Point(8, 120)), Tuple.Create("_horizontalScrollBar", New Point(20, 8), New Point(120, 8))}
                Dim bar As Control = CType(Field(grid, drag.Item1), Control)
                Dim barProc As MethodInfo = bar.GetType().GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
                For Each msg In {Tuple.Create(WM_LBUTTONDOWN, drag.Item2), Tuple.Create(WM_MOUSEMOVE, drag.Item3), Tuple.Create(WM_LBUTTONUP, drag.Item3)}
                    barProc.Invoke(bar, New Object() {Message.Create(bar.Handle, msg.Item1, New IntPtr(1), New IntPtr((msg.Item2.Y << 16) Or msg.Item2.X))})
                Next
            Next
            Assert.Equal({"21,-1", "-1,3"}, seen.ToArray())
            Assert.Equal(21, CInt(Field(grid, "_scrollTopRow")))
            Assert.Equal(3, CInt(Field(grid, "_scrollLeftColumn")))
        End Using
    End Sub

    <Fact>
    Public Sub HoveringHighlightsHeadersAndShowsClippedTextAsATip()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            grid.Cell(3, 3).Value = "a long text that the cell cuts off"

            ' The tip is watched through VisibleChanged: while it is up, Mono's DoEvents can stay
            ' inside until it goes again.
            Dim tip As PictureBox = CType(Field(grid, "CommentIcon"), PictureBox)
            Dim shown As Boolean
            AddHandler tip.VisibleChanged, Sub(s, e) shown = shown OrElse tip.Visible
            Send(grid, WM_MOUSEMOVE, 262, 75, 0)
            Assert.True(Within(Function() shown), "no tip after the hover delay")
            Assert.Equal(grid.Cell(3, 3).Value, Field(grid, "HoverText"))

            ' A header under the pointer is the hover cell until the pointer leaves the grid.
            Send(grid, WM_MOUSEMOVE, 200, 12, 0)
            Assert.Equal(0, CType(Field(grid, "_hoverCell"), Object).Width)
            Assert.Equal(2, CType(Field(grid, "_hoverCell"), Object).Height)
            Cursor.Position = form.PointToScreen(New Point(-20, -20))
            Assert.True(Within(Function() CType(Field(grid, "_hoverCell"), Object).Width = -1))
            Assert.False(tip.Visible)
        End Using
    End Sub

    ' ---- the rules they rest on ----

    <Fact>
    Public Sub ResizeEdgesAreHitWithinTwoPixelsAndOnlyInTheHeaders()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            ' Column 1 ends at x = 162 and row 2 at y = 65.
            For x As Integer = 160 To 164
                Assert.Equal(1, CInt(Invoke(grid, "GetColumnResizeIndex", x)))
            Next
            Assert.Equal(-1, CInt(Invoke(grid, "GetColumnResizeIndex", 159)))
            Assert.Equal(-1, CInt(Invoke(grid, "GetColumnResizeIndex", 165)))
            Assert.Equal(2, CInt(Invoke(grid, "GetRowResizeIndex", 67)))
            Assert.Equal(-1, CInt(Invoke(grid, "GetRowResizeIndex", 68)))

            Dim asked As New List(Of String)
            AddHandler grid.BeforeUserResize, Sub(s, e) asked.Add(e.Row & "," & e.Col)
            ' On an edge below the header rows a press selects; it resizes nothing.
            Send(grid, WM_LBUTTONDOWN, 162, 54)
            Send(grid, WM_MOUSEMOVE, 200, 54)
            Send(grid, WM_LBUTTONUP, 200, 54, 0)
            Assert.Empty(asked)
            Assert.Equal(80, ColumnWidth(grid, 1))

            ' A row edge in the row header resizes the row above it.
            Send(grid, WM_LBUTTONDOWN, 40, 65)
            Send(grid, WM_MOUSEMOVE, 40, 95, 1, True)
            Send(grid, WM_LBUTTONUP, 40, 95, 0)
            Assert.Equal({"2,-1"}, asked.ToArray())
            Assert.Equal(51, CInt(Invoke(grid, "CellHeight", 2, 1)))

            ' A cancelled BeforeUserResize leaves the column as it was.
            AddHandler grid.BeforeUserResize, Sub(s, e) e.Cancel = True
            Send(grid, WM_LBUTTONDOWN, 162, 12)
            Send(grid, WM_MOUSEMOVE, 222, 12, 1, True)
            Send(grid, WM_LBUTTONUP, 222, 12, 0)
            Assert.Equal(80, ColumnWidth(grid, 1))
        End Using
    End Sub

    <Fact>
    Public Sub HeaderClicksSelectAColumnARowAndTheCornerAll()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Click(grid, 202, 12)
            Assert.Equal("1,2-50,2", Selection(grid))
            Assert.Equal("1,2", Current(grid))
            Click(grid, 40, 96)
            Assert.Equal("4,1-4,10", Selection(grid))
            Assert.Equal("4,1", Current(grid))
            Click(grid, 40, 12)
            Assert.Equal("1,1-50,10", Selection(grid))
            Assert.Equal("1,1", Current(grid))
        End Using
    End Sub

    <Fact>
    Public Sub ShiftExtendsFromTheCurrentCellUnlessCancelled()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Click(grid, 202, 54)
            Try
                Hold(Keys.ShiftKey, True)
                Click(grid, 122, 117)
                Assert.Equal("2,1-5,2", Selection(grid))
                Assert.Equal("2,2", Current(grid))

                AddHandler grid.BeforeSelectionChange, Sub(s, e) e.Cancel = True
                Click(grid, 282, 138)
                Assert.Equal("2,1-5,2", Selection(grid))
            Finally
                Hold(Keys.ShiftKey, False)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CtrlAddsAndRemovesRowsInListBoxMode()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            SetField(grid, "_selectionMode", RenteTia.SelectionMode.ListBox)
            Click(grid, 122, 54)
            Try
                Hold(Keys.ControlKey, True)
                Click(grid, 122, 96)
                Click(grid, 122, 138)
                Assert.Equal(3, grid.SelectedRows)
                Assert.True(grid.IsSelected(4))
                Assert.False(grid.IsSelected(5))
                Assert.Equal({2, 4, 6}, {grid.SelectedRow(0), grid.SelectedRow(1), grid.SelectedRow(2)})

                ' Ctrl on a selected row takes it out again.
                Click(grid, 122, 96)
                Assert.False(grid.IsSelected(4))
                Assert.Equal(2, grid.SelectedRows)
            Finally
                Hold(Keys.ControlKey, False)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AMovedRowOrColumnLandsOnTheSideOfTheDrop()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            SetField(grid, "_reorderMode", RenteTia.ReorderMode.Both)
            grid.Cell(1, 3).Value = "c1"

            ' Column 3 onto the left half of column 1 goes before it.
            Send(grid, WM_LBUTTONDOWN, 282, 12)
            Assert.True(Within(Function() CBool(Field(grid, "IsMouseDown"))))
            Send(grid, WM_MOUSEMOVE, 100, 12)
            Send(grid, WM_LBUTTONUP, 100, 12, 0)
            Assert.Equal({"c1", "r1", "v1"}, {grid.Cell(1, 1).Value, grid.Cell(1, 2).Value, grid.Cell(1, 3).Value})

            ' Row 2 onto the lower half of row 4 goes after it; a handler's position outside the
            ' grid falls back to the drop.
            AddHandler grid.BeforeMoveRow, Sub(s, e) e.Position = 99
            Send(grid, WM_LBUTTONDOWN, 40, 54)
            Assert.True(Within(Function() CBool(Field(grid, "IsMouseDown"))))
            Send(grid, WM_MOUSEMOVE, 40, 80)
            Pump(60)
            Send(grid, WM_MOUSEMOVE, 40, 100)
            Send(grid, WM_LBUTTONUP, 40, 100, 0)
            Assert.Equal({"r1", "r3", "r4", "r2", "r5"}, {grid.Cell(1, 2).Value, grid.Cell(2, 2).Value, grid.Cell(3, 2).Value, grid.Cell(4, 2).Value, grid.Cell(5, 2).Value})
        End Using
    End Sub

End Class
