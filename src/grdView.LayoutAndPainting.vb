Partial Public Class grdView
    Inherits Control

#Region " Layout and paint state "

    ''' <summary>
    ''' Text rectangle of the cell being painted. PaintCell sets it inside the cell margins, and
    ''' DrawCellImage narrows it beside a picture unless pictures lie over the text.
    ''' </summary>
    Private _textBounds As RectangleF
    Private _gridLines As GridLines
    Private _gridLineWidth As Integer
    Private _gridLineColor As Color
    ''' <summary>Side of the check box drawn in CheckBox cells.</summary>
    Private ReadOnly _checkBoxSize As Integer = 13
    ''' <summary>Space between a cell's edges and its text.</summary>
    Private ReadOnly _cellMargin As Integer = 2
    ''' <summary>Space on each side of a cell picture.</summary>
    Private ReadOnly _imageMargin As Integer = 2
    ''' <summary>Last points drawn by DrawVerticalDashes and DrawHorizontalDashes.</summary>
    Private _verticalDashPoint As Point
    Private _horizontalDashPoint As Point
    ''' <summary>
    ''' Clip of the cell being painted: its bounds cut to the visible part of its area of the grid.
    ''' _textClip is the same less the grid line at the right and bottom.
    ''' </summary>
    Private _cellClip As RectangleF
    Private _textClip As RectangleF
    ''' <summary>Where the last drop marker was drawn; empty when none is shown.</summary>
    Private _dropMarkerBounds As Rectangle

#End Region

#Region " Layout "

    ''' <summary>
    ''' Places the grid inside the border, sizes the scroll bar panels, lays out the scroll bars
    ''' and repaints. OnResize calls it.
    ''' </summary>
    Private Sub UpdateLayout()
        Dim border As Integer
        ' New creates the window handle before InitializeControls makes the bars, and on Mono
        ' that can already bring a resize; the layout waits for the next one.
        If _verticalScrollBar Is Nothing Then Exit Sub
        Select Case _borderStyle
            Case GridBorderStyle.Fixed3D
                border = 2
            Case GridBorderStyle.FixedSingle
                border = 1
        End Select
        _gridBounds = Rectangle.FromLTRB(border, border, Math.Max(border, ClientRectangle.Width - border), Math.Max(border, ClientRectangle.Height - border))

        ' Each bar sits inside its panel next to the control's border, which the panel paints.
        _verticalScrollBar.Width = SystemInformation.VerticalScrollBarWidth
        _verticalScrollBar.Location = New Point(0, border)
        _topPanel.Width = _verticalScrollBar.Width + border
        _horizontalScrollBar.Height = SystemInformation.HorizontalScrollBarHeight
        _horizontalScrollBar.Location = New Point(border, 0)
        _horizontalScrollPanel.Height = _horizontalScrollBar.Height + border
        _cornerPanel.Size = New Size(_topPanel.Width, _horizontalScrollPanel.Height)

        UpdateScrollBars()

        If _autoRedraw Then RedrawGrid(True)
    End Sub

    ''' <summary>
    ''' Top of a display row, counted from _gridBounds.Y. Rows up to the first scrollable row are
    ''' laid out from row 0; later rows from _scrollTopRow, so a row scrolled out above gets a top
    ''' above the scrollable area. Hidden rows take no space.
    ''' </summary>
    Private Function GetRowTop(ByVal row As Integer) As Integer
        Return TrackStart(True, row)
    End Function

    ''' <summary>
    ''' Left edge of a display column, counted from _gridBounds.X, laid out as GetRowTop lays out
    ''' rows.
    ''' </summary>
    Private Function GetColumnLeft(ByVal col As Integer) As Integer
        Return TrackStart(False, col)
    End Function

    ''' <summary>Height of all rows that are not hidden.</summary>
    Private Function GetGridHeight() As Integer
        Return ShownLength(True, 0, _rowCount)
    End Function

    ''' <summary>Width of all columns that are not hidden.</summary>
    Private Function GetGridWidth() As Integer
        Return ShownLength(False, 0, _columnCount)
    End Function

    ''' <summary>
    ''' True when rows from row to the last one fit below the fixed rows in ClientBounds, that is
    ''' when row can be the top scrolled row with nothing left below the view.
    ''' </summary>
    Private Function ShowRow(ByVal row As Integer) As Boolean
        Return GetRowTop(_firstRow + _fixedRowCount) + ShownLength(True, row, _rowCount) <= ClientBounds.Height
    End Function

    ''' <summary>The column counterpart of ShowRow.</summary>
    Private Function ShowCol(ByVal col As Integer) As Boolean
        Return GetColumnLeft(_firstColumn + _fixedColumnCount) + ShownLength(False, col, _columnCount) <= ClientBounds.Width
    End Function

    ''' <summary>
    ''' Last display row with any part inside ClientBounds, walking the fixed rows and then the
    ''' rows from _scrollTopRow. When all rows fit it is the last row, which may be hidden; -1
    ''' when the grid has no rows.
    ''' </summary>
    Private Function GetLastVisibleRow() As Integer
        Return LastShownTrack(True)
    End Function

    ''' <summary>The column counterpart of GetLastVisibleRow.</summary>
    Private Function GetLastVisibleColumn() As Integer
        Return LastShownTrack(False)
    End Function

    ''' <summary>
    ''' True when the whole row lies inside ClientBounds in the current scroll position. The top
    ''' scrolled row always counts as in view, so a row taller than the view can still be
    ''' scrolled to.
    ''' </summary>
    Private Function IsRowInView(ByVal row As Integer) As Boolean
        Return IsTrackInView(True, row)
    End Function

    ''' <summary>The column counterpart of IsRowInView.</summary>
    Private Function IsColumnInView(ByVal col As Integer) As Boolean
        Return IsTrackInView(False, col)
    End Function

    ''' <summary>False for a row the user has hidden.</summary>
    Private Function IsRowVisible(ByVal row As Integer) As Boolean
        Return Not _rows(_rowOrder(row)).IsHidden
    End Function

    ''' <summary>False for a column the user has hidden.</summary>
    Private Function IsColumnVisible(ByVal col As Integer) As Boolean
        Return Not _columns(_columnOrder(col)).IsHidden
    End Function

    ''' <summary>True for a row the user has hidden.</summary>
    Private Function IsRowHidden(ByVal row As Integer) As Boolean
        Return _rows(_rowOrder(row)).IsHidden
    End Function

    ' The row and column members above and in hit testing share one implementation each, on
    ' the rows (vertical) or the columns: a row's size is its Width, a column's its Height.

    Private Function TrackLength(ByVal vertical As Boolean, ByVal index As Integer) As Integer
        Return If(vertical, _rows(_rowOrder(index)).Width, _columns(_columnOrder(index)).Height)
    End Function

    Private Function FirstScrollTrack(ByVal vertical As Boolean) As Integer
        Return If(vertical, _firstRow + _fixedRowCount, _firstColumn + _fixedColumnCount)
    End Function

    Private Function ScrollStartTrack(ByVal vertical As Boolean) As Integer
        Return If(vertical, _scrollTopRow, _scrollLeftColumn)
    End Function

    ''' <summary>Summed size of the tracks from first up to, not including, upTo that are not hidden.</summary>
    Private Function ShownLength(ByVal vertical As Boolean, ByVal first As Integer, ByVal upTo As Integer) As Integer
        Dim i As Integer
        Dim total As Integer
        For i = first To upTo - 1
            If Not If(vertical, _rows(_rowOrder(i)).IsHidden, _columns(_columnOrder(i)).IsHidden) Then total += TrackLength(vertical, i)
        Next
        Return total
    End Function

    ''' <summary>GetRowTop and GetColumnLeft.</summary>
    Private Function TrackStart(ByVal vertical As Boolean, ByVal index As Integer) As Integer
        Dim firstScroll As Integer = FirstScrollTrack(vertical)
        Dim scrollStart As Integer = ScrollStartTrack(vertical)
        If index <= firstScroll Then Return ShownLength(vertical, 0, Math.Min(index, If(vertical, _rowCount, _columnCount)))
        If index >= scrollStart Then Return TrackStart(vertical, firstScroll) + ShownLength(vertical, scrollStart, Math.Min(index, If(vertical, _rowCount, _columnCount)))
        Return TrackStart(vertical, firstScroll) - ShownLength(vertical, index, scrollStart)
    End Function

    ''' <summary>
    ''' The tracks in screen order in the current scroll position: the fixed ones, then those from
    ''' _scrollTopRow or _scrollLeftColumn on; hidden ones are left out.
    ''' </summary>
    Private Iterator Function ShownTracks(ByVal vertical As Boolean) As IEnumerable(Of Integer)
        Dim count As Integer = If(vertical, _rowCount, _columnCount)
        Dim i As Integer
        Do While i < count
            If i = FirstScrollTrack(vertical) AndAlso ScrollStartTrack(vertical) > i Then
                i = ScrollStartTrack(vertical)
                If i >= count Then Exit Do
            End If
            If Not If(vertical, _rows(_rowOrder(i)).IsHidden, _columns(_columnOrder(i)).IsHidden) Then Yield i
            i += 1
        Loop
    End Function

    ''' <summary>GetLastVisibleRow and GetLastVisibleColumn.</summary>
    Private Function LastShownTrack(ByVal vertical As Boolean) As Integer
        Dim edge As Integer
        For Each i As Integer In ShownTracks(vertical)
            edge += TrackLength(vertical, i)
            If edge >= If(vertical, ClientBounds.Height, ClientBounds.Width) Then Return i
        Next
        Return If(vertical, _rowCount, _columnCount) - 1
    End Function

    ''' <summary>IsRowInView and IsColumnInView.</summary>
    Private Function IsTrackInView(ByVal vertical As Boolean, ByVal index As Integer) As Boolean
        If index >= FirstScrollTrack(vertical) Then
            If index < ScrollStartTrack(vertical) Then Return False
            If index = ScrollStartTrack(vertical) Then Return True
        End If
        Return TrackStart(vertical, index) + TrackLength(vertical, index) <= If(vertical, ClientBounds.Height, ClientBounds.Width)
    End Function

#End Region

#Region " Hit testing "

    ''' <summary>
    ''' Display row under client coordinate y, or _emptyIndex outside ClientBounds and below the
    ''' last row.
    ''' </summary>
    Private Function GetRowAt(ByVal y As Integer) As Integer
        Return TrackAt(True, y)
    End Function

    ''' <summary>
    ''' Display column under client coordinate x, or _emptyIndex outside ClientBounds and right of
    ''' the last column.
    ''' </summary>
    Private Function GetColumnAt(ByVal x As Integer) As Integer
        Return TrackAt(False, x)
    End Function

    ''' <summary>
    ''' Row whose bottom edge lies within 2 pixels of client coordinate y, the row a drag there
    ''' resizes, or _emptyIndex. RowResizeEdge is set to that row's top in client coordinates.
    ''' </summary>
    Private Function GetRowResizeIndex(ByVal y As Integer) As Integer
        Return TrackResizeIndex(True, y, RowResizeEdge)
    End Function

    ''' <summary>
    ''' The column counterpart of GetRowResizeIndex; ColumnResizeEdge is set to the column's left.
    ''' </summary>
    Private Function GetColumnResizeIndex(ByVal x As Integer) As Integer
        Return TrackResizeIndex(False, x, ColumnResizeEdge)
    End Function

    ''' <summary>GetRowAt and GetColumnAt, for a client coordinate along the tracks.</summary>
    Private Function TrackAt(ByVal vertical As Boolean, ByVal position As Integer) As Integer
        Dim start As Integer = If(vertical, _gridBounds.Y, _gridBounds.X)
        If position < If(vertical, ClientBounds.Top, ClientBounds.Left) OrElse position >= If(vertical, ClientBounds.Bottom, ClientBounds.Right) Then Return _emptyIndex
        For Each i As Integer In ShownTracks(vertical)
            If position >= start AndAlso position < start + TrackLength(vertical, i) Then Return i
            start += TrackLength(vertical, i)
        Next
        Return _emptyIndex
    End Function

    ''' <summary>GetRowResizeIndex and GetColumnResizeIndex; edge is set to the found track's start.</summary>
    Private Function TrackResizeIndex(ByVal vertical As Boolean, ByVal position As Integer, ByRef edge As Integer) As Integer
        Dim start As Integer = If(vertical, _gridBounds.Y, _gridBounds.X)
        Dim finish As Integer
        Dim viewEnd As Integer = If(vertical, ClientBounds.Bottom, ClientBounds.Right)
        If position < If(vertical, ClientBounds.Top, ClientBounds.Left) OrElse position >= viewEnd Then Return _emptyIndex
        For Each i As Integer In ShownTracks(vertical)
            finish = start + TrackLength(vertical, i)
            If position >= finish - 2 AndAlso position <= finish + 2 Then
                edge = start
                Return i
            End If
            If finish > viewEnd Then Exit For
            start = finish
        Next
        Return _emptyIndex
    End Function

    ''' <summary>
    ''' Bounds of a cell in client coordinates; for a merged cell, of its whole merged range. A
    ''' range that starts above or left of the view gets bounds reaching out of it.
    ''' </summary>
    Private Function GetCellBounds(ByVal row As Integer, ByVal col As Integer) As RectangleF
        Dim firstRow As Integer = row, lastRow As Integer = row
        Dim firstCol As Integer = col, lastCol As Integer = col
        Dim i As Integer
        Dim x, y, w, h As Integer

        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
            With _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range
                firstRow = .StartRow : lastRow = .EndRow
                firstCol = .StartColumn : lastCol = .EndColumn
            End With
        End If

        ' GetRowTop gives the first scrollable row the top of the scrollable area; a range that
        ' starts on it while it is scrolled out is measured back from _scrollTopRow.
        y = GetRowTop(firstRow)
        If firstRow = _firstRow + _fixedRowCount Then
            For i = firstRow To _scrollTopRow - 1
                If Not _rows(_rowOrder(i)).IsHidden Then y -= _rows(_rowOrder(i)).Width
            Next
        End If
        x = GetColumnLeft(firstCol)
        If firstCol = _firstColumn + _fixedColumnCount Then
            For i = firstCol To _scrollLeftColumn - 1
                If Not _columns(_columnOrder(i)).IsHidden Then x -= _columns(_columnOrder(i)).Height
            Next
        End If

        For i = firstRow To lastRow
            If Not _rows(_rowOrder(i)).IsHidden Then h += _rows(_rowOrder(i)).Width
        Next
        For i = firstCol To lastCol
            If Not _columns(_columnOrder(i)).IsHidden Then w += _columns(_columnOrder(i)).Height
        Next

        Return New RectangleF(_gridBounds.X + x, _gridBounds.Y + y, w, h)
    End Function

    ''' <summary>Width of a cell, or of its whole merged range.</summary>
    Private Function CellWidth(ByVal row As Integer, ByVal col As Integer) As Integer
        Return CInt(GetCellBounds(row, col).Width)
    End Function

    ''' <summary>Height of a cell, or of its whole merged range.</summary>
    Private Function CellHeight(ByVal row As Integer, ByVal col As Integer) As Integer
        Return CInt(GetCellBounds(row, col).Height)
    End Function

    ''' <summary>
    ''' Size of value's text on one line in the cell's font. With addMargins the cell margins and
    ''' the grid line are added, giving the room the text needs in the cell.
    ''' </summary>
    Private Function MeasureText(ByVal value As Object, ByVal row As Integer, ByVal col As Integer, Optional ByVal addMargins As Boolean = False) As SizeF
        Dim measured As SizeF
        Using textFormat As New StringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.MeasureTrailingSpaces)
            Using g As Graphics = CreateGraphics()
                measured = g.MeasureString(CStr(value), CellFontOf(row, col), New SizeF(Single.MaxValue, Single.MaxValue), textFormat)
            End Using
        End Using
        If addMargins Then measured = New SizeF(measured.Width + 2 * _cellMargin + _gridLineWidth, measured.Height + 2 * _cellMargin + _gridLineWidth)
        Return measured
    End Function

    ''' <summary>
    ''' Size of value's text wrapped to the width left for text in the cell (or its merged range),
    ''' with the margins and the grid line added.
    ''' </summary>
    Private Function MeasureWrappedText(ByVal value As Object, ByVal row As Integer, ByVal col As Integer) As SizeF
        Dim measured As SizeF
        Dim room As Single = Math.Max(1, CellWidth(row, col) - 2 * _cellMargin - _gridLineWidth)
        Using g As Graphics = CreateGraphics()
            measured = g.MeasureString(CStr(value), CellFontOf(row, col), New SizeF(room, Single.MaxValue))
        End Using
        Return New SizeF(measured.Width + 2 * _cellMargin + _gridLineWidth, measured.Height + 2 * _cellMargin + _gridLineWidth)
    End Function

    ''' <summary>The cell's font: from its format when unbound, from its column when bound.</summary>
    Private Function CellFontOf(ByVal row As Integer, ByVal col As Integer) As Font
        If _currencyManager Is Nothing Then
            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont
        End If
        Return _columns(_columnOrder(col)).CellFont
    End Function

    ''' <summary>
    ''' Makes (row, col) the current cell and selection and scrolls it into view. A row or column
    ''' of -1 leaves no current cell and scrolls nothing.
    ''' </summary>
    Private Sub RestoreScrollPosition(ByVal row As Integer, ByVal col As Integer)
        SetCurrentCell(row, col)
        If row >= 0 AndAlso row < _rowCount AndAlso col >= 0 AndAlso col < _columnCount Then EnsureVisible(row, col)
    End Sub

#End Region

#Region " Painting "

    ''' <summary>
    ''' Paints the grid into DragBuffer and shows it. With redrawAll everything is painted: the
    ''' background, the border and every visible header and cell. Otherwise only the cells flagged
    ''' through CellDetails.IsVisible are painted, with the headers, whose hover and selection
    ''' marks follow the cells. Painted cells lose their flag.
    ''' </summary>
    Private Sub RedrawGrid(ByVal redrawAll As Boolean)
        If DragBuffer Is Nothing Then Exit Sub
        PaintGrid(DragBuffer.Graphics, redrawAll, Rectangle.Empty)
        If IsHandleCreated Then
            RenderDragBuffer()
        End If
    End Sub

    ''' <summary>Shows DragBuffer on the control through a Graphics of its own, released at once.</summary>
    Private Sub RenderDragBuffer()
        Using screenGraphics As Graphics = CreateGraphics()
            DragBuffer.Render(screenGraphics)
        End Using
    End Sub

    ''' <summary>
    ''' Paints headers and cells into g: all of them with redrawAll, else the flagged ones, the
    ''' headers and those meeting area. Rows and columns are walked in display order, the fixed
    ''' ones first and then the scrolled ones from _scrollTopRow and _scrollLeftColumn. A merged
    ''' range is painted once per area of the grid, from its top-left cell.
    ''' </summary>
    Private Sub PaintGrid(ByVal g As Graphics, ByVal redrawAll As Boolean, ByVal area As Rectangle)
        Dim row, col, r, c As Integer
        Dim paintRow, paintCol As Integer
        Dim lastRow As Integer = GetLastVisibleRow()
        Dim lastCol As Integer = GetLastVisibleColumn()
        Dim firstScrollRow As Integer = _firstRow + _fixedRowCount
        Dim firstScrollCol As Integer = _firstColumn + _fixedColumnCount
        Dim frozenBottom As Integer = _gridBounds.Y + GetRowTop(firstScrollRow)
        Dim frozenRight As Integer = _gridBounds.X + GetColumnLeft(firstScrollCol)
        Dim rowTop, colLeft As Integer
        Dim rowClip, colClip, bounds As RectangleF
        Dim painted As New List(Of Integer)
        Dim offset, key As Integer
        Dim doPaint As Boolean
        Dim cellsRight As Integer = _gridBounds.X
        Dim cellsBottom As Integer = _gridBounds.Y

        If redrawAll Then
            g.ResetClip()
            g.FillRectangle(New SolidBrush(_workspaceColor), ClientRectangle)
            Select Case _borderStyle
                Case GridBorderStyle.Fixed3D
                    ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken)
                Case GridBorderStyle.FixedSingle
                    g.DrawRectangle(Pens.Black, 0, 0, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
            End Select
        End If

        row = 0
        rowTop = _gridBounds.Y
        Do While row <= lastRow
            If row = firstScrollRow AndAlso _scrollTopRow > row Then
                row = _scrollTopRow
                If row > lastRow Then Exit Do
            End If
            If Not _rows(_rowOrder(row)).IsHidden AndAlso _rows(_rowOrder(row)).Width > 0 Then
                ' Fixed rows are clipped to the fixed band, scrolled rows to the part below it.
                If row < firstScrollRow Then
                    rowClip = RectangleF.FromLTRB(0, _gridBounds.Y, 0, Math.Min(frozenBottom, ClientBounds.Bottom))
                Else
                    rowClip = RectangleF.FromLTRB(0, frozenBottom, 0, ClientBounds.Bottom)
                End If

                col = 0
                colLeft = _gridBounds.X
                Do While col <= lastCol
                    If col = firstScrollCol AndAlso _scrollLeftColumn > col Then
                        col = _scrollLeftColumn
                        If col > lastCol Then Exit Do
                    End If
                    If Not _columns(_columnOrder(col)).IsHidden AndAlso _columns(_columnOrder(col)).Height > 0 Then
                        If col < firstScrollCol Then
                            colClip = RectangleF.FromLTRB(_gridBounds.X, 0, Math.Min(frozenRight, ClientBounds.Right), 0)
                        Else
                            colClip = RectangleF.FromLTRB(frozenRight, 0, ClientBounds.Right, 0)
                        End If

                        offset = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex
                        paintRow = row
                        paintCol = col
                        If offset = -1 Then
                            bounds = New RectangleF(colLeft, rowTop, _columns(_columnOrder(col)).Height, _rows(_rowOrder(row)).Width)
                        Else
                            paintRow = _mergedRanges(offset).Range.StartRow
                            paintCol = _mergedRanges(offset).Range.StartColumn
                            bounds = GetCellBounds(paintRow, paintCol)
                        End If

                        doPaint = redrawAll OrElse _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible OrElse
                                  row < _firstRow OrElse col < _firstColumn OrElse
                                  (Not area.IsEmpty AndAlso bounds.IntersectsWith(area))
                        ' A merged range is painted once for each area it shows in.
                        key = offset * 4 + CInt(IIf(row < firstScrollRow, 0, 2)) + CInt(IIf(col < firstScrollCol, 0, 1))
                        If offset <> -1 AndAlso painted.Contains(key) Then doPaint = False

                        If doPaint Then
                            If offset <> -1 Then painted.Add(key)
                            _headerBounds = bounds
                            _cellClip = RectangleF.Intersect(bounds, RectangleF.FromLTRB(colClip.Left, rowClip.Top, colClip.Right, rowClip.Bottom))
                            _textClip = RectangleF.Intersect(_cellClip, RectangleF.FromLTRB(bounds.Left, bounds.Top, bounds.Right - _gridLineWidth, bounds.Bottom - _gridLineWidth))
                            If _cellClip.Width > 0 AndAlso _cellClip.Height > 0 Then
                                If paintRow < _firstRow OrElse paintCol < _firstColumn Then
                                    PaintHeaderCell(g, paintRow, paintCol)
                                Else
                                    PaintCell(g, paintRow, paintCol)
                                End If
                            End If
                            If offset = -1 Then
                                _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = False
                            Else
                                For r = _mergedRanges(offset).Range.StartRow To _mergedRanges(offset).Range.EndRow
                                    For c = _mergedRanges(offset).Range.StartColumn To _mergedRanges(offset).Range.EndColumn
                                        _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = False
                                    Next
                                Next
                            End If
                        End If

                        colLeft += _columns(_columnOrder(col)).Height
                    End If
                    col += 1
                Loop
                cellsRight = Math.Max(cellsRight, colLeft)
                rowTop += _rows(_rowOrder(row)).Width
            End If
            row += 1
        Loop
        cellsBottom = rowTop
        g.ResetClip()

        ' Mouse drags past these limits scroll the grid or target the last visible row or column.
        ResizeLimit.X = Math.Min(cellsRight, ClientBounds.Right)
        ResizeLimit.Y = Math.Min(cellsBottom, ClientBounds.Bottom)

        If _sheetBorder AndAlso redrawAll Then
            g.DrawRectangle(New Pen(_sheetBorderColor), _gridBounds.X, _gridBounds.Y, ResizeLimit.X - _gridBounds.X - 1, ResizeLimit.Y - _gridBounds.Y - 1)
        End If
    End Sub

    ''' <summary>
    ''' Paints a fixed (header) cell into _headerBounds: the background in the ThemeStyle's look,
    ''' then the row indicator and error icon of a row header, the picture, the text and the sort
    ''' indicator. The state is Manual under the mouse, FitHeight when HighlightHeaders marks the
    ''' row or column of the selection, and FitWidth while the row or column is dragged to a new
    ''' place.
    ''' </summary>
    Private Sub PaintHeaderCell(ByRef g As Graphics, ByVal row As Integer, ByVal col As Integer)
        Dim state As HeaderState = HeaderState.Automatic
        Dim horizontal As Boolean = row < _firstRow
        Dim cellText As Object
        Dim textColor As Color
        Dim imageIndex As Integer
        Dim picAlign As PictureAlignment
        Dim arrowOrder As SortOrder = RenteTia.SortOrder.None
        Dim rowIcon As Icon = Nothing
        Dim headerFont As Font

        If _hoverCell.Width = row AndAlso _hoverCell.Height = col Then state = HeaderState.Manual
        If _highlightHeaders AndAlso IsHeaderSelected(row, col) Then state = HeaderState.FitHeight
        If IsMouseDown AndAlso ((DragMode = DragKind.ColumnHeaderDrag AndAlso horizontal AndAlso col = CurrentCell.Height) OrElse
                                (DragMode = DragKind.RowHeaderDrag AndAlso col < _firstColumn AndAlso row = CurrentCell.Width)) Then
            state = HeaderState.FitWidth
        End If

        g.SetClip(_cellClip)
        Select Case _themeStyleValue
            Case ThemeStyle.Flat
                DrawFlatHeader(g, state)
            Case ThemeStyle.Light3D
                DrawClassicHeader(g, state)
            Case ThemeStyle.Windows
                DrawThemedHeader(g, state, horizontal)
            Case Else
                DrawHeaderCell(g, state, horizontal)
        End Select

        ' Text and color as the print path chooses them.
        cellText = HeaderText(row, col)
        textColor = HeaderForeColor(row, col)
        If _currencyManager Is Nothing Then
            picAlign = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).PictureAlign
            imageIndex = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ImageIndex
        Else
            picAlign = _columns(_columnOrder(col)).PictureAlign
            imageIndex = CInt(IIf(_autoGenerateColumns, _columns(_columnOrder(col)).Indent, _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ImageIndex))
        End If

        _textBounds = RectangleF.FromLTRB(_headerBounds.Left + _cellMargin, _headerBounds.Top + _cellMargin, _headerBounds.Right - _gridLineWidth - _cellMargin, _headerBounds.Bottom - _gridLineWidth - _cellMargin)

        ' Row header of column 0: the current row, editing and new-row indicators on the left,
        ' and the error icon of a row with error text on the right, where the mouse-move hit
        ' test looks for it.
        If col = 0 AndAlso col < _firstColumn AndAlso row >= _firstRow AndAlso ShowRowHeaders Then
            If UseLargeIndicators AndAlso _headerBounds.Width > 18 Then
                If row = _currentRow Then
                    If _isEditing Then
                        rowIcon = My.Resources.Edit
                    ElseIf HasNewRow AndAlso row = _rowCount - 1 Then
                        rowIcon = My.Resources.CurrentRowAndNew
                    Else
                        rowIcon = My.Resources.CurrentRow
                    End If
                ElseIf HasNewRow AndAlso row = _rowCount - 1 Then
                    rowIcon = My.Resources._New
                End If
                If rowIcon IsNot Nothing Then
                    g.DrawIcon(rowIcon, New Rectangle(CInt(_headerBounds.Left) + 1, CInt(_headerBounds.Top + (_headerBounds.Height - 16) / 2), 16, 16))
                End If
                _textBounds = RectangleF.FromLTRB(_headerBounds.Left + 18, _textBounds.Top, _textBounds.Right, _textBounds.Bottom)
            End If
            If ((UseLargeIndicators AndAlso _headerBounds.Width > 36) OrElse (Not UseLargeIndicators AndAlso _headerBounds.Width > 18)) AndAlso
               _headerBounds.Height >= 18 AndAlso Len(Trim(_rows(_rowOrder(row)).Caption)) > 0 Then
                g.DrawIcon(My.Resources.Err, New Rectangle(CInt(_headerBounds.Right) - 3 - 14, CInt(_headerBounds.Top + (_headerBounds.Height - 3 - 12) / 2), 12, 12))
                _textBounds = RectangleF.FromLTRB(_textBounds.Left, _textBounds.Top, _headerBounds.Right - 3 - 14 - _cellMargin, _textBounds.Bottom)
            End If
        End If

        ' Sort indicator: the cells SortColumns marked for the first and the second sort column.
        If _showSortIndicatorValue Then
            If row = _cursorState.MinSize.Width AndAlso col = _cursorState.MinSize.Height AndAlso _cursorState.MinWidth >= 0 Then
                arrowOrder = _columns(_columnOrder(_cursorState.MinWidth)).SortOrder
            ElseIf row = _cursorState.MaxSize.Width AndAlso col = _cursorState.MaxSize.Height AndAlso _cursorState.MinHeight >= 0 Then
                arrowOrder = _columns(_columnOrder(_cursorState.MinHeight)).SortOrder
            End If
            If arrowOrder = RenteTia.SortOrder.Ascending OrElse arrowOrder = RenteTia.SortOrder.Descending Then
                DrawSortArrow(g, CInt(_headerBounds.Right) - _gridLineWidth - _cellMargin - 10, CInt(_headerBounds.Top + (_headerBounds.Height - 4) / 2), 8, 4, arrowOrder)
                _textBounds = RectangleF.FromLTRB(_textBounds.Left, _textBounds.Top, _textBounds.Right - 12, _textBounds.Bottom)
            End If
        End If

        If _imageList IsNot Nothing AndAlso imageIndex >= 0 AndAlso imageIndex < _imageList.Images.Count Then
            DrawCellImage(g, row, col, _headerBounds, imageIndex, picAlign)
        End If

        If cellText IsNot Nothing AndAlso cellText.ToString.Length > 0 AndAlso _textClip.Width > 0 AndAlso _textClip.Height > 0 Then
            headerFont = CellFontOf(row, col)
            Using textFormat As New StringFormat(StringFormatFlags.NoWrap)
                Select Case _columns(_columnOrder(col)).Alignment
                    Case TextAlignment.LeftTop, TextAlignment.LeftCenter, TextAlignment.LeftBottom
                        textFormat.Alignment = StringAlignment.Near
                    Case TextAlignment.CenterTop, TextAlignment.CenterCenter, TextAlignment.CenterBottom
                        textFormat.Alignment = StringAlignment.Center
                    Case Else
                        textFormat.Alignment = StringAlignment.Far
                End Select
                Select Case _columns(_columnOrder(col)).Alignment
                    Case TextAlignment.LeftTop, TextAlignment.CenterTop, TextAlignment.RightTop
                        textFormat.LineAlignment = StringAlignment.Near
                    Case TextAlignment.LeftCenter, TextAlignment.CenterCenter, TextAlignment.RightCenter
                        textFormat.LineAlignment = StringAlignment.Center
                    Case Else
                        textFormat.LineAlignment = StringAlignment.Far
                End Select
                If _ellipsis Then textFormat.Trimming = StringTrimming.EllipsisCharacter
                g.SetClip(_textClip)
                g.DrawString(cellText.ToString, headerFont, New SolidBrush(textColor), _textBounds, textFormat)
            End Using
        End If
        g.SetClip(_cellClip)
    End Sub

    ''' <summary>
    ''' True when the row of a row header, or the column of a column header, holds the current
    ''' cell or part of a selected range.
    ''' </summary>
    Private Function IsHeaderSelected(ByVal row As Integer, ByVal col As Integer) As Boolean
        If row < _firstRow AndAlso col < _firstColumn Then Return False
        If row < _firstRow Then
            If col = _currentColumn AndAlso _currentRow <> -1 Then Return True
            For Each selRange As RenteTia.CellRange In _selectedRanges
                If col >= selRange.FirstCol AndAlso col <= selRange.LastCol Then Return True
            Next
        Else
            If row = _currentRow AndAlso _currentColumn <> -1 Then Return True
            For Each selRange As RenteTia.CellRange In _selectedRanges
                If row >= selRange.FirstRow AndAlso row <= selRange.LastRow Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Draws picture imageIndex of the ImageList in bounds at the given alignment, inset by
    ''' _imageMargin; Stretch fills the cell inside its grid line. Unless ApplySelectionToImage is
    ''' set, a selected cell keeps its own back colour behind the picture. Unless PicturesOver is
    ''' set, _textBounds is narrowed so the text starts after, or ends before, a picture on the
    ''' left or right. zoomFactor scales the picture for printing.
    ''' </summary>
    Private Sub DrawCellImage(ByRef g As Graphics, ByVal row As Integer, ByVal col As Integer, ByVal bounds As RectangleF, ByVal imageIndex As Integer, ByVal align As PictureAlignment, Optional ByVal zoomFactor As Single = 1)
        Dim area As RectangleF = RectangleF.FromLTRB(bounds.Left, bounds.Top, bounds.Right - _gridLineWidth, bounds.Bottom - _gridLineWidth)
        Dim w As Single = _imageList.ImageSize.Width * zoomFactor
        Dim h As Single = _imageList.ImageSize.Height * zoomFactor
        Dim pad As Single = _imageMargin * zoomFactor
        Dim x, y As Single
        Dim target As RectangleF
        Dim ownBackColor As Color

        Select Case align
            Case PictureAlignment.LeftTop, PictureAlignment.LeftCenter, PictureAlignment.LeftBottom
                x = area.Left + pad
            Case PictureAlignment.CenterTop, PictureAlignment.CenterCenter, PictureAlignment.CenterBottom
                x = area.Left + (area.Width - w) / 2
            Case Else
                x = area.Right - pad - w
        End Select
        Select Case align
            Case PictureAlignment.LeftTop, PictureAlignment.CenterTop, PictureAlignment.RightTop
                y = area.Top + pad
            Case PictureAlignment.LeftCenter, PictureAlignment.CenterCenter, PictureAlignment.RightCenter
                y = area.Top + (area.Height - h) / 2
            Case Else
                y = area.Bottom - pad - h
        End Select
        If align = PictureAlignment.Stretch Then
            target = area
        Else
            target = New RectangleF(x, y, w, h)
        End If

        If Not _applySelectionToImageValue AndAlso row >= _firstRow AndAlso col >= _firstColumn AndAlso
           ((row = _currentRow AndAlso col = _currentColumn) OrElse IsSelectedCell(row, col)) Then
            If _currencyManager Is Nothing Then
                ownBackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
            Else
                ownBackColor = _columns(_columnOrder(col)).BackColor
            End If
            g.FillRectangle(New SolidBrush(ownBackColor), RectangleF.Intersect(area, RectangleF.Inflate(target, pad, pad)))
        End If

        g.DrawImage(_imageList.Images(imageIndex), target)

        If Not _picturesOver Then
            Select Case align
                Case PictureAlignment.LeftTop, PictureAlignment.LeftCenter, PictureAlignment.LeftBottom
                    _textBounds = RectangleF.FromLTRB(Math.Max(_textBounds.Left, x + w + pad), _textBounds.Top, _textBounds.Right, _textBounds.Bottom)
                Case PictureAlignment.RightTop, PictureAlignment.RightCenter, PictureAlignment.RightBottom
                    _textBounds = RectangleF.FromLTRB(_textBounds.Left, _textBounds.Top, Math.Min(_textBounds.Right, x - pad), _textBounds.Bottom)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Drop marker of a column move: a line from (x1, y1) to (x2, y2) with small arrow heads.
    ''' The marker drawn before is first painted over, unless skipPrevious says it is gone
    ''' already; with eraseOnly nothing new is drawn.
    ''' </summary>
    Private Sub DrawColumnDropMarker(ByRef g As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal skipPrevious As Boolean, ByVal eraseOnly As Boolean)
        EraseDropMarker(g, skipPrevious)
        If eraseOnly Then Exit Sub
        Using markerPen As New Pen(Color.Red, 2)
            g.DrawLine(markerPen, x1, y1, x2, y2)
            g.FillPolygon(Brushes.Red, New Point() {New Point(x1 - 4, y1), New Point(x1 + 4, y1), New Point(x1, y1 + 4)})
            g.FillPolygon(Brushes.Red, New Point() {New Point(x2 - 4, y2), New Point(x2 + 4, y2), New Point(x2, y2 - 4)})
        End Using
        _dropMarkerBounds = Rectangle.FromLTRB(Math.Min(x1, x2) - 5, Math.Min(y1, y2) - 5, Math.Max(x1, x2) + 5, Math.Max(y1, y2) + 5)
    End Sub

    ''' <summary>The row counterpart of DrawColumnDropMarker.</summary>
    Private Sub DrawRowDropMarker(ByRef g As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal skipPrevious As Boolean, ByVal eraseOnly As Boolean)
        EraseDropMarker(g, skipPrevious)
        If eraseOnly Then Exit Sub
        Using markerPen As New Pen(Color.Red, 2)
            g.DrawLine(markerPen, x1, y1, x2, y2)
            g.FillPolygon(Brushes.Red, New Point() {New Point(x1, y1 - 4), New Point(x1, y1 + 4), New Point(x1 + 4, y1)})
            g.FillPolygon(Brushes.Red, New Point() {New Point(x2, y2 - 4), New Point(x2, y2 + 4), New Point(x2 - 4, y2)})
        End Using
        _dropMarkerBounds = Rectangle.FromLTRB(Math.Min(x1, x2) - 5, Math.Min(y1, y2) - 5, Math.Max(x1, x2) + 5, Math.Max(y1, y2) + 5)
    End Sub

    ''' <summary>Paints the cells under the last drop marker again, unless skipPrevious.</summary>
    Private Sub EraseDropMarker(ByVal g As Graphics, ByVal skipPrevious As Boolean)
        If Not skipPrevious AndAlso Not _dropMarkerBounds.IsEmpty Then
            PaintGrid(g, False, _dropMarkerBounds)
        End If
        _dropMarkerBounds = Rectangle.Empty
    End Sub

#End Region

#Region " Printing "

    ''' <summary>
    ''' Draws page number page (from 1) of the layout PageCount made, at zoomPercent, to the print
    ''' preview (output PrintPreview, g in preview pixels) or to the printer (output Print, g of a
    ''' PrintPage event). Page pixels are measured at the screen DPI, as PageCount measures them.
    ''' The page shows the header and footer texts in their margins and, inside the margins, the
    ''' fixed rows and columns when they are printed, the repeated title rows and columns, and the
    ''' page's own rows (Top to Bottom of _pageBounds) and columns (Left to Right). Each cell is
    ''' drawn by the print PaintCell; the cells on the first printed row and column are told to
    ''' draw their top and left edges too.
    ''' </summary>
    Private Sub DrawPrintPage(ByVal g As Graphics, ByVal page As Integer, ByVal zoomPercent As Integer, ByVal output As BorderSides)
        Dim pageIndex As Integer = page - 1
        Dim z As Single = CSng(zoomPercent / 100)
        Dim zoomFactor As Single = CSng(_printScale / 100 * z)
        Dim dpiX As Single, dpiY As Single
        Dim printable As RectangleF
        Dim rows As New List(Of Integer), cols As New List(Of Integer)
        Dim rowY As New List(Of Single), colX As New List(Of Single)
        Dim i, r, c, row, col, offset, key, area As Integer
        Dim x, y, gridWidth, gridHeight As Single
        Dim bounds As RectangleF
        Dim sides As BorderSides
        Dim painted As New List(Of Integer)

        If pageIndex < 0 OrElse _pageBounds Is Nothing OrElse pageIndex > UBound(_pageBounds) Then Exit Sub

        Using screenGraphics As Graphics = CreateGraphics()
            dpiX = screenGraphics.DpiX
            dpiY = screenGraphics.DpiY
        End Using

        If output = BorderSides.Print Then
            ' One world unit is one page pixel; the origin moves back over the printer's
            ' unprintable edge so page coordinates start at the paper's corner.
            g.PageUnit = GraphicsUnit.Pixel
            g.PageScale = _printerDpiX / dpiX
            g.TranslateTransform(-_physicalWidth / g.PageScale, -_physicalHeight / g.PageScale)
        Else
            g.Clear(Color.White)
        End If

        ' Margins are in centimetres.
        printable = RectangleF.FromLTRB(CSng(_leftMargin * 10 / 25.4 * dpiX * z), CSng(_topMargin * 10 / 25.4 * dpiY * z),
                                        CSng((_pageWidthPixels - _rightMargin * 10 / 25.4 * dpiX) * z), CSng((_pageHeightPixels - _bottomMargin * 10 / 25.4 * dpiY) * z))

        DrawPageText(g, _leftHeaderText, _leftHeaderFont, _leftHeaderImage, StringAlignment.Near, False, printable, CSng(_headerMargin * 10 / 25.4 * dpiY * z), z)
        DrawPageText(g, _centerHeaderText, _centerHeaderFont, _centerHeaderImage, StringAlignment.Center, False, printable, CSng(_headerMargin * 10 / 25.4 * dpiY * z), z)
        DrawPageText(g, _rightHeaderText, _rightHeaderFont, _rightHeaderImage, StringAlignment.Far, False, printable, CSng(_headerMargin * 10 / 25.4 * dpiY * z), z)
        DrawPageText(g, _leftFooterText, _leftFooterFont, _leftFooterImage, StringAlignment.Near, True, printable, CSng((_pageHeightPixels - _footerMargin * 10 / 25.4 * dpiY) * z), z)
        DrawPageText(g, _centerFooterText, _centerFooterFont, _centerFooterImage, StringAlignment.Center, True, printable, CSng((_pageHeightPixels - _footerMargin * 10 / 25.4 * dpiY) * z), z)
        DrawPageText(g, _rightFooterText, _rightFooterFont, _rightFooterImage, StringAlignment.Far, True, printable, CSng((_pageHeightPixels - _footerMargin * 10 / 25.4 * dpiY) * z), z)

        ' Rows: the fixed rows when PrintFixedRows (_printFixedRow) is set, the title
        ' rows (PrintTitleRows, _printTitleRows), then the page's rows. Columns likewise, with the
        ' title columns in _printTitleColumns.
        If _printFixedRow Then
            For i = 0 To _firstRow - 1 : rows.Add(i) : Next
        End If
        For i = _firstRow To Math.Min(_firstRow + _printTitleRows, _rowCount) - 1 : rows.Add(i) : Next
        With _pageBounds(pageIndex)
            If .Bottom >= .Top AndAlso Not (.Top = 0 AndAlso .Bottom = 0 AndAlso _firstRow + _printTitleRows > 0) Then
                For i = .Top To Math.Min(.Bottom, _rowCount - 1) : rows.Add(i) : Next
            End If
        End With
        If _printFixedColumn Then
            For i = 0 To _firstColumn - 1 : cols.Add(i) : Next
        End If
        For i = _firstColumn To Math.Min(_firstColumn + _printTitleColumns, _columnCount) - 1 : cols.Add(i) : Next
        With _pageBounds(pageIndex)
            If .Right >= .Left AndAlso Not (.Left = 0 AndAlso .Right = 0 AndAlso _firstColumn + _printTitleColumns > 0) Then
                For i = .Left To Math.Min(.Right, _columnCount - 1) : cols.Add(i) : Next
            End If
        End With

        For Each row In rows
            rowY.Add(gridHeight)
            If Not _rows(_rowOrder(row)).IsHidden Then gridHeight += _rows(_rowOrder(row)).Width * zoomFactor
        Next
        For Each col In cols
            colX.Add(gridWidth)
            If Not _columns(_columnOrder(col)).IsHidden Then gridWidth += _columns(_columnOrder(col)).Height * zoomFactor
        Next

        ' Centred Horizontally (_centerHorizontally) and Centred Vertically (_centerVertically) place the
        ' grid in the middle of the printable area.
        x = printable.Left
        y = printable.Top
        If _centerHorizontally AndAlso gridWidth < printable.Width Then x += (printable.Width - gridWidth) / 2
        If _centerVertically AndAlso gridHeight < printable.Height Then y += (printable.Height - gridHeight) / 2

        For r = 0 To rows.Count - 1
            row = rows(r)
            If _rows(_rowOrder(row)).IsHidden OrElse _rows(_rowOrder(row)).Width = 0 Then Continue For
            For c = 0 To cols.Count - 1
                col = cols(c)
                If _columns(_columnOrder(col)).IsHidden OrElse _columns(_columnOrder(col)).Height = 0 Then Continue For

                offset = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex
                If offset = -1 Then
                    bounds = New RectangleF(x + colX(c), y + rowY(r), _columns(_columnOrder(col)).Height * zoomFactor, _rows(_rowOrder(row)).Width * zoomFactor)
                Else
                    ' A merged range is drawn once, from its top-left cell, over the part of it
                    ' that is printed on this page.
                    key = offset
                    If painted.Contains(key) Then Continue For
                    painted.Add(key)
                    bounds = PrintedRangeBounds(offset, rows, rowY, cols, colX, zoomFactor)
                    bounds.Offset(x, y)
                    row = _mergedRanges(offset).Range.StartRow
                    col = _mergedRanges(offset).Range.StartColumn
                End If

                area = CInt(IIf(row >= _firstRow, 2, 0)) + CInt(IIf(col >= _firstColumn, 1, 0))
                sides = BorderSides.Normal
                If c = 0 OrElse bounds.Left <= x + colX(0) Then sides = sides Or BorderSides.PrintPreview
                If r = 0 OrElse bounds.Top <= y + rowY(0) Then sides = sides Or BorderSides.Print

                _headerBounds = bounds
                _cellClip = RectangleF.Intersect(bounds, printable)
                _textClip = RectangleF.Intersect(_cellClip, RectangleF.FromLTRB(bounds.Left, bounds.Top, bounds.Right - _gridLineWidth, bounds.Bottom - _gridLineWidth))
                PaintCell(g, row, col, zoomFactor, area, pageIndex, sides)
                row = rows(r)
            Next
        Next
        g.ResetClip()
    End Sub

    ''' <summary>
    ''' Bounds, relative to the grid's corner on the page, of the printed cells of merged range
    ''' offset.
    ''' </summary>
    Private Function PrintedRangeBounds(ByVal offset As Integer, ByVal rows As List(Of Integer), ByVal rowY As List(Of Single), ByVal cols As List(Of Integer), ByVal colX As List(Of Single), ByVal zoomFactor As Single) As RectangleF
        Dim i As Integer
        Dim left As Single = Single.MaxValue, top As Single = Single.MaxValue
        Dim right As Single, bottom As Single
        With _mergedRanges(offset).Range
            For i = 0 To rows.Count - 1
                If rows(i) >= .StartRow AndAlso rows(i) <= .EndRow AndAlso Not _rows(_rowOrder(rows(i))).IsHidden Then
                    top = Math.Min(top, rowY(i))
                    bottom = Math.Max(bottom, rowY(i) + _rows(_rowOrder(rows(i))).Width * zoomFactor)
                End If
            Next
            For i = 0 To cols.Count - 1
                If cols(i) >= .StartColumn AndAlso cols(i) <= .EndColumn AndAlso Not _columns(_columnOrder(cols(i))).IsHidden Then
                    left = Math.Min(left, colX(i))
                    right = Math.Max(right, colX(i) + _columns(_columnOrder(cols(i))).Height * zoomFactor)
                End If
            Next
        End With
        Return RectangleF.FromLTRB(left, top, right, bottom)
    End Function

    ''' <summary>
    ''' One page header or footer: its picture followed by its text, placed at the left, centre
    ''' or right of the printable width. A header hangs from y; a footer stands on it. The font is
    ''' scaled with the preview zoom z.
    ''' </summary>
    Private Sub DrawPageText(ByVal g As Graphics, ByVal text As String, ByVal textFont As Font, ByVal picture As Image, ByVal align As StringAlignment, ByVal footer As Boolean, ByVal printable As RectangleF, ByVal y As Single, ByVal z As Single)
        Dim textSize As SizeF
        Dim pictureSize As SizeF
        Dim total As Single
        Dim x As Single
        If Len(text) = 0 AndAlso picture Is Nothing Then Exit Sub
        Using scaledFont As New Font(textFont.FontFamily, textFont.SizeInPoints * z, textFont.Style, GraphicsUnit.Point)
            If Len(text) > 0 Then textSize = g.MeasureString(text, scaledFont)
            If picture IsNot Nothing Then pictureSize = New SizeF(picture.Width * z, picture.Height * z)
            total = pictureSize.Width + textSize.Width
            Select Case align
                Case StringAlignment.Near
                    x = printable.Left
                Case StringAlignment.Center
                    x = printable.Left + (printable.Width - total) / 2
                Case Else
                    x = printable.Right - total
            End Select
            If footer Then y -= Math.Max(textSize.Height, pictureSize.Height)
            If picture IsNot Nothing Then g.DrawImage(picture, x, y, pictureSize.Width, pictureSize.Height)
            If Len(text) > 0 Then g.DrawString(text, scaledFont, Brushes.Black, x + pictureSize.Width, y)
        End Using
    End Sub

#End Region

End Class
