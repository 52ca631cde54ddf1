Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Xml

''' <summary>
''' The grid's data jobs through its public members: rows and columns, the new-entry row, data
''' binding, virtual mode, sorting, merging, save and load, CSV, hyperlinks, tips and marks, and
''' formats; then the rules they rest on.
''' </summary>
Public Class DataTests

    ''' <summary>
    ''' Builds a new grid that fills a 480 by 320 client area, adds it to the form and shows the
    ''' form. Callers create the form with Using, so disposing the form also disposes the grid.
    ''' </summary>
    Private Shared Function ShowGrid(ByVal form As Form) As grdView
        Dim grid As New grdView()
        grid.Dock = DockStyle.Fill
        form.ClientSize = New Size(480, 320)
        form.Controls.Add(grid)
        form.Show()
        ' DoEvents runs the pending create, layout and paint messages. Without it, later checks on
        ' bounds, pixels and mouse input would meet a control that has not been laid out yet.
        Application.DoEvents()
        Return grid
    End Function

    ''' <summary>A grid cut down to the given data rows and columns (one header row and column).</summary>
    Private Shared Function SmallGrid(ByVal form As Form, ByVal rows As Integer, ByVal cols As Integer) As grdView
        ' The counts assume a fresh grid of 51 rows and 11 columns. With rows = 2, DeleteRows(3,
        ' 48) removes rows 3 to 50 and leaves the header row plus rows 1 and 2. With cols = 2,
        ' DeleteCols(3, 8) leaves columns 0 to 2.
        Dim grid As grdView = ShowGrid(form)
        grid.DeleteRows(rows + 1, 50 - rows)
        grid.DeleteCols(cols + 1, 10 - cols)
        Return grid
    End Function

    ''' <summary>
    ''' The count read through Field includes the header row and, while AllowUserToAddRows is on,
    ''' the new-entry row.
    ''' </summary>
    Private Shared Function RowCount(ByVal grid As grdView) As Integer
        Return CInt(Field(grid, "_rowCount"))
    End Function

    ''' <summary>
    ''' The count includes the row-header column, so a grid with two data columns reports 3.
    ''' </summary>
    Private Shared Function ColCount(ByVal grid As grdView) As Integer
        Return CInt(Field(grid, "_columnCount"))
    End Function

    ''' <summary>The values of one column, from the first data row down.</summary>
    Private Shared Function ColumnText(ByVal grid As grdView, ByVal col As Integer) As String
        Dim parts As New List(Of String)
        ' The loop starts at row 1, so the header row is skipped, and runs to the last row. An
        ' active new-entry row therefore shows as a trailing empty item. CStr turns a Nothing
        ' value into "", so blank cells appear as adjacent commas, as in "a1,,,b1,end". A value
        ' that holds a comma cannot be told apart from two values.
        For row As Integer = 1 To RowCount(grid) - 1
            parts.Add(CStr(grid.Cell(row, col).Value))
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>Sends a mouse message to the grid's WndProc at a point inside the cell.</summary>
    Private Shared Sub Mouse(ByVal grid As grdView, ByVal msg As Integer, ByVal row As Integer, ByVal col As Integer, Optional ByVal dx As Integer = 10, Optional ByVal dy As Integer = 8)
        ' The target point is dx, dy pixels in from the cell's top-left corner. Its bounds come
        ' from the grid's own GetCellBounds, so the point follows merges, column widths and
        ' scrolling.
        Dim cell As RectangleF = CType(Invoke(grid, "GetCellBounds", row, col), RectangleF)
        Dim x As Integer = CInt(cell.Left) + dx
        Dim y As Integer = CInt(cell.Top) + dy
        ' These are Windows mouse messages. 0x200 is a move and is sent with no key flag. The
        ' button messages (0x201 down, 0x202 up, 0x203 double-click) carry 1, the left-button
        ' flag, in wParam.
        Dim wParam As Integer = If(msg = &H200, 0, 1)
        ' The grid also reads the real pointer (hover, leave and popup placement).
        Cursor.Position = grid.PointToScreen(New Point(x, y))
        ' lParam packs the client point as Windows expects: y in the high word and x in the low
        ' word. For x = 40 and y = 28 that is 28 * 65536 + 40 = 1835048. The packing holds only
        ' for non-negative coordinates below 65536.
        Dim m As Message = Message.Create(grid.Handle, msg, New IntPtr(wParam), New IntPtr((y << 16) Or x))
        ' WndProc is looked up on Control but invoked on the grid, so reflection dispatches to the
        ' grid's override. The message is handled at once instead of going through the message
        ' queue.
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {m})
    End Sub

    Private Shared Function TempFile(ByVal ext As String) As String
        ' The GUID in "N" form (32 hex digits) makes each name unique, so tests never share a
        ' file. Callers delete the file in a Finally block.
        Return Path.Combine(Path.GetTempPath(), "rentetia-data-" & Guid.NewGuid().ToString("N") & ext)
    End Function

    Private Shared Function Fruit() As DataTable
        ' The three rows are in neither of the orders the sort tests produce. By Qty descending
        ' they become Plums, Apples, Pears; by Picked ascending they become Apples, Pears, Plums.
        Dim table As New DataTable("Fruit")
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Qty", GetType(Integer))
        table.Columns.Add("Picked", GetType(Date))
        table.Rows.Add("Pears", 7, #2/11/2026#)
        table.Rows.Add("Apples", 12, #1/5/2026#)
        table.Rows.Add("Plums", 30, #3/20/2026#)
        Return table
    End Function

    ''' <summary>Fills the data cells row by row from "a|b;c|d" text.</summary>
    Private Shared Sub Fill(ByVal grid As grdView, ByVal rows As String)
        ' Rows and columns both start at 1, so the header row and header column are never written.
        ' ";" splits rows and "|" splits columns. An empty part writes "" over its cell, and cells
        ' beyond the text keep what they held. For "b|9;a|2", (1,1) gets "b", (1,2) "9", (2,1) "a"
        ' and (2,2) "2".
        Dim r As Integer = 1
        For Each line As String In rows.Split(";"c)
            Dim c As Integer = 1
            For Each part As String In line.Split("|"c)
                grid.Cell(r, c).Value = part
                c += 1
            Next
            r += 1
        Next
    End Sub

    ''' <summary>
    ''' Saves the grid, gives columns a sort type and the grid element extra settings in the file,
    ''' and opens it again: the way a program gets settings that only the grid's files carry.
    ''' </summary>
    Private Shared Sub Reload(ByVal grid As grdView, ByVal gridSettings As String, ByVal ParamArray sortTypes As String())
        ' A string as the second argument selects this overload. With no sort types the ParamArray
        ' is empty, so AddSettings adds only the grid settings and no Columns element.
        Reload(grid, Sub(doc) AddSettings(doc, gridSettings, sortTypes))
    End Sub

    Private Shared Sub Reload(ByVal grid As grdView, ByVal edit As Action(Of XmlDocument))
        ' OpenFile replaces the grid's whole state with the edited file. Values and formats set
        ' before the call survive only because SaveFile wrote them first.
        Dim file As String = TempFile(".xml")
        Try
            grid.SaveFile(file)
            Dim doc As New XmlDocument()
            doc.Load(file)
            edit(doc)
            doc.Save(file)
            grid.OpenFile(file)
        Finally
            ' The file is deleted even when the edit or OpenFile throws, so a failing run leaves
            ' nothing in the temp folder.
            System.IO.File.Delete(file)
        End Try
    End Sub

    Private Shared Sub AddSettings(ByVal doc As XmlDocument, ByVal gridSettings As String, ByVal sortTypes As String())
        ' gridSettings is raw XML. It is parsed into a fragment and placed right after the
        ' ColCount child of the Grid element; an empty string adds nothing.
        Dim gridNode As XmlNode = doc.DocumentElement.SelectSingleNode("Grid")
        If gridSettings <> "" Then
            Dim extra As XmlDocumentFragment = doc.CreateDocumentFragment()
            extra.InnerXml = gridSettings
            gridNode.InsertAfter(extra, gridNode.SelectSingleNode("ColCount"))
        End If
        ' sortTypes is indexed by column, with index 0 as the row-header column, and an empty
        ' entry leaves that column out. For example, Reload(grid, "", "", "", "ByNumeric",
        ' "ByDate") passes {"", "", "ByNumeric", "ByDate"} and writes Column elements for columns
        ' 2 and 3 only.
        If sortTypes.Length > 0 Then
            Dim cols As XmlElement = doc.CreateElement("Columns")
            For i As Integer = 0 To sortTypes.Length - 1
                If sortTypes(i) <> "" Then
                    Dim col As XmlElement = doc.CreateElement("Column")
                    col.SetAttribute("Col", CStr(i))
                    ' Every Column element gets the same full set of column settings, so SortType
                    ' is the only value that differs between them.
                    col.InnerXml = "<Width>80</Width><Hidden>False</Hidden><Locked>False</Locked><FixedAlignment>CenterCenter</FixedAlignment>" &
                                   "<ComboID>-1</ComboID><DateStyle>flexDate</DateStyle><SortType>" & sortTypes(i) & "</SortType>"
                    cols.AppendChild(col)
                End If
            Next
            ' The new Columns element goes directly after PageSetup in the root element.
            doc.DocumentElement.InsertAfter(cols, doc.DocumentElement.SelectSingleNode("PageSetup"))
        End If
    End Sub

    ''' <summary>Gives the listed cells (row, col, row, col, ...) in the file a format that differs from the default in one element.</summary>
    Private Shared Sub SetCellFormat(ByVal doc As XmlDocument, ByVal element As String, ByVal value As String, ByVal ParamArray cells As Integer())
        ' The new format starts as a deep copy of format 0, so it differs only in the one element
        ' set below. Its ID is one past the Formats TTL attribute, and TTL is then raised to that
        ' ID. Repeated calls on one document therefore each get their own ID.
        Dim formats As XmlElement = CType(doc.DocumentElement.SelectSingleNode("Formats"), XmlElement)
        Dim plain As XmlElement = CType(formats.SelectSingleNode("Format[@ID='0']"), XmlElement)
        Dim typed As XmlElement = CType(plain.CloneNode(True), XmlElement)
        Dim id As Integer = CInt(formats.GetAttribute("TTL")) + 1
        typed.SetAttribute("ID", CStr(id))
        typed.SelectSingleNode(element).InnerText = value
        ' Each (row, col) pair in cells is one reference, so cells.Length \ 2 references move from
        ' format 0 to the new format. For cells (1, 1, 2, 1) the new RefCount is 2 and format 0's
        ' count drops by 2. The counts balance only if the listed cells used format 0 before the
        ' call.
        typed.SelectSingleNode("RefCount").InnerText = CStr(cells.Length \ 2)
        plain.SelectSingleNode("RefCount").InnerText = CStr(CInt(plain.SelectSingleNode("RefCount").InnerText) - cells.Length \ 2)
        formats.AppendChild(typed)
        formats.SetAttribute("TTL", CStr(id))
        Dim list As XmlNode = doc.DocumentElement.SelectSingleNode("Cells")
        For i As Integer = 0 To cells.Length - 1 Step 2
            ' An existing Cell element is reused. A cell the file does not list yet is added with
            ' only its Row and Col, so the Format attribute has an element to sit on.
            Dim cell As XmlElement = CType(list.SelectSingleNode("Cell[@Row='" & cells(i) & "' and @Col='" & cells(i + 1) & "']"), XmlElement)
            If cell Is Nothing Then
                cell = doc.CreateElement("Cell")
                cell.SetAttribute("Row", CStr(cells(i)))
                cell.SetAttribute("Col", CStr(cells(i + 1)))
                list.AppendChild(cell)
            End If
            cell.SetAttribute("Format", CStr(id))
        Next
    End Sub

    Private Shared Sub DoubleClick(ByVal grid As grdView, ByVal row As Integer, ByVal col As Integer)
        ' Down, up, double-click, up is the order in which Windows sends a double click. Every
        ' message targets a point 30 pixels in from the cell's left edge. DoEvents then lets
        ' queued messages run before the checks.
        Mouse(grid, &H201, row, col, 30)
        Mouse(grid, &H202, row, col, 30)
        Mouse(grid, &H203, row, col, 30)
        Mouse(grid, &H202, row, col, 30)
        Application.DoEvents()
    End Sub

    ''' <summary>Grid-line coloured pixels on a vertical line through the painted grid.</summary>
    Private Shared Function LinePixels(ByVal bmp As Bitmap, ByVal x As Integer, ByVal top As Integer, ByVal bottom As Integer, ByVal color As Color) As Integer
        ' Counts, from top to bottom inclusive, the pixels in column x whose ARGB value equals the
        ' colour exactly. Blended or anti-aliased pixels are not counted.
        Dim n As Integer
        For y As Integer = top To bottom
            If bmp.GetPixel(x, y).ToArgb() = color.ToArgb() Then n += 1
        Next
        Return n
    End Function

    ''' <summary>The first selected range, "firstRow,firstCol,lastRow,lastCol".</summary>
    Private Shared Function Selection(ByVal grid As grdView) As String
        ' _selectedRanges is a VB Collection, which is indexed from 1, so (1) is its first range.
        Dim sel As RenteTia.CellRange = CType(CType(Field(grid, "_selectedRanges"), Collection)(1), RenteTia.CellRange)
        Return sel.FirstRow & "," & sel.FirstCol & "," & sel.LastRow & "," & sel.LastCol
    End Function

    Private Shared Function Snapshot(ByVal grid As grdView) As Bitmap
        ' DrawToBitmap paints the whole control into a new bitmap of the same size. Callers
        ' dispose the bitmap with Using.
        Dim bmp As New Bitmap(grid.Width, grid.Height)
        grid.DrawToBitmap(bmp, New Rectangle(0, 0, grid.Width, grid.Height))
        Return bmp
    End Function

    ''' <summary>The saved file without its time stamp.</summary>
    Private Shared Function Saved(ByVal grid As grdView) As String
        Dim file As String = TempFile(".xml")
        Try
            grid.SaveFile(file)
            Dim doc As New XmlDocument()
            doc.Load(file)
            ' Two saves made at different moments differ only in the Modified stamp. Removing it
            ' lets two grids' files be compared as plain strings.
            Dim stamp As XmlNode = doc.SelectSingleNode("/RenteTia.NET/Document/Modified")
            stamp.ParentNode.RemoveChild(stamp)
            Return doc.OuterXml
        Finally
            System.IO.File.Delete(file)
        End Try
    End Function

    ''' <summary>
    ''' Moves the mouse to a point of a cell and lets the hover delay run out (the grid's hover
    ''' timer message, sent at once); the popup's text, or Nothing when the move started no hover.
    ''' </summary>
    Private Shared Function HoverPopup(ByVal grid As grdView, ByVal row As Integer, ByVal col As Integer, ByVal dx As Integer, ByVal dy As Integer) As String
        ' CommentIcon is the PictureBox that serves as the popup. HoverTimerId is the index into
        ' TimerRunningFlags that tells whether the hover timer is running.
        Dim popup As PictureBox = CType(Field(grid, "CommentIcon"), PictureBox)
        Dim hoverTimer As Integer = CInt(Field(grid, "HoverTimerId"))
        Mouse(grid, &H200, row, col, dx, dy)
        ' A move onto a point with no tip, comment or error text leaves the hover timer stopped,
        ' so there is no popup to wait for.
        If Not CType(Field(grid, "TimerRunningFlags"), Boolean())(hoverTimer) Then Return Nothing
        ' 0x113 is the Windows timer message, and its wParam names the timer. Delivering it
        ' straight to WndProc acts as if the hover delay had run out, without any real waiting.
        Dim m As Message = Message.Create(grid.Handle, &H113, New IntPtr(hoverTimer), IntPtr.Zero)
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {m})
        ' The timer can fire and still show nothing. Only a visible popup counts as a result, and
        ' then HoverText holds the text it shows.
        If Not popup.Visible Then Return Nothing
        Return CStr(Field(grid, "HoverText"))
    End Function

    ''' <summary>An element and everything in it as text, with attributes and children in name order.</summary>
    Private Shared Function Canon(ByVal node As XmlNode) As String
        ' A text node stands for its value alone, so <Zoom>80</Zoom> becomes "<Zoom >80</Zoom>".
        If node.NodeType = XmlNodeType.Text Then Return node.Value
        Dim attrs As New List(Of String)
        If node.Attributes IsNot Nothing Then
            For Each a As XmlAttribute In node.Attributes
                attrs.Add(a.Name & "=" & a.Value)
            Next
        End If
        ' Attributes become "name=value" items, and both these and the children's canonical
        ' strings are sorted ordinally. The result therefore does not depend on the order in which
        ' SaveFile writes attributes or elements. Comments, whitespace and other node kinds are
        ' dropped. Swapping two Row elements still gives the same string.
        attrs.Sort(StringComparer.Ordinal)
        Dim kids As New List(Of String)
        For Each child As XmlNode In node.ChildNodes
            If child.NodeType = XmlNodeType.Element OrElse child.NodeType = XmlNodeType.Text Then kids.Add(Canon(child))
        Next
        kids.Sort(StringComparer.Ordinal)
        Return "<" & node.Name & " " & String.Join(" ", attrs) & ">" & String.Join("", kids) & "</" & node.Name & ">"
    End Function

    Private Shared Sub AddXml(ByVal parent As XmlNode, ByVal xml As String)
        ' The fragment is created in the parent's own document so it can be appended there. An
        ' empty string parses to nothing and leaves the parent unchanged.
        Dim part As XmlDocumentFragment = parent.OwnerDocument.CreateDocumentFragment()
        part.InnerXml = xml
        parent.AppendChild(part)
    End Sub

    ''' <summary>The block a cell is drawn in, "firstRow,firstCol:lastRow,lastCol", from the cells' bounds.</summary>
    Private Shared Function BlockAt(ByVal grid As grdView, ByVal row As Integer, ByVal col As Integer) As String
        ' All cells of a merged block report the block's bounds, as the merge test checks. So
        ' every cell whose bounds equal this cell's bounds belongs to its block, and the smallest
        ' and largest matching row and column give the block's corners. An unmerged cell matches
        ' only itself, for example "3,1:3,1". The scan calls GetCellBounds once for every cell of
        ' the grid.
        Dim bounds As RectangleF = CType(Invoke(grid, "GetCellBounds", row, col), RectangleF)
        Dim r1 As Integer = Integer.MaxValue, c1 As Integer = Integer.MaxValue, r2 As Integer = -1, c2 As Integer = -1
        For r As Integer = 0 To RowCount(grid) - 1
            For c As Integer = 0 To ColCount(grid) - 1
                If CType(Invoke(grid, "GetCellBounds", r, c), RectangleF) = bounds Then
                    r1 = Math.Min(r1, r) : c1 = Math.Min(c1, c) : r2 = Math.Max(r2, r) : c2 = Math.Max(c2, c)
                End If
            Next
        Next
        Return r1 & "," & c1 & ":" & r2 & "," & c2
    End Function

#Region " Jobs "

    <Fact>
    Public Sub RowsAndColumnsAreAddedRemovedInsertedAndDeleted()
        Using form As New Form()
            ' The grid has rows 0 to 2 and columns 0 to 2: one header row, one header column and a
            ' 2 by 2 data block.
            Dim grid As grdView = SmallGrid(form, 2, 2)
            grid.Cell(1, 1).Value = "a1" : grid.Cell(2, 1).Value = "b1"

            ' AddItem: tab-separated fields from column 0 (the row header) on, at an index or last.
            grid.AddItem("#" & vbTab & "new" & vbTab & "7", 2)
            ' With no index the new row goes last; its leading tab leaves column 0 "" and puts
            ' "end" in column 1. The call before it inserted "#", "new" and "7" into columns 0 to
            ' 2 of row 2, which pushed "b1" down to row 3.
            grid.AddItem(vbTab & "end")
            Assert.Equal("a1,new,b1,end", ColumnText(grid, 1))
            Assert.Equal("#", grid.Cell(2, 0).Value)
            Assert.Equal("7", grid.Cell(2, 2).Value)
            ' Removing row 2 takes out the "new" row, so "b1" and "end" move back up to rows 2 and
            ' 3.
            grid.RemoveItem(2)
            Assert.Equal("a1,b1,end", ColumnText(grid, 1))

            ' AddCol at an index shifts the columns right of it; RemoveCol closes the gap.
            grid.AddCol(1)
            ' The column inserted at index 1 raises the count from 3 to 4 and moves "a1" from
            ' column 1 to column 2.
            Assert.Equal(4, ColCount(grid))
            Assert.Equal("a1", grid.Cell(1, 2).Value)
            ' The "x" in the new column shows that RemoveCol(1) removes that column and its
            ' content, not the column holding "a1".
            grid.Cell(1, 1).Value = "x"
            grid.RemoveCol(1)
            Assert.Equal("a1", grid.Cell(1, 1).Value)

            ' Two empty rows at index 2 push "b1" to row 4 and "end" to row 5. DeleteRows with the
            ' same start and count removes exactly those two rows again.
            grid.InsertRows(2, 2)
            Assert.Equal("a1,,,b1,end", ColumnText(grid, 1))
            grid.DeleteRows(2, 2)
            Assert.Equal("a1,b1,end", ColumnText(grid, 1))

            ' InsertCols(1, 2) shifts "a1" two columns right, to column 3. Deleting the same two
            ' columns puts it back and restores a count of 3.
            grid.InsertCols(1, 2)
            Assert.Equal("a1", grid.Cell(1, 3).Value)
            grid.DeleteCols(1, 2)
            Assert.Equal("a1", grid.Cell(1, 1).Value)
            Assert.Equal(3, ColCount(grid))
        End Using
    End Sub

    <Fact>
    Public Sub NewEntryRowTakesDefaultsAndCommitsIntoANewRow()
        Using form As New Form()
            Dim grid As grdView = SmallGrid(form, 2, 2)
            Dim defaults As Integer
            Dim newRows As Integer
            Dim pushed As New List(Of String)
            ' DefaultValueNeeded fires once for each data column when the new-entry row is
            ' entered. Only column 2 gets a value, "1", which later becomes the committed row's
            ' Qty.
            AddHandler grid.DefaultValueNeeded, Sub(s, e)
                                                     defaults += 1
                                                     If e.Col = 2 Then e.Value = "1"
                                                 End Sub
            AddHandler grid.NewRowNeeded, Sub(s, e) newRows += 1
            ' Each value the grid hands out in virtual mode is recorded as "row:value".
            AddHandler grid.CellValuePushed, Sub(s, e) pushed.Add(e.Row & ":" & CStr(e.Value))

            grid.AllowUserToAddRows = True
            ' Turning on AllowUserToAddRows adds the new-entry row after the last data row, so 3
            ' rows become 4 and the new row has index 3.
            Assert.Equal(4, RowCount(grid))
            ' The new-entry row takes no value from code.
            grid.Cell(3, 1).Value = "ignored"
            ' Appending "" turns Nothing into "", so the check holds whether the cell reads as
            ' empty or as Nothing.
            Assert.Equal("", grid.Cell(3, 1).Value & "")

            ' Entering it asks for each data column's default.
            grid.SelectCell(3, 1)
            ' There are two data columns, so DefaultValueNeeded fires twice, once for column 1 and
            ' once for column 2.
            Assert.Equal(2, defaults)
            Assert.Equal("1", grid.Cell(3, 2).Value)

            ' Typing in it commits the row: NewRowNeeded, the values pushed, a fresh entry row.
            grid.VirtualMode = True
            ' Virtual mode is on only for this part, so the commit hands the row's values to
            ' CellValuePushed. Setting EditText alone starts the commit, before EndEdit is called.
            Assert.True(grid.BeginEdit())
            grid.EditText = "Kiwi"
            ' Three things show that the row was committed. NewRowNeeded fired once. The count
            ' went from 4 to 5, because row 3 became a data row and row 4 is the fresh entry row.
            ' The default "1" was pushed for row 3.
            Assert.Equal(1, newRows)
            Assert.Equal(5, RowCount(grid))
            Assert.Contains("3:1", pushed)
            Assert.True(grid.EndEdit())

            ' Turning the option off removes the entry row, so 5 rows become 4 (rows 0 to 3).
            grid.AllowUserToAddRows = False
            Assert.Equal(4, RowCount(grid))

            ' Bound, the row typed into the new-entry row becomes a new item of the list.
            Dim table As DataTable = Fruit()
            grid.VirtualMode = False
            ' Binding replaces the rows with the table's three rows, Pears, Apples and Plums in
            ' rows 1 to 3. With AllowUserToAddRows back on, row 4 is the entry row.
            grid.DataSource = table
            grid.AllowUserToAddRows = True
            grid.SelectCell(4, 1)
            Assert.True(grid.BeginEdit())
            grid.EditText = "Kiwis"
            Assert.True(grid.EndEdit())
            ' Moving to another row ends the list edit, so only now does the table hold the fourth
            ' row. Its Qty of 1 comes from the DefaultValueNeeded handler, which is still attached
            ' and still fills column 2.
            grid.SelectCell(1, 1)
            Assert.Equal(4, table.Rows.Count)
            Assert.Equal("Kiwis", table.Rows(3)("Name"))
            Assert.Equal(1, table.Rows(3)("Qty"))
            ' The count is 6: the header row, four data rows and a fresh entry row.
            Assert.Equal(6, RowCount(grid))
        End Using
    End Sub

    <Fact>
    Public Sub BoundTableShowsListChangesAndTakesEditsBack()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim table As DataTable = Fruit()
            Dim log As New List(Of String)
            ' RowEnter and RowLeave are logged with their row numbers, so the order of leaving one
            ' row and entering the next can be checked.
            AddHandler grid.RowEnter, Sub(s, e) log.Add("enter " & e.Row)
            AddHandler grid.RowLeave, Sub(s, e) log.Add("leave " & e.Row)
            ' Each DataError entry names the cell whose value the list refused.
            AddHandler grid.DataError, Sub(s, e) log.Add("error " & e.Row & "," & e.Col)

            grid.DataSource = table
            ' AutoGenerateColumns: one column per field after the row header, captions in row 0.
            Assert.Equal(4, ColCount(grid))
            Assert.Equal("Name,Qty,Picked", grid.Cell(0, 1).Value & "," & grid.Cell(0, 2).Value & "," & grid.Cell(0, 3).Value)
            ' Bound values keep their field's type, so Apples' Qty is the Integer 12, not text.
            Assert.Equal(12, grid.Cell(2, 2).Value)

            ' Changes in the list show in the grid.
            table.Rows.Add("Figs", 3, #4/1/2026#)
            ' Adding a row and changing a field both reach the grid without any call on it. Four
            ' table rows plus the header give 5 grid rows.
            table.Rows(0)("Name") = "Quinces"
            Assert.Equal(5, RowCount(grid))
            Assert.Equal("Quinces", grid.Cell(1, 1).Value)
            ' Deleting a row that was only added to the table removes it from Rows at once. Apples
            ' therefore disappears, and table.Rows(1) is now Plums, shown in grid row 2.
            table.Rows(1).Delete()
            Assert.Equal("Quinces,Plums,Figs", ColumnText(grid, 1))

            ' An edit in the grid reaches the list; leaving the row ends the list edit.
            grid.SelectCell(2, 1)
            ' After binding, the current row is 1, so moving to row 2 logs leaving row 1 before
            ' entering row 2.
            Assert.Equal({"leave 1", "enter 2"}, log.ToArray())
            Assert.True(grid.BeginEdit())
            grid.EditText = "Damsons"
            Assert.True(grid.EndEdit())
            ' Leaving row 2 ends the list's edit. That is why the row has the new name and no
            ' Proposed version afterwards.
            grid.SelectCell(3, 1)
            Assert.Equal("Damsons", table.Rows(1)("Name"))
            Assert.False(table.Rows(1).HasVersion(DataRowVersion.Proposed))

            ' A value the column can't take raises DataError and leaves the list as it was.
            grid.Cell(3, 2).Value = "many"
            ' "many" cannot become an Integer, so the grid raises DataError for cell (3, 2) and
            ' Figs keeps its Qty of 3.
            Assert.Contains("error 3,2", log)
            Assert.Equal(3, table.Rows(2)("Qty"))

            ' Fields gone from the list take their columns along, side by side ones too.
            table.Columns.Clear()
            ' Clearing the table's columns removes all three field columns, leaving only the
            ' row-header column.
            Assert.Equal(1, ColCount(grid))
        End Using
    End Sub

    <Fact>
    Public Sub DataSetMemberPicksTheTableAndColumnsBindByName()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            ' Other is added before Fruit, so the table that gets shown depends on DataMember, not
            ' on the position of the table in the set.
            Dim data As New DataSet()
            Dim other As New DataTable("Other")
            other.Columns.Add("Code")
            other.Rows.Add("X1")
            data.Tables.Add(other)
            data.Tables.Add(Fruit())

            grid.DataSource = data
            grid.DataMember = "Fruit"
            ' With DataMember "Fruit", the captions and rows come from that table; row 3 is its
            ' third row, Plums.
            Assert.Equal("Name", grid.Cell(0, 1).Value)
            Assert.Equal("Plums", grid.Cell(3, 1).Value)
            grid.DataMember = "Other"
            Assert.Equal("X1", grid.Cell(1, 1).Value)
            ' Other has a single field, so the grid has the row-header column plus one.
            Assert.Equal(2, ColCount(grid))

            ' A new source keeps the member where it has that table, and drops it where not.
            grid.DataMember = "Fruit"
            Dim data2 As New DataSet()
            data2.Tables.Add(Fruit())
            data2.Tables(0).Rows(0)("Name") = "Medlars"
            ' data2 also has a table named Fruit, so DataMember stays "Fruit". Its first row,
            ' renamed to Medlars, shows that the grid now shows the new set's rows.
            grid.DataSource = data2
            Assert.Equal("Fruit", grid.DataMember)
            Assert.Equal("Medlars", grid.Cell(1, 1).Value)

            ' With AutoGenerateColumns off the columns stay and bind to the fields of their name.
            grid.AutoGenerateColumns = False
            Dim picked As New DataTable()
            picked.Columns.Add("Qty", GetType(Integer))
            picked.Columns.Add("Name")
            picked.Rows.Add(4, "Figs")
            ' picked lists Qty before Name and has no Picked field. With AutoGenerateColumns off,
            ' the three existing columns keep their captions and order. Name and Qty find their
            ' fields by name, while Picked finds none and stays empty. The new source has no Fruit
            ' member, so DataMember becomes "".
            grid.DataSource = picked
            Assert.Equal("Name|Qty|Picked", grid.Cell(0, 1).Value & "|" & grid.Cell(0, 2).Value & "|" & grid.Cell(0, 3).Value)
            Assert.Equal("Figs|4|", grid.Cell(1, 1).Value & "|" & grid.Cell(1, 2).Value & "|" & grid.Cell(1, 3).Value)
            Assert.Equal("", grid.DataMember)
        End Using
    End Sub

    <Fact>
    Public Sub VirtualModeAsksForEveryShownValueAndPushesEdits()
        Using form As New Form()
            ' The grid has rows 1 to 3 and columns 1 to 2, six data cells in all.
            Dim grid As grdView = SmallGrid(form, 3, 2)
            Dim asked As New HashSet(Of String)
            Dim pushed As New List(Of String)
            AddHandler grid.CellValueNeeded, Sub(s, e)
                                                  asked.Add(e.Row & "," & e.Col)
                                                  ' Each value is built from its row and column, for
                                                  ' example "v32" for row 3, column 2, so every shown
                                                  ' value shows which cell asked for it.
                                                  e.Value = "v" & e.Row & e.Col
                                              End Sub
            AddHandler grid.CellValuePushed, Sub(s, e) pushed.Add(e.Row & "," & e.Col & "=" & CStr(e.Value))

            grid.VirtualMode = True
            ' Refresh paints at once, and painting asks for each visible data cell.
            grid.Refresh()
            For row As Integer = 1 To 3
                For col As Integer = 1 To 2
                    Assert.Contains(row & "," & col, asked)
                Next
            Next
            ' Header cells keep their own text.
            Assert.DoesNotContain("0,1", asked)
            ' Reading the cell back gives the handler's value for row 3, column 2.
            Assert.Equal("v32", grid.Cell(3, 2).Value)

            ' In virtual mode a value set from code is pushed just like an edit. The pushes arrive
            ' in the order the values were set.
            grid.Cell(2, 1).Value = "typed"
            grid.SelectCell(1, 2)
            Assert.True(grid.BeginEdit())
            grid.EditText = "edited"
            Assert.True(grid.EndEdit())
            Assert.Equal({"2,1=typed", "1,2=edited"}, pushed.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SortOrdersRowsByTwoColumnsUnboundAndBound()
        Using form As New Form()
            ' The grid has five data rows and three data columns.
            Dim grid As grdView = SmallGrid(form, 5, 3)
            Fill(grid, "b|9|x;a|2|x;c|5|x;a|1|x;b|1|x")
            ' Column 2 breaks ties within each letter, so the pairs become a1, a2, b1, b9, c5 and
            ' column 2 reads "1,2,1,9,5". Sorting both columns descending gives c5, b9, b1, a2,
            ' a1.
            grid.Sort(1, SortOrder.Ascending, 2, SortOrder.Ascending)
            Assert.Equal("a,a,b,b,c", ColumnText(grid, 1))
            Assert.Equal("1,2,1,9,5", ColumnText(grid, 2))
            grid.Sort(1, SortOrder.Descending, 2, SortOrder.Descending)
            Assert.Equal("c,b,b,a,a", ColumnText(grid, 1))
            Assert.Equal("5,9,1,2,1", ColumnText(grid, 2))

            ' Number and date columns sort by value once their sort type says so.
            Fill(grid, "x|10|2026-03-01;x|9|2025-12-31;x|100|2026-01-15;x|9.5|2024-07-04;x|-3|2026-01-02")
            ' The reload gives column 2 the sort type ByNumeric and column 3 ByDate. A text sort
            ' of column 2 would put "10" and "100" before "9"; by value the order is -3, 9, 9.5,
            ' 10, 100.
            Reload(grid, "", "", "", "ByNumeric", "ByDate")
            grid.Sort(2, SortOrder.Ascending)
            Assert.Equal("-3,9,9.5,10,100", ColumnText(grid, 2))
            ' Column 3 holds year-month-day text, sorted as dates, newest first.
            grid.Sort(3, SortOrder.Descending)
            Assert.Equal("2026-03-01,2026-01-15,2026-01-02,2025-12-31,2024-07-04", ColumnText(grid, 3))

            ' Bound, the list sorts itself (IBindingList.ApplySort) by the column's property.
            grid.DataSource = Fruit()
            ' Binding replaced the unbound rows. Sorting Qty descending (30, 12, 7) gives Plums,
            ' Apples, Pears.
            grid.Sort(2, SortOrder.Descending)
            Assert.Equal("Plums,Apples,Pears", ColumnText(grid, 1))
            ' Sorting Picked ascending gives Apples, Pears, Plums, an order that differs from both
            ' the table order and the Qty order.
            grid.Sort(3, SortOrder.Ascending)
            Assert.Equal("Apples,Pears,Plums", ColumnText(grid, 1))
        End Using
    End Sub

    <Fact>
    Public Sub HeaderDoubleClickSortsWhereAllowedAndBeforeSortCancels()
        Using form As New Form()
            Dim grid As grdView = SmallGrid(form, 3, 2)
            Fill(grid, "b|1;c|2;a|3")
            Dim log As New List(Of String)
            Dim cancel As Boolean
            ' The handler logs the column and the order about to be used. Setting e.Order to None
            ' is how it cancels the sort.
            AddHandler grid.BeforeSort, Sub(s, e)
                                             log.Add("before " & e.Col & " " & e.Order.ToString())
                                             If cancel Then e.Order = SortOrder.None
                                         End Sub
            ' AfterSort is logged only when a sort has actually run.
            AddHandler grid.AfterSort, Sub(s, e) log.Add("after " & e.Col & " " & e.Order.ToString())

            ' Without AllowUserSort the header ignores double-clicks.
            DoubleClick(grid, 0, 1)
            ' "b,c,a" is still the order written by Fill.
            Assert.Equal("b,c,a", ColumnText(grid, 1))
            Assert.Empty(log)

            ' Reload turns on AllowUserSort through the file. The cell values survive because
            ' SaveFile writes them before the file is edited.
            Reload(grid, "<AllowUserSort>True</AllowUserSort>")
            ' Each double-click on the same header flips the order, starting with ascending: first
            ' a,b,c, then c,b,a.
            DoubleClick(grid, 0, 1)
            Assert.Equal("a,b,c", ColumnText(grid, 1))
            DoubleClick(grid, 0, 1)
            Assert.Equal("c,b,a", ColumnText(grid, 1))
            Assert.Equal({"before 1 Ascending", "after 1 Ascending", "before 1 Descending", "after 1 Descending"}, log.ToArray())

            cancel = True
            log.Clear()
            ' With cancel set, the handler turns the ascending request into None. The rows stay
            ' c,b,a and no AfterSort is logged.
            DoubleClick(grid, 0, 1)
            Assert.Equal("c,b,a", ColumnText(grid, 1))
            Assert.Equal({"before 1 Ascending"}, log.ToArray())
            ' The cancelled sort left the column descending, so the next one is ascending.
            cancel = False
            DoubleClick(grid, 0, 1)
            Assert.Equal("a,b,c", ColumnText(grid, 1))
        End Using
    End Sub

    <Fact>
    Public Sub MergedCellsDrawAsOneAndSelectAsABlock()
        Using form As New Form()
            ' The grid has rows 1 to 4 and columns 1 to 3.
            Dim grid As grdView = SmallGrid(form, 4, 3)
            grid.Cell(1, 1).Value = "one block"
            Dim lineColor As Color = ColorTranslator.FromOle(12566463)
            ' Cell (2, 1) lies inside the block merged below. One pixel in from its right edge is
            ' the vertical line between columns 1 and 2, in a row that will be merged.
            Dim left As RectangleF = CType(Invoke(grid, "GetCellBounds", 2, 1), RectangleF)
            Dim border As Integer = CInt(left.Right) - 1
            Using bmp As Bitmap = Snapshot(grid)
                ' The 2-pixel margins at the top and bottom keep the crossing horizontal lines out
                ' of the count.
                Assert.True(LinePixels(bmp, border, CInt(left.Top) + 2, CInt(left.Bottom) - 2, lineColor) > 10)
            End Using

            ' The merged range is rows 1 to 3 by columns 1 to 2, six cells in all.
            grid.MergeCells(1, 1, 3, 2)
            Dim block As RectangleF = CType(Invoke(grid, "GetCellBounds", 3, 2), RectangleF)
            Assert.Equal(CType(Invoke(grid, "GetCellBounds", 1, 1), RectangleF), block)
            Using bmp As Bitmap = Snapshot(grid)
                ' No grid line between the merged cells, the block's own edge still drawn.
                Assert.Equal(0, LinePixels(bmp, border, CInt(block.Top) + 2, CInt(block.Bottom) - 2, lineColor))
                Assert.True(LinePixels(bmp, CInt(block.Right) - 1, CInt(block.Top) + 2, CInt(block.Bottom) - 2, lineColor) > 40)
            End Using

            ' The current cell's selection spans the block; picking any cell of the block makes
            ' its top-left cell current.
            Assert.Equal("1,1,3,2", Selection(grid))
            ' A cell outside the block selects only itself.
            grid.SelectCell(4, 3)
            Assert.Equal("4,3,4,3", Selection(grid))
            ' Picking (3, 2), inside the block, selects the whole block and makes row 1 current.
            ' ActiveCell then gives the top-left cell's text.
            grid.SelectCell(3, 2)
            Assert.Equal("1,1,3,2", Selection(grid))
            Assert.Equal(1, CInt(Field(grid, "_currentRow")))
            Assert.Equal("one block", grid.ActiveCell.Value)

            ' UnMergeCells is given (2, 2), an inner cell of the block rather than its corner, and
            ' still splits the whole block.
            grid.UnMergeCells(2, 2)
            Using bmp As Bitmap = Snapshot(grid)
                Assert.True(LinePixels(bmp, border, CInt(left.Top) + 2, CInt(left.Bottom) - 2, lineColor) > 10)
            End Using
            ' After unmerging, (3, 2) is a cell of its own again, and selecting it makes row 3
            ' current.
            grid.SelectCell(3, 2)
            Assert.Equal(3, CInt(Field(grid, "_currentRow")))
        End Using
    End Sub

    <Fact>
    Public Sub SavedFileOpensIntoAnEqualGridAndForeignFilesAreRefused()
        Using form As New Form()
            ' The grid has rows 1 to 4 and columns 1 to 3.
            Dim grid As grdView = SmallGrid(form, 4, 3)
            ' Row 2, column 3 and row 3, column 2 are left empty, and "a,b" contains a comma. So
            ' both empty values and separators inside values pass through the file.
            Fill(grid, "Apples|12|a,b;Pears|7|;Plums||x")
            grid.Cell(0, 1).Value = "Name"
            grid.Cell(1, 2).BackColor = Color.Gold
            grid.Cell(2, 2).FontBold = True
            grid.Cell(3, 3).Alignment = TextAlignment.RightCenter
            ' Row 4 stays empty and is merged across all three data columns.
            grid.MergeCells(4, 1, 4, 3)
            Dim file As String = TempFile(".xml")
            Try
                grid.SaveFile(file)
                Using form2 As New Form()
                    ' The copy starts as a full default grid. After OpenFile its size comes from
                    ' the file alone: 5 rows and 4 columns.
                    Dim copy As grdView = ShowGrid(form2)
                    copy.OpenFile(file)
                    Assert.Equal(5, RowCount(copy))
                    Assert.Equal(4, ColCount(copy))
                    ' The trailing empty item is row 4, the merged empty row.
                    Assert.Equal("Apples,Pears,Plums,", ColumnText(copy, 1))
                    Assert.Equal("a,b", copy.Cell(1, 3).Value)
                    Assert.Equal(Color.Gold.ToArgb(), copy.Cell(1, 2).BackColor.ToArgb())
                    Assert.True(copy.Cell(2, 2).FontBold)
                    Assert.Equal(TextAlignment.RightCenter, copy.Cell(3, 3).Alignment)
                    ' Cells (4, 1) and (4, 3) have equal bounds, which shows the merge was
                    ' restored.
                    Assert.Equal(CType(Invoke(copy, "GetCellBounds", 4, 1), RectangleF), CType(Invoke(copy, "GetCellBounds", 4, 3), RectangleF))
                    ' Comparing the two saved files, with stamps removed, covers every setting the
                    ' file carries, not only those checked above.
                    Assert.Equal(Saved(grid), Saved(copy))

                    ' Files that are not the grid's own are refused and leave the grid as it was.
                    Dim before As String = Saved(copy)
                    ' The first file holds plain CSV text.
                    System.IO.File.WriteAllText(file, "Name,Qty" & vbCrLf & "Apples,12")
                    copy.OpenFile(file)
                    ' The second file has the RenteTia.NET root, but its Document holds only a
                    ' GUID and its Grid holds only a RowCount.
                    System.IO.File.WriteAllText(file, "<RenteTia.NET><Document><GUID>0000</GUID></Document><Grid><RowCount>2</RowCount></Grid></RenteTia.NET>")
                    copy.OpenFile(file)
                    ' The third file has a different root element.
                    System.IO.File.WriteAllText(file, "<Sheet><Grid><RowCount>2</RowCount></Grid></Sheet>")
                    copy.OpenFile(file)
                    Assert.Equal(before, Saved(copy))
                End Using
            Finally
                System.IO.File.Delete(file)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CsvExportWritesTheCellsWithRowHeadersWhenAsked()
        Using form As New Form()
            ' The grid has the header row and column plus data rows 1 to 2 and data columns 1 to
            ' 2.
            Dim grid As grdView = SmallGrid(form, 2, 2)
            grid.Cell(0, 1).Value = "Name" : grid.Cell(0, 2).Value = "Note"
            grid.Cell(1, 0).Value = "r1" : grid.Cell(2, 0).Value = "r2"
            ' "fresh, red" contains a comma, so the export puts quotes around it. Pears' note is
            ' empty, which leaves a trailing comma.
            Fill(grid, "Apples|fresh, red;Pears|")
            Dim file As String = TempFile(".csv")
            Try
                ' With only the path, the export writes the data cells without the header row or
                ' column. Lines are separated by CRLF, with none after the last line.
                Assert.True(grid.ExportToCSV(file))
                Assert.Equal("Apples,""fresh, red""" & vbCrLf & "Pears,", System.IO.File.ReadAllText(file))
                ' Each file is deleted before the next export, so each check reads the output of
                ' one export only.
                System.IO.File.Delete(file)
                ' A second True adds the row-header column, column 0, at the start of each line.
                Assert.True(grid.ExportToCSV(file, True))
                Assert.Equal("r1,Apples,""fresh, red""" & vbCrLf & "r2,Pears,", System.IO.File.ReadAllText(file))
                System.IO.File.Delete(file)
                ' A third True also adds the header row. Its first field is the empty top-left
                ' cell, hence the leading comma.
                Assert.True(grid.ExportToCSV(file, True, True))
                Assert.Equal(",Name,Note" & vbCrLf & "r1,Apples,""fresh, red""" & vbCrLf & "r2,Pears,", System.IO.File.ReadAllText(file))
            Finally
                System.IO.File.Delete(file)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub HyperlinkClickRaisesItsEventsAndCancelStopsIt()
        Using form As New Form()
            ' The grid has rows 1 to 3 and columns 1 to 2.
            Dim grid As grdView = SmallGrid(form, 3, 2)
            ' Links that open nothing here: a scheme the grid refuses, and one cancelled first.
            grid.Cell(1, 1).Value = "file:///tmp/rentetia-no-such-page"
            grid.Cell(2, 1).Value = "http://example.invalid/page"
            ' The reload adds a format whose CellType is HyperLink and gives it to cells (1, 1)
            ' and (2, 1). Both cells already hold values that the file keeps.
            Reload(grid, Sub(doc) SetCellFormat(doc, "CellType", "HyperLink", 1, 1, 2, 1))
            ' The cell type reads back from the reopened grid.
            Assert.Equal(CellType.HyperLink, grid.Cell(1, 1).CellType)
            Dim log As New List(Of String)
            AddHandler grid.BeforeHyperlinkClick, Sub(s, e)
                                                       log.Add("before " & e.Row & "," & e.Col & " " & e.Url)
                                                       ' Cancel is set for row 2 only, so its click stops
                                                       ' after BeforeHyperlinkClick.
                                                       e.Cancel = e.Row = 2
                                                   End Sub
            AddHandler grid.HyperlinkClick, Sub(s, e) log.Add("click " & e.Row & "," & e.Col & " " & e.Url)

            For Each row As Integer In {1, 2}
                ' Each link cell is made current first, then gets a left button down and up at the
                ' default point inside it.
                grid.SelectCell(row, 1)
                Mouse(grid, &H201, row, 1)
                Mouse(grid, &H202, row, 1)
            Next
            ' Row 1 raises both events; row 2 raises only BeforeHyperlinkClick because its handler
            ' cancelled.
            Assert.Equal({"before 1,1 file:///tmp/rentetia-no-such-page", "click 1,1 file:///tmp/rentetia-no-such-page",
                          "before 2,1 http://example.invalid/page"}, log.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub TipsCommentsAndErrorMarksShowWhereTheEventsGiveText()
        Using form As New Form()
            ' The grid is full size; bound to Fruit below, it shows three data rows and three data
            ' columns.
            Dim grid As grdView = ShowGrid(form)
            Dim asked As New HashSet(Of String)
            ' Every cell the grid asks about is logged, but only (1, 1) gets comment text.
            AddHandler grid.CellCommentTextNeeded, Sub(s, e)
                                                        asked.Add("comment " & e.Row & "," & e.Col)
                                                        If e.Row = 1 AndAlso e.Col = 1 Then e.CommentText = "picked late"
                                                    End Sub
            AddHandler grid.CellErrorTextNeeded, Sub(s, e)
                                                      ' The error handler likewise logs each cell it is
                                                      ' asked about and gives text only to (2, 2).
                                                      asked.Add("error " & e.Row & "," & e.Col)
                                                      If e.Row = 2 AndAlso e.Col = 2 Then e.ErrorText = "too few"
                                                  End Sub
            AddHandler grid.CellToolTipTextNeeded, Sub(s, e) If e.Row = 3 AndAlso e.Col = 1 Then e.ToolTipText = "from the south"
            AddHandler grid.RowErrorTextNeeded, Sub(s, e) If e.Row = 3 Then e.ErrorText = "row incomplete"
            grid.DataSource = Fruit()
            ' Painting is what asks for comment and error text, so after Refresh even the last
            ' data cell, (3, 3), has been asked.
            grid.Refresh()
            Assert.Contains("comment 3,3", asked)
            Assert.Contains("error 3,3", asked)

            ' The comment indicator: a triangle in the comment colour in the cell's top-right corner.
            Dim cell As RectangleF = CType(Invoke(grid, "GetCellBounds", 1, 1), RectangleF)
            Using bmp As Bitmap = Snapshot(grid)
                ' The point 2 pixels left of the right edge and 1 pixel below the top falls inside
                ' the indicator of (1, 1). The same point in (1, 2), which has no comment, is not
                ' red.
                Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(CInt(cell.Right) - 2, CInt(cell.Top) + 1).ToArgb())
                Dim other As RectangleF = CType(Invoke(grid, "GetCellBounds", 1, 2), RectangleF)
                Assert.NotEqual(Color.Red.ToArgb(), bmp.GetPixel(CInt(other.Right) - 2, CInt(other.Top) + 1).ToArgb())
            End Using

            ' Hovering over a mark pops its text up after the hover delay.
            Assert.Equal("picked late", HoverPopup(grid, 1, 1, CInt(cell.Width) - 3, 1))
            ' The cell error mark is reached 10 pixels left of the right edge, halfway down.
            Assert.Equal("too few", HoverPopup(grid, 2, 2, CInt(cell.Width) - 10, CInt(cell.Height) \ 2))
            ' The tooltip is reached at the default point near the cell's top-left corner.
            Assert.Equal("from the south", HoverPopup(grid, 3, 1, 10, 8))
            Dim header As RectangleF = CType(Invoke(grid, "GetCellBounds", 3, 0), RectangleF)
            ' The row error mark sits in the row header and is reached 11 pixels left of the
            ' header cell's right edge, halfway down.
            Assert.Equal("row incomplete", HoverPopup(grid, 3, 0, CInt(header.Width) - 11, CInt(header.Height) \ 2))
            ' A plain cell shows nothing.
            Assert.Null(HoverPopup(grid, 2, 3, 10, 8))
            ' After the hover on the plain cell, the popup is hidden.
            Assert.False(CType(Field(grid, "CommentIcon"), PictureBox).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub FormatsShapeTheShownValues()
        Using form As New Form()
            ' The grid has rows 1 to 2 and columns 1 to 3.
            Dim grid As grdView = SmallGrid(form, 2, 3)
            Dim shown As New Dictionary(Of String, String)
            ' The value each cell was last painted with is kept under "row,col", so every check
            ' reads what the most recent paint drew.
            AddHandler grid.CellPainting, Sub(s, e) shown(e.Row & "," & e.Col) = CStr(e.Value)
            Dim de As New Globalization.CultureInfo("de-DE")
            ' With de-DE, "," is the decimal separator, so the stored "1234,5" is formatted as the
            ' number it names.
            grid.FormatProvider = de
            grid.Cell(1, 1).Value = "1234,5" : grid.Cell(2, 1).Value = "7"
            grid.Cell(1, 2).Value = "2026-03-20"
            grid.Cell(1, 3).Value = "2026-03-20"
            grid.Cell(2, 3).Value = "soon"
            ' Three formats go into the file, and each SetCellFormat call takes its own ID. They
            ' are a number format for (1, 1) and (2, 1), a custom date format for (1, 2), and the
            ' Calendar cell type for column 3.
            Reload(grid, Sub(doc)
                             SetCellFormat(doc, "FormatString", "#,##0.00", 1, 1, 2, 1)
                             SetCellFormat(doc, "FormatString", "dd/MM/yyyy", 1, 2)
                             SetCellFormat(doc, "CellType", "Calendar", 1, 3, 2, 3)
                         End Sub)
            ' OwnerDraw is turned on before the repaint that fills the shown dictionary.
            grid.OwnerDraw = True
            grid.Refresh()
            ' Format strings go through FormatProvider; the stored values stay as they were.
            Assert.Equal("1.234,50", shown("1,1"))
            ' "7" becomes "7,00" because the format forces two decimals, written with the de-DE
            ' comma.
            Assert.Equal("7,00", shown("2,1"))
            ' In a custom format "/" stands for the culture's date separator, so de-DE shows dots.
            Assert.Equal("20.03.2026", shown("1,2"))
            Assert.Equal("1234,5", grid.Cell(1, 1).Value)
            ' Calendar cells without a format show their date with the DateSeparator.
            Assert.Equal("2026-03-20", shown("1,3"))
            ' Setting DateSeparator repaints the Calendar cell with the new separator, with no
            ' Refresh call here.
            grid.DateSeparator = DateSeparator.Slash
            Assert.Equal("2026/03/20", shown("1,3"))
            grid.DateSeparator = DateSeparator.Dot
            Assert.Equal("2026.03.20", shown("1,3"))
            ' "soon" is not a date, so it is shown as it is.
            Assert.Equal("soon", shown("2,3"))

            grid.FormatProvider = Globalization.CultureInfo.InvariantCulture
            ' Under the invariant culture "." is the decimal separator, so the stored text is
            ' rewritten as "1234.5" to stay a number. The output uses "," for grouping.
            grid.Cell(1, 1).Value = "1234.5"
            grid.Refresh()
            Assert.Equal("1,234.50", shown("1,1"))

            ' The in-cell editor takes the DecimalSeparator.
            grid.DecimalSeparator = DecimalSeparator.Comma
            grid.SelectCell(2, 1)
            Assert.True(grid.BeginEdit())
            ' _dropEditor is the MaskedEditControl that edits the cell. It takes "," from
            ' DecimalSeparator.Comma even though the FormatProvider is now invariant.
            Assert.Equal(",", CType(Field(grid, "_dropEditor"), MaskedEditControl).DecimalSeparator)
            ' CancelEdit closes the editor without writing anything back to the cell.
            grid.CancelEdit()
        End Using
    End Sub

#End Region

#Region " Rules "

    ''' <summary>Which of a column's values (in row order) read as true: "01001".</summary>
    Private Shared Function Trues(ByVal grid As grdView, ByVal col As Integer) As String
        ' Only "true" in any letter case gives "1". For example, "true,False,,TRUE,x" gives
        ' "10010".
        Dim marks As String = ""
        For Each v As String In ColumnText(grid, col).Split(","c)
            marks &= If(String.Equals(v, "true", StringComparison.OrdinalIgnoreCase), "1", "0")
        Next
        Return marks
    End Function

    <Fact>
    Public Sub SortComparersFollowTheColumnsSortType()
        Using form As New Form()
            ' The grid has rows 1 to 5 and columns 1 to 4.
            Dim grid As grdView = SmallGrid(form, 5, 4)
            ' Each column mixes values its sort type can read with values it cannot: "n/a" among
            ' the numbers, "someday" among the dates, "" and "x" among the booleans, and mixed
            ' case in the text.
            Fill(grid, "7|2026-02-01|true|b;n/a|2025-12-24|False|B;-1.5|someday||a;12|2026-03-01|TRUE|D;0.25|2026-01-09|x|c")
            ' Columns 1 to 4 get ByNumeric, ByDate, ByBoolean and ByStringNoCase, because the
            ' sortTypes list starts at column 0.
            Reload(grid, "", "", "ByNumeric", "ByDate", "ByBoolean", "ByStringNoCase")
            ' Numbers by value; what is no number gathers before them ascending, after them descending.
            grid.Sort(1, SortOrder.Ascending)
            ' "n/a" is the only value that is not a number; it comes first ascending and last
            ' descending.
            Assert.Equal("n/a,-1.5,0.25,7,12", ColumnText(grid, 1))
            grid.Sort(1, SortOrder.Descending)
            Assert.Equal("12,7,0.25,-1.5,n/a", ColumnText(grid, 1))
            ' Dates by date, the same way.
            grid.Sort(2, SortOrder.Ascending)
            Assert.Equal("someday,2025-12-24,2026-01-09,2026-02-01,2026-03-01", ColumnText(grid, 2))
            grid.Sort(2, SortOrder.Descending)
            Assert.Equal("2026-03-01,2026-02-01,2026-01-09,2025-12-24,someday", ColumnText(grid, 2))
            ' Booleans: only "True" in any case counts as true; true rows go last ascending.
            grid.Sort(3, SortOrder.Ascending)
            ' Rows 1 and 4 hold "true" and "TRUE". "False", "" and "x" all count as false, so
            ' ascending the two true rows come last: "00011".
            Assert.Equal("00011", Trues(grid, 3))
            grid.Sort(3, SortOrder.Descending)
            Assert.Equal("11000", Trues(grid, 3))
            ' Text without case: letters in order whatever their case.
            grid.Sort(4, SortOrder.Ascending)
            ' Lower-casing after the sort makes the check independent of how "b" and "B" are
            ' ordered against each other.
            Assert.Equal("abbcd", ColumnText(grid, 4).Replace(",", "").ToLower())

            ' With a sub-column, each run of equal values in the first column is sorted by the
            ' second, the last run too; the new-entry row stays last.
            Fill(grid, "3|||b;2|||a;9|||c;1|||a;10|||b")
            ' The entry row added here must stay at the end of the sorted column; it shows as the
            ' trailing empty item.
            grid.AllowUserToAddRows = True
            ' The rows are sorted by column 4 ascending, then by column 1 descending within each
            ' letter, numerically because column 1 is ByNumeric. Letter a has 2 and 1, b has 3 and
            ' 10, and c has 9, giving 2, 1, 10, 3, 9. A text comparison would have put 3 before
            ' 10.
            grid.Sort(4, SortOrder.Ascending, 1, SortOrder.Descending)
            Assert.Equal("a,a,b,b,c,", ColumnText(grid, 4))
            Assert.Equal("2,1,10,3,9,", ColumnText(grid, 1))
        End Using
    End Sub

    <Fact>
    Public Sub MergedRangesAreCheckedAndFollowRowChanges()
        Using form As New Form()
            ' The grid has rows 1 to 6 and columns 1 to 3.
            Dim grid As grdView = SmallGrid(form, 6, 3)
            Dim codes As New List(Of Integer)
            ' ErrorInfo codes are collected in the order they are raised.
            AddHandler grid.ErrorInfo, Sub(s, e) codes.Add(e.ErrorCode)

            ' Refused ranges: outside the grid, reversed, across the header or the frozen rows.
            grid.MergeCells(1, 1, 9, 1)
            grid.MergeCells(3, 2, 2, 2)
            grid.MergeCells(0, 1, 2, 1)
            ' FrozenRows can be set only through the file, and Reload keeps the grid's cells as
            ' they were.
            Reload(grid, "<FrozenRows>1</FrozenRows>")
            grid.MergeCells(1, 1, 2, 1)
            ' Each refused call raises one code, in this order. 601 is for a range that runs past
            ' the last row (row 9 of 6). 608 is for a first row after the last row. 606 is for a
            ' range starting in header row 0. 607, once FrozenRows is 1, is for a range that
            ' reaches into the frozen row.
            Assert.Equal({601, 608, 606, 607}, codes.ToArray())
            ' A single cell is no range and raises nothing.
            grid.MergeCells(9, 9, 9, 9)
            Assert.Equal(4, codes.Count)
            ' Nothing is merged yet, so (3, 1) is a block of its own.
            Assert.Equal("3,1:3,1", BlockAt(grid, 3, 1))

            ' The merged block covers rows 3 to 4 and columns 1 to 2.
            grid.MergeCells(3, 1, 4, 2)
            Assert.Equal("3,1:4,2", BlockAt(grid, 4, 2))
            ' Rows inserted above move the block, inside it lengthen it.
            grid.InsertRows(2, 1)
            ' One row inserted at 2, above the block, shifts the block down by one to rows 4 to 5.
            Assert.Equal("4,1:5,2", BlockAt(grid, 4, 1))
            grid.InsertRows(5, 2)
            ' Two rows inserted at 5, inside the block, lengthen it to rows 4 to 7.
            Assert.Equal("4,1:7,2", BlockAt(grid, 4, 1))
            ' Deleting rows inside shortens it; sorting refuses while body cells are merged.
            grid.DeleteRows(5, 2)
            ' Deleting rows 5 and 6, inside the block, shortens it back to rows 4 to 5.
            Assert.Equal("4,1:5,2", BlockAt(grid, 4, 1))
            grid.Cell(2, 3).Value = "z" : grid.Cell(6, 3).Value = "a"
            grid.Sort(3, SortOrder.Ascending)
            ' In an ascending sort, row 2's "z" would have moved below row 6's "a", so the
            ' unchanged cell shows that the sort did nothing.
            Assert.Equal("z", grid.Cell(2, 3).Value)
            ' Deleting its first row dissolves it.
            grid.DeleteRows(4, 1)
            ' With row 4 gone, both former block cells stand alone.
            Assert.Equal("4,1:4,1", BlockAt(grid, 4, 1))
            Assert.Equal("4,2:4,2", BlockAt(grid, 4, 2))

            ' Deleting columns left of the sorted one moves its marker along, out of the header
            ' block that the deletion cut short.
            Dim wide As grdView = SmallGrid(form, 2, 5)
            ' On a second grid, with two data rows and five data columns, header row 0 is merged
            ' into two blocks: columns 1 to 2 and columns 3 to 4.
            wide.MergeCells(0, 1, 0, 2)
            wide.MergeCells(0, 3, 0, 4)
            wide.Sort(4, SortOrder.Ascending)
            ' Field returns an Object, so MinSize, Row and Column are resolved at run time. After
            ' sorting by column 4, the marker is at column 3, the first column of that column's
            ' header block.
            Dim marker As Object = Field(wide, "_cursorState").MinSize
            Assert.Equal("0,3", marker.Row & "," & marker.Column)
            ' Deleting columns 2 and 3 removes one column from each block. The first block keeps
            ' only column 1, and the old column 4 becomes column 2, where the marker ends up.
            wide.DeleteCols(2, 2)
            marker = Field(wide, "_cursorState").MinSize
            Assert.Equal("0,2", marker.Row & "," & marker.Column)

            ' A bound grid takes no merges.
            grid.DataSource = Fruit()
            ' Binding replaces the rows with Fruit's; after MergeCells, (1, 1) is still a block of
            ' its own.
            grid.MergeCells(1, 1, 2, 1)
            Assert.Equal("1,1:1,1", BlockAt(grid, 1, 1))
        End Using
    End Sub

    <Fact>
    Public Sub XmlRoundTripKeepsEverySetting()
        Using form As New Form()
            ' The grid has rows 1 to 5 and columns 1 to 3.
            Dim grid As grdView = SmallGrid(form, 5, 3)
            Fill(grid, "Apples|12|a,b;Pears|7|;Plums||x")
            ' A 4 by 4 gold image with one red pixel goes into the grid's ImageList, so a cell can
            ' refer to image index 0.
            Dim pic As New Bitmap(4, 4)
            Using g As Graphics = Graphics.FromImage(pic)
                g.Clear(Color.Gold)
            End Using
            pic.SetPixel(1, 1, Color.Red)
            grid.ImageList = New ImageList()
            grid.ImageList.Images.Add(pic)
            Dim file As String = TempFile(".xml")
            Try
                ' The file is saved first and then edited by hand, so every added setting comes
                ' from the file, not from properties.
                grid.SaveFile(file)
                Dim doc As New XmlDocument()
                doc.Load(file)
                Dim root As XmlElement = doc.DocumentElement
                Dim gridNode As XmlNode = root.SelectSingleNode("Grid")
                ' Window and ActiveCell are removed because new ones with other values are
                ' appended below; keeping the old ones would leave two of each.
                gridNode.RemoveChild(gridNode.SelectSingleNode("Window"))
                gridNode.RemoveChild(gridNode.SelectSingleNode("ActiveCell"))
                ' Many grid settings are appended at the end of the Grid element. Their position
                ' does not matter, because Canon sorts children before comparing.
                AddXml(gridNode, "<FixedRows>2</FixedRows><FixedCols>2</FixedCols><FrozenRows>1</FrozenRows><FrozenCols>1</FrozenCols>" &
                    "<Editable>False</Editable><AllowUserResizing>Columns</AllowUserResizing><AllowBigSelection>False</AllowBigSelection>" &
                    "<AllowSelection>False</AllowSelection><SelectionMode>ByRow</SelectionMode><UseBackColorAlternate>True</UseBackColorAlternate>" &
                    "<BackColorAlternate>#FF00</BackColorAlternate><BackColorBkg>#FF0000</BackColorBkg><BackColorFrozen>#FFFF</BackColorFrozen>" &
                    "<BackColorSel>#FF00FF</BackColorSel><ForeColorFixed>#80</ForeColorFixed><ForeColorFrozen>#8000</ForeColorFrozen>" &
                    "<ForeColorSel>#800000</ForeColorSel><GridColor>#C0C0C0</GridColor><GridLines>Horizontal</GridLines><ScrollBars>Vertical</ScrollBars>" &
                    "<CacheIncrement>7</CacheIncrement><DefaultRowHeight>25</DefaultRowHeight><DefaultColWidth>90</DefaultColWidth>" &
                    "<BorderStyle>FixedSingle</BorderStyle><FocusRect>ByRow</FocusRect><HighLight>Never</HighLight><ScrollBarStyle>Flat</ScrollBarStyle>" &
                    "<SheetBorder>True</SheetBorder><SheetBorderColor>#FF</SheetBorderColor><PicturesOver>True</PicturesOver>" &
                    "<ShowComboButton>Focus</ShowComboButton><EnterKeyBehavior>NextRow</EnterKeyBehavior><TabKeyBehavior>NextCol</TabKeyBehavior>" &
                    "<ExtendLastCol>True</ExtendLastCol><Ellipsis>True</Ellipsis><WrapText>True</WrapText><DateFormat>MDY</DateFormat>" &
                    "<ShowHeaderAutoText>Both</ShowHeaderAutoText><HighlightHeaders>False</HighlightHeaders><ShowRowErrors>False</ShowRowErrors>" &
                    "<ShowCellErrors>False</ShowCellErrors><ShowCellToolTips>False</ShowCellToolTips><ShowCommentIndicator>False</ShowCommentIndicator>" &
                    "<ShowResizeTips>False</ShowResizeTips><AllowUserSort>True</AllowUserSort><AllowUserReorder>Both</AllowUserReorder>" &
                    "<ButtonLocked>True</ButtonLocked><AutoGenerateColumns>False</AutoGenerateColumns><AllowUserToAddRows>True</AllowUserToAddRows>" &
                    "<AllowUserToDeleteRows>True</AllowUserToDeleteRows><AutoClipboard>False</AutoClipboard><ShowSortIndicator>False</ShowSortIndicator>" &
                    "<CommentIndicatorColor>#FF00</CommentIndicatorColor><CommentIndicatorSize>7</CommentIndicatorSize>" &
                    "<DateSeparator>Slash</DateSeparator><DecimalSeparator>Comma</DecimalSeparator><LanguageConfig>lang.ini</LanguageConfig>" &
                    "<ShowRowHeaderImage>False</ShowRowHeaderImage><ThemeStyle>Flat</ThemeStyle><ThemeColor>CustomColor</ThemeColor>" &
                    "<ThemeCustomColorFrom>#FF</ThemeCustomColorFrom><ThemeCustomColorTo>#FF00</ThemeCustomColorTo><OwnerDraw>True</OwnerDraw>" &
                    "<ShowContextMenu>False</ShowContextMenu><ApplySelectionToImage>True</ApplySelectionToImage>" &
                    "<SortIndicator1 Order=""Descending"" Row=""1"" Col=""3"">3</SortIndicator1><Window TopRow=""3"" LeftCol=""3"" />" &
                    "<ActiveCell Row=""4"" Col=""3"" />")
                AddXml(root.SelectSingleNode("PageSetup"), "<Landscape>True</Landscape><Zoom>80</Zoom><DocumentName>Stock</DocumentName><LeftHeader>Fruit</LeftHeader><PrintRowsFrom>2</PrintRowsFrom>")
                ' New Columns, Rows and Borders elements are created and placed after PageSetup,
                ' ComboBoxes and Formats respectively.
                root.InsertAfter(doc.CreateElement("Columns"), root.SelectSingleNode("PageSetup"))
                ' Column 2 is hidden and sorts ByDate. Column 3 has its own width, alignment,
                ' combo 1, name and button lock.
                AddXml(root.SelectSingleNode("Columns"),
                    "<Column Col=""2""><Width>80</Width><Hidden>True</Hidden><Locked>False</Locked><FixedAlignment>CenterCenter</FixedAlignment><ComboID>-1</ComboID><DateStyle>flexDate</DateStyle><SortType>ByDate</SortType></Column>" &
                    "<Column Col=""3""><Width>120</Width><Hidden>False</Hidden><Locked>True</Locked><FixedAlignment>RightTop</FixedAlignment><ComboID>1</ComboID><DateStyle>flexTime</DateStyle><SortType>ByNumeric</SortType><Name>Qty</Name><ButtonLocked>True</ButtonLocked></Column>")
                ' Combo ID 1, which column 3's ComboID refers to, holds two items.
                AddXml(root.SelectSingleNode("ComboBoxes"), "<ComboBox ID=""1"" AutoComplete=""True"" DropDownStyle=""DropDown"" DropDownWidth=""300"" MaxDropDownItems=""6"" Sorted=""False""><Item>one</Item><Item>two</Item></ComboBox>")
                root.InsertAfter(doc.CreateElement("Rows"), root.SelectSingleNode("ComboBoxes"))
                ' The text of each Row element is its row number. Row 3 gets a height; row 5 is
                ' hidden and locked and has error text and a tag.
                AddXml(root.SelectSingleNode("Rows"), "<Row Height=""30"">3</Row><Row Hidden=""True"" Locked=""True"" ErrorText=""bad row"" Tag=""t1"">5</Row>")
                root.InsertAfter(doc.CreateElement("Borders"), root.SelectSingleNode("Formats"))
                ' TTL 1 matches the single border, whose ID is 1 and which one cell uses.
                CType(root.SelectSingleNode("Borders"), XmlElement).SetAttribute("TTL", "1")
                AddXml(root.SelectSingleNode("Borders"), "<Border ID=""1"" Left=""Thin"" LeftColor=""#FF"" Top=""Thick"" Bottom=""Dot"" DiagonalUp=""Thin"" RefCount=""1"" />")
                ' Cell (2, 2) is in the saved file because it holds "7". It gets image 0, border
                ' 1, and error, tooltip, comment and tag text.
                Dim cell As XmlElement = CType(root.SelectSingleNode("Cells/Cell[@Row='2' and @Col='2']"), XmlElement)
                cell.SetAttribute("Image", "0") : cell.SetAttribute("Border", "1") : cell.SetAttribute("ErrorText", "err")
                cell.SetAttribute("ToolTipText", "tip") : cell.SetAttribute("CommentText", "note") : cell.SetAttribute("Tag", "tag")
                doc.Save(file)

                Using form2 As New Form()
                    Dim copy As grdView = ShowGrid(form2)
                    ' The copy gets an ImageList before OpenFile, as the original grid had one.
                    copy.ImageList = New ImageList()
                    copy.OpenFile(file)
                    Dim again As New XmlDocument()
                    ' Saved removes the copy's Modified stamp, and the in-memory edited root loses
                    ' its own stamp next, so neither side has one when compared.
                    again.LoadXml(Saved(copy))
                    Dim stamp As XmlNode = root.SelectSingleNode("Document/Modified")
                    stamp.ParentNode.RemoveChild(stamp)
                    ' Canon ignores element and attribute order, so the check is that the copy
                    ' writes back the same settings and values as the edited file.
                    Assert.Equal(Canon(root), Canon(again.DocumentElement))
                End Using
            Finally
                System.IO.File.Delete(file)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CsvQuotesAsItsCodeDoesAndLeavesOutHiddenAndNewRows()
        Using form As New Form()
            ' The grid has rows 1 to 4 and columns 1 to 3.
            Dim grid As grdView = SmallGrid(form, 4, 3)
            ' Row 1 holds "a,b", say "hi" and "plain". Row 2 holds "x",y, a value containing a
            ' line feed, and "". Row 3 holds keep, me and out. Row 4 holds "end" and two empty
            ' cells.
            Fill(grid, "a,b|say ""hi""|plain;""x"",y|two" & vbLf & "lines|;keep|me|out;end||")
            Reload(grid, Sub(doc)
                             ' Passing an empty string adds nothing to ComboBoxes.
                             AddXml(doc.DocumentElement.SelectSingleNode("ComboBoxes"), "")
                             Dim rows As XmlElement = doc.CreateElement("Rows")
                             ' The file's new Rows element hides row 3.
                             rows.InnerXml = "<Row Hidden=""True"">3</Row>"
                             doc.DocumentElement.InsertAfter(rows, doc.DocumentElement.SelectSingleNode("ComboBoxes"))
                             ' AddSettings writes a Column element for column 3, index 3 of the
                             ' list, which is then set to hidden. Its ByString type serves only to
                             ' give the element a value.
                             AddSettings(doc, "", {"", "", "", "ByString"})
                             CType(doc.SelectSingleNode("//Column[@Col='3']/Hidden"), XmlElement).InnerText = "True"
                         End Sub)
            ' The entry row added here shows that the export leaves it out.
            grid.AllowUserToAddRows = True
            Dim file As String = TempFile(".csv")
            Try
                ' Hidden rows and columns come along only when asked; the new-entry row never does.
                Assert.True(grid.ExportToCSV(file, False, False, True))
                ' Fields containing commas, quotes or a line feed are quoted, with inner quotes
                ' doubled, so say "hi" becomes "say ""hi""". The line feed stays inside its quoted
                ' field, and only the line ends are CRLF.
                Assert.Equal("""a,b"",""say """"hi"""""",plain" & vbCrLf & """""""x"""",y"",""two" & vbLf & "lines""," & vbCrLf &
                             "keep,me,out" & vbCrLf & "end,,", System.IO.File.ReadAllText(file))
                ' Commas, quotes and line breaks get quotes (inner quotes doubled). The shorter
                ' export replaces the file whole.
                Assert.True(grid.ExportToCSV(file))
                ' Without the flag, row 3 and column 3 drop out, leaving two fields on each of
                ' three lines.
                Assert.Equal("""a,b"",""say """"hi""""""" & vbCrLf & """""""x"""",y"",""two" & vbLf & "lines""" & vbCrLf & "end,", System.IO.File.ReadAllText(file))
            Finally
                System.IO.File.Delete(file)
            End Try
            ' A path made of spaces makes the export return False.
            Assert.False(grid.ExportToCSV("  "))
        End Using
    End Sub

    <Fact>
    Public Sub RowAndColumnChangesKeepTheHeadersAndCheckTheirArguments()
        Using form As New Form()
            ' The grid has rows 0 to 3 and columns 0 to 2.
            Dim grid As grdView = SmallGrid(form, 3, 2)
            Dim codes As New List(Of Integer)
            AddHandler grid.ErrorInfo, Sub(s, e) codes.Add(e.ErrorCode)
            grid.AddItem("x", 9)
            grid.RemoveItem(4)
            grid.InsertRows(1, 0)
            grid.DeleteCols(5, 1)
            grid.AddCol(-2)
            ' Each of the five calls above is refused and raises one code. Row 9 and row 4 lie
            ' past the last row, 3. A count of 0 gives 609. Column 5 is past column 2, and -2 is
            ' below 0.
            Assert.Equal({601, 601, 609, 601, 601}, codes.ToArray())
            ' Fields beyond the last column are dropped.
            grid.AddItem("h" & vbTab & "a" & vbTab & "b" & vbTab & "c")
            ' Four fields meet three columns: "h", "a" and "b" go to columns 0 to 2 of the new row
            ' 4, and "c" is dropped. The column count stays 3.
            Assert.Equal("b", grid.Cell(4, 2).Value)
            Assert.Equal(3, ColCount(grid))

            ' Deleting a header row or the row-header column shrinks that header only.
            grid.DeleteRows(0, 1)
            ' Removing the only header row brings _firstRow to 0, while the header column still
            ' starts data at column 1.
            Assert.Equal(0, CInt(Field(grid, "_firstRow")))
            Assert.Equal(1, CInt(Field(grid, "_firstColumn")))
            grid.RemoveCol(0)
            ' Removing column 0 does the same for columns, leaving _firstColumn at 0.
            Assert.Equal(0, CInt(Field(grid, "_firstColumn")))
            Assert.Equal(0, CInt(Field(grid, "_firstRow")))
            ' "a" was in row 4, column 1; each removal shifted it by one, which puts it at (3, 0).
            Assert.Equal("a", grid.Cell(3, 0).Value)

            ' A bound grid takes its rows from the list only.
            grid.DataSource = Fruit()
            grid.AddItem(vbTab & "Kiwis")
            grid.RemoveItem(1)
            grid.InsertRows(1, 1)
            ' AddItem, RemoveItem and InsertRows change nothing, so the row count stays at the 4
            ' that binding Fruit gave.
            Assert.Equal(4, RowCount(grid))
        End Using
    End Sub

#End Region

End Class
