' Tracks mouse movement over the grid, raises the per-cell enter, leave and move events, and then
' works in one of two modes. With no button pressed it picks the cursor, highlights header cells
' or resize borders, and decides which hover text to show after a delay: a row or cell error, a
' comment, a tooltip, or the full text of a cell that doesn't fit. With the left button held and a
' drag active, it draws a dashed resize guide, or a drop marker with auto-scroll for header
' reordering, or starts the edge-scroll timer for selection. Every CellPosition here keeps the row
' index in Width and the column index in Height. Hover state is passed to the timer handlers
' through LastHoverKind, LastHoverCell, HoverText and the timer ids, so a timer can only show what
' this method last stored.
Partial Public Class grdView
    Inherits Control

    ''' <summary>
    ''' Limits which borders give a split cursor. None disables both kinds, Rows suppresses the
    ''' column-border cursor, and Columns suppresses the row-border cursor.
    ''' </summary>
    Private ResizeBehavior As ResizeMode
    Private ShowRowHeaders As Boolean
    Private ShowErrorIndicators As Boolean
    Private ShowToolTips As Boolean
    ''' <summary>
    ''' When set, each redrawn resize step shows a helper tooltip with the current delta. It also
    ''' resets the saved mouse coordinate to -1, so the next move always redraws.
    ''' </summary>
    Private IsNotifyingResize As Boolean
    Private ShowCommentIndicators As Boolean
    ''' <summary>
    ''' Side length in pixels of the comment triangle in a cell's top-right corner. Cells narrower
    ''' or shorter than this value get no comment hit test.
    ''' </summary>
    Private CommentIndicatorSize3 As Integer
    ''' <summary>
    ''' Raises the row-header width needed for the row error symbol hit test from more than 18
    ''' pixels to more than 36.
    ''' </summary>
    Private UseLargeIndicators As Boolean
    ''' <summary>
    ''' Chooses which drag branch runs while the left button is held. Empty means no drag is active,
    ''' so held-button moves do nothing.
    ''' </summary>
    Private DragMode As DragKind
    ''' <summary>
    ''' Pointer position from the previous header-drag move. Auto-scroll steps only happen while the
    ''' pointer keeps moving toward the edge it is past.
    ''' </summary>
    Private LastMousePosition As Point
    ''' <summary>
    ''' While set, a column-header drag that starts in the frozen columns and moves into the
    ''' scrollable ones makes the scrollbar jump to its minimum once. The flag is then cleared.
    ''' </summary>
    Private IsScrollingLeft As Boolean
    Private IsScrollingUp As Boolean
    ''' <summary>
    ''' Equal to _emptyIndex when no column resize was begun, in which case ColumnResize drag moves
    ''' are ignored.
    ''' </summary>
    Private ColumnResizeStart As Integer
    Private RowResizeStart As Integer
    ''' <summary>
    ''' Client x coordinate from which the column resize delta is measured; the guide line can't go
    ''' to the left of it.
    ''' </summary>
    Private ColumnResizeEdge As Integer
    Private RowResizeEdge As Integer
    ''' <summary>
    ''' Width implied by the current column drag. It is at least 1 and at most the distance from
    ''' ColumnResizeEdge to the client's right edge.
    ''' </summary>
    Private ColumnResizeDelta As Integer
    Private RowResizeDelta As Integer
    Private IsHoverActive As Boolean
    ''' <summary>
    ''' Screen position compared with Control.MousePosition so that a move event without real
    ''' pointer movement doesn't redraw the resize guide.
    ''' </summary>
    Private ResizeMousePosition As Point
    ''' <summary>
    ''' Separates header reordering drags from selection drags in the last drag branch; when it is
    ''' false only edge scrolling is managed.
    ''' </summary>
    Private IsMouseDown As Boolean
    ''' <summary>
    ''' Drop index for a dragged header. Height receives the target column and Width the target row,
    ''' already adjusted for the dragged item leaving its old slot.
    ''' </summary>
    Private SplitTargetCell As CellPosition
    ''' <summary>
    ''' Its Y is the length of column guides and X the length of row guides; both are also the
    ''' limits past which header drags scroll and outside which edge scrolling starts.
    ''' </summary>
    Private ResizeLimit As Point
    ''' <summary>
    ''' Cell under the pointer at the previous move, used so enter and leave fire once per change
    ''' rather than on every move.
    ''' </summary>
    Private CurrentMouseCell As CellPosition
    ''' <summary>
    ''' Timer restarted with a 25 ms interval whenever the highlighted header cell changes.
    ''' </summary>
    Private ResizeTimerId As Integer

    ''' <summary>
    ''' Lets a handler supply a row header's error text; the result replaces the row's Caption,
    ''' which is what the hover shows.
    ''' </summary>
    Event RowErrorTextNeeded As RowErrorTextNeededEventHandler
    ''' <summary>
    ''' Lets a handler supply a cell's error text; the result is stored in the cell's ErrorText for
    ''' the error-icon hit test.
    ''' </summary>
    Event CellErrorTextNeeded As CellErrorTextNeededEventHandler

    ''' <summary>
    ''' Order matters: the edited-cell filter runs first so the base MouseMove isn't raised there,
    ''' then the cell events, then either the hover logic or the drag logic depending on the pressed
    ''' button.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim intRow As Integer
        Dim intColumn As Integer
        Dim intCX As Integer
        Dim intCY As Integer
        Dim objValue As Object
        Dim blnArrowVisible As Boolean

        ' Both are display positions; each array lookup below maps them through _rowOrder and
        ' _columnOrder to storage indices. Later checks treat _emptyIndex as no row or column
        ' under the pointer.
        intRow = GetRowAt(e.Y)
        intColumn = GetColumnAt(e.X)
        ' While editing, a move that stays inside the edited cell returns before
        ' MyBase.OnMouseMove. So does a move into another cell of the edited cell's merged
        ' range. In both cases no MouseMove, cell events or hover updates happen. An MergeIndex of
        ' -1 means the cell is not merged; any other MergeIndex indexes _mergedRanges.
        If _isEditing AndAlso intRow >= _firstRow AndAlso intColumn >= _firstColumn Then
            ' When neither cell is merged, the move is swallowed only when the pointer sits on
            ' exactly the edited cell (_currentCell.Width is its row, Height its column).
            If _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intColumn)).MergeIndex = -1 Then
                If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex = -1 Then
                    If intRow = _currentCell.Width AndAlso intColumn = _currentCell.Height Then
                        Return
                    End If
                End If
            ElseIf _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex <> -1 Then
                ' When both cells are merged, the move is swallowed when both share the same
                ' merged range; a merged cell next to an unmerged edited cell falls through.
                If _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intColumn)).MergeIndex = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex Then Return
            End If
        End If
        ' Runs only after the edited-cell filter, so MouseMove handlers never see moves inside the
        ' cell being edited.
        MyBase.OnMouseMove(e)

        ' Leave is raised for the old cell before enter for the new one. Moving from (3,4) to
        ' (3,5) raises CellMouseLeave(3,4) then CellMouseEnter(3,5); moving within (3,5) raises
        ' neither.
        If CurrentMouseCell.Width <> _emptyIndex AndAlso CurrentMouseCell.Height <> _emptyIndex Then
            If CurrentMouseCell.Width <> intRow OrElse CurrentMouseCell.Height <> intColumn Then
                RaiseEvent CellMouseLeave(Me, New CellEventArgs(CurrentMouseCell.Width, CurrentMouseCell.Height))
            End If
        End If
        If intRow <> _emptyIndex AndAlso intColumn <> _emptyIndex Then
            If CurrentMouseCell.Width <> intRow OrElse CurrentMouseCell.Height <> intColumn Then
                RaiseEvent CellMouseEnter(Me, New CellEventArgs(intRow, intColumn))
            End If
        End If
        ' Stored even when the pointer is outside every cell, so coming back into the same cell
        ' raises CellMouseEnter again.
        CurrentMouseCell.Width = intRow
        CurrentMouseCell.Height = intColumn
        ' CellMouseMove fires on every move over a cell, including repeated moves within it.
        If intRow <> _emptyIndex AndAlso intColumn <> _emptyIndex Then RaiseEvent CellMouseMove(Me, New CellMouseEventArgs(intRow, intColumn, e))

        ' Hover mode: everything in this branch decides cursor, header highlight and pending hover
        ' text.
        If e.Button = Windows.Forms.MouseButtons.None Then
            'Check whether draw tooltip
            '-------------------------------------------------
            IsHoverActive = False
            Dim bln As Boolean
            Dim blnInEditCell As Boolean
            Dim hoverKind As HeaderKind
            Dim intResizeRow As Integer
            Dim intResizeColumn As Integer
            Dim intOriRow As Integer
            Dim intOriColumn As Integer

            ' Indices of the row and column whose borders lie under the pointer, checked against
            ' _emptyIndex to decide if a split cursor applies.
            intResizeRow = GetRowResizeIndex(e.Y)
            intResizeColumn = GetColumnResizeIndex(e.X)

            ' These stay -1 when the pointer is outside the cells, which later sets CurrentCell to
            ' (-1,-1).
            intOriRow = -1
            intOriColumn = -1
            bln = False
            hoverKind = HeaderKind.None
            If intRow <> _emptyIndex AndAlso intColumn <> _emptyIndex Then
                ' A merged cell resolves to the top-left cell of its range, so all texts, sizes
                ' and hit tests use that anchor. With the pointer on (5,3) in a range starting at
                ' (4,2), the code works with (4,2).
                If (_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intColumn)).MergeIndex <> -1) Then
                    intOriRow = _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intColumn)).MergeIndex).Range.StartRow
                    intOriColumn = _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intColumn)).MergeIndex).Range.StartColumn
                Else
                    intOriRow = intRow
                    intOriColumn = intColumn
                End If

                ' Size of the anchor cell; for a merged range this is presumably the whole range
                ' as CellWidth and CellHeight compute it, and it drives every indicator position
                ' and truncation test below.
                intCX = CellWidth(intOriRow, intOriColumn)
                intCY = CellHeight(intOriRow, intOriColumn)

                ' Text-needed events fire only when the anchor differs from CurrentCell, which is
                ' updated after this block. Moving around inside one cell therefore asks handlers
                ' once, not on every move.
                If CurrentCell.Width <> intOriRow OrElse CurrentCell.Height <> intOriColumn Then
                    ' Row error text is only requested for the row-header column (column 0, before
                    ' _firstColumn) of data rows, and only if row headers are shown.
                    If intOriRow >= _firstRow AndAlso intOriColumn = 0 Then
                        If intOriColumn < _firstColumn AndAlso ShowRowHeaders Then
                            ' Handlers are asked only when bound to a currency manager or in
                            ' virtual mode; otherwise the stored texts are used as they are.
                            If _currencyManager IsNot Nothing OrElse IsVirtualMode Then
                                Dim ErrorEventArgs As New RowErrorTextNeededEventArgs(intOriRow, _rows(_rowOrder(intOriRow)).Caption)

                                RaiseEvent RowErrorTextNeeded(Me, ErrorEventArgs)

                                ' The current caption is passed in as the default, so a handler
                                ' that leaves ErrorText alone keeps the caption unchanged.
                                _rows(_rowOrder(intOriRow)).Caption = ErrorEventArgs.ErrorText
                            End If
                        End If
                    End If

                    ' Comment text is requested only for data cells, not header rows or columns.
                    If intOriRow >= _firstRow AndAlso intOriColumn >= _firstColumn Then
                        If ShowCommentIndicators Then
                            If _currencyManager IsNot Nothing OrElse IsVirtualMode Then
                                ' Comment text lives in the cell's CommentText. It is read again by
                                ' the comment-triangle hit test.
                                Dim eCommentEvent As New CellCommentTextNeededEventArgs(intOriRow, intOriColumn, _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).CommentText)

                                RaiseEvent CellCommentTextNeeded(Me, eCommentEvent)

                                _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).CommentText = eCommentEvent.CommentText
                            End If
                        End If
                    End If

                    ' Error text, like comment text, is requested only for data cells and only
                    ' when error indicators are shown.
                    If intOriRow >= _firstRow AndAlso intOriColumn >= _firstColumn Then
                        If ShowErrorIndicators Then
                            If _currencyManager IsNot Nothing OrElse IsVirtualMode Then
                                ' Error text lives in the cell's ErrorText. It is read again by
                                ' the error-icon hit test.
                                Dim ErrorEventArgs As New CellErrorTextNeededEventArgs(intOriRow, intOriColumn, _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ErrorText)

                                RaiseEvent CellErrorTextNeeded(Me, ErrorEventArgs)

                                _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ErrorText = ErrorEventArgs.ErrorText
                            End If
                        End If
                    End If

                    ' Unlike comments and errors, tooltip text is asked for fixed cells too.
                    ' It is stored in ToolTipText.
                    If ShowToolTips Then
                        ' Same binding condition as the other requests; an unbound, non-virtual
                        ' grid keeps whatever ToolTipText was set.
                        If _currencyManager IsNot Nothing OrElse IsVirtualMode Then
                            Dim ToolTipEventArgs As New CellToolTipTextNeededEventArgs(intOriRow, intOriColumn, _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ToolTipText)

                            RaiseEvent CellToolTipTextNeeded(Me, ToolTipEventArgs)

                            _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ToolTipText = ToolTipEventArgs.ToolTipText
                        End If
                    End If
                End If

                ' Row-header error symbol hit test: the header must be wider than 18 (or 36 with
                ' large indicators), at least 18 high, and have a non-blank caption.
                If intOriRow >= _firstRow AndAlso intOriColumn = 0 Then
                    If intOriColumn < _firstColumn AndAlso ShowRowHeaders Then
                        If (UseLargeIndicators AndAlso intCX > 36) OrElse (UseLargeIndicators = False AndAlso intCX > 18) Then
                            If intCY >= 18 Then
                                If Len(Trim(_rows(_rowOrder(intOriRow)).Caption)) > 0 Then
                                    Dim intHeaderY As Integer

                                    'Get sum up row's height
                                    If intOriRow >= _scrollTopRow Then
                                        intHeaderY = _gridBounds.Y + GetRowTop(intOriRow)
                                    Else
                                        Dim i As Integer

                                        For i = intOriRow To _scrollTopRow - 1
                                            If _rows(_rowOrder(i)).IsHidden = False Then
                                                ' A row's Width value is summed as its vertical
                                                ' extent here; hidden rows add nothing.
                                                intHeaderY = intHeaderY + _rows(_rowOrder(i)).Width
                                            End If
                                        Next i

                                        intHeaderY = _gridBounds.Y + GetRowTop(_scrollTopRow) - intHeaderY
                                    End If

                                    Dim SymbolArea As New Drawing2D.GraphicsPath
                                    ' A 12 by 12 circle near the header's right edge at x offset
                                    ' intCX - 17, vertically centred by (intCY - 15) / 2. For
                                    ' intCX 40 and intCY 24 it starts 23 pixels in and about 4.5
                                    ' pixels down before rounding.
                                    SymbolArea.AddEllipse(_gridBounds.X + intCX - 3 - 14, CInt(intHeaderY + (intCY - 3 - 12) / 2), 12, 12)
                                    If SymbolArea.IsVisible(e.X, e.Y) Then
                                        hoverKind = HeaderKind.Row

                                        ' Caption at this point holds the error text returned by
                                        ' RowErrorTextNeeded when a handler supplied it.
                                        HoverText = _rows(_rowOrder(intOriRow)).Caption
                                    End If
                                    ' The path is only needed for this one hit test and is
                                    ' disposed at once.
                                    SymbolArea.Dispose()
                                End If
                            End If
                        End If
                    End If
                End If

            End If

            ' Set after the text requests above, which is what makes the anchor-change check skip
            ' repeated requests for the same cell.
            CurrentCell.Width = intOriRow
            CurrentCell.Height = intOriColumn

            '--------------------------------------------------------------------------------------------------------------------------------------
            'For change of 'width/height anchor mouse pointer
            '--------------------------------------------------------------------------------------------------------------------------------------
            If intResizeColumn <> _emptyIndex AndAlso intRow <> _emptyIndex AndAlso intRow < _firstRow AndAlso ResizeBehavior <> ResizeMode.None AndAlso ResizeBehavior <> ResizeMode.Rows Then
                ' The cursor is left alone while the wait cursor is in use; the same rule holds
                ' for every cursor change here.
                If UseWaitCursor = False Then Cursor = Cursors.VSplit

                ' The highlight, the redraw and the timer restart happen only when the highlighted
                ' cell changes, so sweeping along one border doesn't redraw every move.
                If _hoverCell.Width <> intRow OrElse _hoverCell.Height <> intResizeColumn Then
                    If (_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intResizeColumn)).MergeIndex <> -1) Then
                        _hoverCell.Width = _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intResizeColumn)).MergeIndex).Range.StartRow
                        _hoverCell.Height = _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intResizeColumn)).MergeIndex).Range.StartColumn
                    Else
                        _hoverCell.Width = intRow
                        _hoverCell.Height = intResizeColumn
                    End If

                    If _autoRedraw Then
                        RedrawGrid(False)
                    End If
                    ' Stopping before starting restarts the 25 ms countdown from zero instead of
                    ' letting an earlier one expire.
                    StopTimer(ResizeTimerId)
                    StartTimer(ResizeTimerId, 25)
                End If

                ' On a border, a row-error hover is dropped. Otherwise the previous kind is kept
                ' if the anchor hasn't changed, so the hover-timer check below sees nothing new
                ' and leaves the pending hover running.
                If LastHoverKind = HeaderKind.Row Then
                    hoverKind = HeaderKind.None
                Else
                    If LastHoverCell.Width = intOriRow AndAlso LastHoverCell.Height = intOriColumn Then hoverKind = LastHoverKind

                End If

            ElseIf intResizeRow <> _emptyIndex AndAlso hoverKind <> HeaderKind.Row AndAlso intColumn <> _emptyIndex AndAlso intColumn < _firstColumn AndAlso ResizeBehavior <> ResizeMode.None AndAlso ResizeBehavior <> ResizeMode.Columns Then
                If UseWaitCursor = False Then Cursor = Cursors.HSplit

                If _hoverCell.Width <> intResizeRow OrElse _hoverCell.Height <> intColumn Then
                    If (_rows(_rowOrder(intResizeRow)).CellDetails(_columnOrder(intColumn)).MergeIndex <> -1) Then
                        _hoverCell.Width = _mergedRanges(_rows(_rowOrder(intResizeRow)).CellDetails(_columnOrder(intColumn)).MergeIndex).Range.StartRow
                        _hoverCell.Height = _mergedRanges(_rows(_rowOrder(intResizeRow)).CellDetails(_columnOrder(intColumn)).MergeIndex).Range.StartColumn
                    Else
                        _hoverCell.Width = intResizeRow
                        _hoverCell.Height = intColumn
                    End If

                    If _autoRedraw Then
                        RedrawGrid(False)
                    End If
                    StopTimer(ResizeTimerId)
                    StartTimer(ResizeTimerId, 25)
                End If

                If LastHoverKind = HeaderKind.Row Then
                    hoverKind = HeaderKind.None
                Else
                    If LastHoverCell.Width = intOriRow AndAlso LastHoverCell.Height = intOriColumn Then hoverKind = LastHoverKind

                End If

            ElseIf (intRow >= 0 AndAlso intColumn >= 0 AndAlso intRow < _firstRow) OrElse (intRow >= 0 AndAlso intColumn >= 0 AndAlso intColumn < _firstColumn) Then
                If UseWaitCursor = False Then Cursor = Cursors.Default

                ' Unlike the border branches, the highlighted cell is the anchor itself, not the
                ' cell owning a border.
                If _hoverCell.Width <> intOriRow OrElse _hoverCell.Height <> intOriColumn Then
                    _hoverCell.Width = intOriRow
                    _hoverCell.Height = intOriColumn
                    If _autoRedraw Then
                        RedrawGrid(False)
                    End If
                    StopTimer(ResizeTimerId)
                    StartTimer(ResizeTimerId, 25)
                End If

                ' Unless the row error symbol is hit, a tooltip is shown first; without one, the
                ' full text is shown only if it doesn't fit the cell.
                If hoverKind <> HeaderKind.Row Then
                    If ShowToolTips Then
                        If Len(Trim(_rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ToolTipText)) > 0 Then

                            hoverKind = HeaderKind.Cell2

                            HoverText = _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ToolTipText
                        Else

                            ' Value source: header cells, and unselected columns outside virtual
                            ' mode, use the stored Caption; columns with IsSelected use
                            ' GetCellValue; any other case asks CellValueNeeded.
                            If (intOriRow < _firstRow OrElse intOriColumn < _firstColumn OrElse (_columns(_columnOrder(intOriColumn)).IsSelected = False AndAlso IsVirtualMode = False)) Then
                                objValue = _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).Caption
                            Else
                                If _columns(_columnOrder(intOriColumn)).IsSelected Then
                                    objValue = GetCellValue(intOriRow, intOriColumn)
                                Else
                                    Dim valueEventArgs As New CellValueEventArgs(intOriRow, intOriColumn)

                                    RaiseEvent CellValueNeeded(Me, valueEventArgs)
                                    objValue = valueEventArgs.Value
                                End If
                            End If

                            ' The word-wrap setting comes from the cell's format when unbound and
                            ' from the column when bound to a currency manager.
                            If objValue IsNot Nothing AndAlso objValue.ToString.Length > 0 Then
                                If _currencyManager Is Nothing Then
                                    blnArrowVisible = _cellFormats(_rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).FormatIndex).WordWrap
                                Else
                                    blnArrowVisible = _columns(_columnOrder(intOriColumn)).WordWrap
                                End If

                                ' Without word wrap, the text counts as clipped if its single-line
                                ' width exceeds the cell width by more than 1 pixel, or its
                                ' wrapped height exceeds the cell height by more than 1. A
                                ' 103-pixel text in a 100-pixel cell gives 3, which is more than
                                ' 1, so it is shown.
                                If blnArrowVisible = False Then
                                    If MeasureText(objValue, intOriRow, intOriColumn, True).Width - intCX > 1 OrElse MeasureWrappedText(objValue, intOriRow, intOriColumn).Height - intCY > 1 Then

                                        hoverKind = HeaderKind.Cell2

                                        HoverText = objValue.ToString
                                    End If
                                Else
                                    ' With word wrap, the text is shown unless the wrapped height
                                    ' fits within 1 pixel and the first character alone fits
                                    ' within 3 pixels of the cell width.
                                    If (MeasureWrappedText(objValue, intOriRow, intOriColumn).Height - intCY <= 1 AndAlso MeasureText(Mid(objValue.ToString, 1, 1), intOriRow, intOriColumn, True).Width - intCX <= 3) = False Then

                                        hoverKind = HeaderKind.Cell2

                                        HoverText = objValue.ToString

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' Data cell area: the cursor becomes a hand over a hyperlink cell that has a
                ' value, and comment, error and tooltip hit tests run.
                If intOriRow >= _firstRow AndAlso intOriColumn >= _firstColumn Then
                    Dim cellKind As CellType

                    ' As with word wrap, the cell kind comes from the cell format when unbound and
                    ' from the column when bound.
                    If _currencyManager Is Nothing Then
                        cellKind = _cellFormats(_rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).FormatIndex).Kind
                    Else
                        cellKind = _columns(_columnOrder(intOriColumn)).Kind
                    End If
                    If cellKind = CellType.HyperLink Then
                        Dim objTemp As Object
                        ' Unlike the tooltip value lookup, this uses the Caption whenever the
                        ' column isn't selected and the grid isn't virtual, and CellValueNeeded
                        ' only in virtual mode.
                        If _columns(_columnOrder(intOriColumn)).IsSelected Then
                            objTemp = GetCellValue(intOriRow, intOriColumn)
                        Else
                            If IsVirtualMode Then
                                Dim valueEventArgs As New CellValueEventArgs(intOriRow, intOriColumn)

                                RaiseEvent CellValueNeeded(Me, valueEventArgs)
                                objTemp = valueEventArgs.Value
                            Else
                                objTemp = _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).Caption
                            End If
                        End If
                        ' An empty or Nothing link value doesn't give the hand cursor.
                        If objTemp IsNot Nothing AndAlso objTemp.ToString.Length > 0 Then
                            bln = True
                        End If
                    End If
                End If
                If bln Then
                    If UseWaitCursor = False Then Cursor = Cursors.Hand
                Else
                    If UseWaitCursor = False Then Cursor = Cursors.Default
                End If

                ' Leaving the header area clears any header highlight, with a single redraw for
                ' that change.
                If _hoverCell.Width <> _emptyIndex OrElse _hoverCell.Height <> _emptyIndex Then
                    _hoverCell.Width = _emptyIndex
                    _hoverCell.Height = _emptyIndex
                    If _autoRedraw Then
                        RedrawGrid(False)
                    End If
                End If
                ' ProcessCellAction runs with EditAction.Off only while the control or one of its
                ' children has focus.
                If ContainsFocus Then
                    ProcessCellAction(intRow, intColumn, EditAction.Off)
                End If

                ' Top-left of the anchor cell in client coordinates, worked out like the
                ' row-header position above, for the indicator hit tests.
                If intOriRow >= _firstRow AndAlso intOriColumn >= _firstColumn Then
                    Dim intX, intY As Integer

                    'Get sum up row's height
                    If intOriRow >= _scrollTopRow Then
                        intY = _gridBounds.Y + GetRowTop(intOriRow)
                    Else
                        Dim i As Integer

                        For i = intOriRow To _scrollTopRow - 1
                            If _rows(_rowOrder(i)).IsHidden = False Then
                                intY = intY + _rows(_rowOrder(i)).Width
                            End If
                        Next i

                        intY = _gridBounds.Y + GetRowTop(_scrollTopRow) - intY
                    End If

                    'Get sum up columns' width
                    If intOriColumn >= _scrollLeftColumn Then
                        intX = _gridBounds.X + GetColumnLeft(intOriColumn)
                    Else
                        Dim i As Integer

                        For i = intOriColumn To _scrollLeftColumn - 1
                            If _columns(_columnOrder(i)).IsHidden = False Then
                                intX = intX + _columns(_columnOrder(i)).Height
                            End If
                        Next i

                        intX = _gridBounds.X + GetColumnLeft(_scrollLeftColumn) - intX
                    End If

                    ' The comment triangle takes the top-right corner of the cell. For intX 100,
                    ' intCX 80 and a size of 8, its points are (172, intY), (180, intY) and (180,
                    ' intY + 8).
                    If ShowCommentIndicators AndAlso intCX >= CommentIndicatorSize3 AndAlso intCY >= CommentIndicatorSize3 AndAlso Len(Trim(_rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).CommentText)) > 0 Then
                        '-----------------------------------------------------
                        'Check comment descending area to see challenge happen
                        '-----------------------------------------------------
                        'Worked out comment triangle
                        Dim pntCommentArea As Point() = {New Point(intX + intCX - CommentIndicatorSize3, intY), New Point(intX + intCX, intY), New Point(intX + intCX, intY + CommentIndicatorSize3)}

                        Dim CommentArea As New Drawing2D.GraphicsPath
                        CommentArea.AddPolygon(pntCommentArea)
                        If CommentArea.IsVisible(e.X, e.Y) Then
                            ' A comment hit is recorded as HeaderKind.Column, which keeps it
                            ' distinct from error hits when the hover timer fires.
                            hoverKind = HeaderKind.Column

                            HoverText = _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).CommentText
                        End If
                        CommentArea.Dispose()
                    End If

                    ' Tested only if no comment was hit, so the triangle wins where the two
                    ' overlap. The circle starts 16 pixels left of the right edge and is centred
                    ' by (intCY - 14) / 2; with intCX 80 and intCY 20 it starts at intX + 64, intY
                    ' + 3.
                    If ShowErrorIndicators AndAlso hoverKind = HeaderKind.None AndAlso intCX >= 18 AndAlso intCY >= 18 AndAlso Len(Trim(_rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ErrorText)) > 0 Then
                        '-----------------------------------------------------
                        'Check error descending area to see challenge happen
                        '-----------------------------------------------------
                        Dim SymbolArea As New Drawing2D.GraphicsPath
                        SymbolArea.AddEllipse(intX + intCX - 16, CInt(intY + (intCY - 14) / 2), 12, 12)
                        If SymbolArea.IsVisible(e.X, e.Y) Then
                            ' A cell error hit uses the same HeaderKind.Row as a row-header error
                            ' hit.
                            hoverKind = HeaderKind.Row

                            HoverText = _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ErrorText
                        End If
                        SymbolArea.Dispose()
                    End If

                    ' The tooltip, then the clipped-text check, apply here only when neither
                    ' indicator was hit; the value source and size tests match the header-cell
                    ' branch.
                    If hoverKind = HeaderKind.None AndAlso ShowToolTips Then
                        If Len(Trim(_rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ToolTipText)) > 0 Then

                            hoverKind = HeaderKind.Cell2

                            HoverText = _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).ToolTipText
                        Else
                            If (intOriRow < _firstRow OrElse intOriColumn < _firstColumn OrElse (_columns(_columnOrder(intOriColumn)).IsSelected = False AndAlso IsVirtualMode = False)) Then

                                objValue = _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).Caption

                            ElseIf _columns(_columnOrder(intOriColumn)).IsSelected Then

                                objValue = GetCellValue(intOriRow, intOriColumn)

                            Else

                                Dim valueEventArgs As New CellValueEventArgs(intOriRow, intOriColumn)

                                RaiseEvent CellValueNeeded(Me, valueEventArgs)
                                objValue = valueEventArgs.Value
                            End If

                            If objValue IsNot Nothing AndAlso objValue.ToString.Length > 0 Then
                                If _currencyManager Is Nothing Then
                                    blnArrowVisible = _cellFormats(_rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).FormatIndex).WordWrap
                                Else
                                    blnArrowVisible = _columns(_columnOrder(intOriColumn)).WordWrap
                                End If

                                If blnArrowVisible = False Then
                                    If MeasureText(objValue, intOriRow, intOriColumn, True).Width - intCX > 1 OrElse MeasureWrappedText(objValue, intOriRow, intOriColumn).Height - intCY > 1 Then
                                        hoverKind = HeaderKind.Cell2
                                        HoverText = objValue.ToString
                                    End If
                                Else
                                    If (MeasureWrappedText(objValue, intOriRow, intOriColumn).Height - intCY <= 1 AndAlso MeasureText(Mid(objValue.ToString, 1, 1), intOriRow, intOriColumn, True).Width - intCX <= 3) = False Then
                                        hoverKind = HeaderKind.Cell2
                                        HoverText = objValue.ToString
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            '--------------------------------------------------------------------------------------------------------------------------------------
            If hoverKind <> HeaderKind.None Then
                ' A new hover kind or a new anchor restarts the cycle. Both timers stop and the
                ' comment icon hides, so stale text from the last target isn't shown.
                If LastHoverKind = HeaderKind.None OrElse LastHoverKind <> hoverKind OrElse LastHoverCell.Width <> intOriRow OrElse LastHoverCell.Height <> intOriColumn Then
                    StopTimer(HoverTimerId)
                    StopTimer(ToolTipTimerId)
                    CommentIcon.Visible = False

                    LastHoverKind = hoverKind
                    LastHoverCell.Width = intOriRow
                    LastHoverCell.Height = intOriColumn

                    ' Over the edited cell, or anywhere in its merged range, the hover is recorded
                    ' but no timer starts. Because LastHover now matches, later moves there don't
                    ' retry either.
                    If _isEditing Then
                        If (_rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).MergeIndex = -1) Then
                            If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex = -1 AndAlso intOriRow = _currentCell.Width AndAlso intOriColumn = _currentCell.Height Then
                                blnInEditCell = True
                            End If
                        ElseIf _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex <> -1 AndAlso _rows(_rowOrder(intOriRow)).CellDetails(_columnOrder(intOriColumn)).MergeIndex = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex Then
                            blnInEditCell = True
                        End If
                    End If
                    If blnInEditCell = False Then
                        ' Hover text appears only after the pointer has stayed on the same target
                        ' for 500 ms without a new kind or anchor.
                        StartTimer(HoverTimerId, 500)
                    End If
                End If
            Else
                ' Leaving every hover target clears the state; the -1 anchor ensures the next hit
                ' anywhere counts as new.
                If LastHoverKind <> HeaderKind.None AndAlso hoverKind = HeaderKind.None Then
                    StopTimer(HoverTimerId)
                    StopTimer(ToolTipTimerId)
                    CommentIcon.Visible = False

                    LastHoverKind = HeaderKind.None

                    LastHoverCell.Width = -1
                    LastHoverCell.Height = -1
                End If
            End If
        Else
            ' Drag mode: only the left button with an active DragMode does anything; any other
            ' button pressed does nothing here.
            If e.Button = Windows.Forms.MouseButtons.Left AndAlso DragMode <> DragKind.Empty Then
                If DragMode = DragKind.ColumnResize Then
                    If ColumnResizeStart <> _emptyIndex Then
                        ' Screen positions are compared so the guide is redrawn only when the
                        ' pointer really moved horizontally.
                        If ResizeMousePosition.X <> Control.MousePosition.X Then
                            ' The guide is clamped between the starting edge and the client's
                            ' right edge. With the edge at 200: e.X 260 gives a line at 260 and a
                            ' delta of 60; e.X 150 gives a line at 200 and a delta of 1; past the
                            ' right edge, the line is at Right - 1 and the delta is Right - 200.
                            If e.X <= ColumnResizeEdge Then
                                DrawHorizontalDashes(DragBuffer.Graphics, ColumnResizeEdge, 0, ResizeLimit.Y, True, False, False)
                                ColumnResizeDelta = 1
                            ElseIf e.X > ColumnResizeEdge AndAlso e.X <= ClientBounds.Right Then
                                DrawHorizontalDashes(DragBuffer.Graphics, e.X, 0, ResizeLimit.Y, True, False, False)
                                ColumnResizeDelta = e.X - ColumnResizeEdge
                            Else
                                DrawHorizontalDashes(DragBuffer.Graphics, ClientBounds.Right - 1, 0, ResizeLimit.Y, True, False, False)
                                ColumnResizeDelta = ClientBounds.Right - ColumnResizeEdge
                            End If
                            ' The dashes are drawn into DragBuffer first, and RenderDragBuffer
                            ' presents them once per move.
                            RenderDragBuffer()
                            If IsNotifyingResize Then
                                ResizeMousePosition.X = -1
                                ShowHelperTooltip("ResizeColumn", ColumnResizeDelta)
                            End If
                        End If
                    End If
                ElseIf DragMode = DragKind.RowResize Then
                    ' Row resize mirrors the column case on the y axis, with the delta clamped
                    ' between 1 and the distance to the client's bottom edge.
                    If RowResizeStart <> _emptyIndex Then
                        If ResizeMousePosition.Y <> Control.MousePosition.Y Then
                            If e.Y <= RowResizeEdge Then
                                DrawHorizontalDashes(DragBuffer.Graphics, 0, RowResizeEdge, ResizeLimit.X, False, False, False)
                                RowResizeDelta = 1
                            ElseIf e.Y > RowResizeEdge AndAlso e.Y <= ClientBounds.Bottom Then
                                DrawHorizontalDashes(DragBuffer.Graphics, 0, e.Y, ResizeLimit.X, False, False, False)
                                RowResizeDelta = e.Y - RowResizeEdge
                            Else
                                DrawHorizontalDashes(DragBuffer.Graphics, 0, ClientBounds.Bottom - 1, ResizeLimit.X, False, False, False)
                                RowResizeDelta = ClientBounds.Bottom - RowResizeEdge
                            End If
                            RenderDragBuffer()
                            If IsNotifyingResize Then
                                ResizeMousePosition.Y = -1
                                ShowHelperTooltip("ResizeRow", RowResizeDelta)
                            End If
                        End If
                    End If
                Else
                    ' Static keeps the tick of the last processed header-drag move between calls.
                    Static LastTickCount As Integer
                    Dim throttled As Boolean
                    Dim blnCleared As Boolean
                    If IsMouseDown Then
                        throttled = False

                        ' Moves within 50 ms of the last processed one skip the marker and scroll
                        ' work; only processed moves update LastTickCount, so scrolling happens at
                        ' most about every 50 ms.
                        If GetTickCount() - LastTickCount < 50 Then throttled = True

                        If throttled = False Then LastTickCount = GetTickCount()

                        If DragMode = DragKind.ColumnHeaderDrag AndAlso throttled = False Then
                            ' One-time jump: a drag from a frozen column into the scrollable area,
                            ' while IsScrollingLeft is set, scrolls fully left and clears the
                            ' flag.
                            If IsScrollingLeft AndAlso CurrentCell.Height < _firstColumn + _fixedColumnCount AndAlso intColumn >= _firstColumn + _fixedColumnCount AndAlso HorizontalScrollEnabled AndAlso _horizontalScrollBar.Value > _horizontalScrollBar.Mininum Then
                                ' A clearing call removes the old marker before the view scrolls;
                                ' blnCleared records this and is passed to the marker drawn later
                                ' in the same move.
                                DrawColumnDropMarker(DragBuffer.Graphics, 0, 0, 0, 0, False, True)
                                blnCleared = True

                                _horizontalScrollBar.Value = _horizontalScrollBar.Mininum
                                IsScrollingLeft = False
                            End If
                            ' Past ResizeLimit.X the view scrolls one column right, but only while
                            ' the pointer keeps moving right. The target becomes the last visible
                            ' column, stepped back by one if that column isn't visible.
                            If e.X >= ResizeLimit.X Then
                                If HorizontalScrollEnabled AndAlso _horizontalScrollBar.Value < _horizontalScrollBar.Maxinum AndAlso e.X > LastMousePosition.X Then
                                    DrawColumnDropMarker(DragBuffer.Graphics, 0, 0, 0, 0, False, True)
                                    blnCleared = True

                                    _horizontalScrollBar.Value = _horizontalScrollBar.Value + 1
                                End If
                                intColumn = GetLastVisibleColumn()
                                'Check the selection column is hided by user
                                If IsColumnVisible(intColumn) = False Then
                                    intColumn = intColumn - 1
                                End If
                            End If
                            ' At or left of the first scrollable column, the view scrolls one
                            ' column left while the pointer moves left. The target becomes
                            ' _scrollLeftColumn when that is past the frozen columns.
                            If e.X <= _gridBounds.X + GetColumnLeft(_firstColumn + _fixedColumnCount) AndAlso IsScrollingLeft = False Then
                                If HorizontalScrollEnabled AndAlso _horizontalScrollBar.Value > _horizontalScrollBar.Mininum Then
                                    If e.X < LastMousePosition.X Then
                                        DrawColumnDropMarker(DragBuffer.Graphics, 0, 0, 0, 0, False, True)
                                        blnCleared = True

                                        _horizontalScrollBar.Value = _horizontalScrollBar.Value - 1
                                    End If
                                    If _scrollLeftColumn > _firstColumn + _fixedColumnCount Then
                                        intColumn = _scrollLeftColumn
                                    End If
                                End If
                                ' Fully scrolled left and over the header columns, the target
                                ' snaps to _firstColumn, the first non-header column.
                                If _scrollLeftColumn = _firstColumn + _fixedColumnCount AndAlso e.X <= _gridBounds.X + GetColumnLeft(_firstColumn) Then
                                    intColumn = _firstColumn
                                End If
                            End If

                            'Backup last position
                            LastMousePosition.X = e.X

                            ' -1 means no target column, so no marker is drawn this move.
                            If intColumn <> -1 Then
                                Dim xRect As RectangleF

                                ' Bounds are taken in the dragged cell's row, so the marker spans
                                ' that cell's top to bottom.
                                xRect = GetCellBounds(CurrentCell.Width, intColumn)

                                ' The left half drops before the column and the right half after
                                ' it, adjusted for the dragged column's removal. Dragging column
                                ' 2: the left half of 5 gives 4, the right half of 5 gives 5, the
                                ' left half of 1 gives 1, and the right half of 1 gives 2.
                                If e.X < xRect.Left + xRect.Width / 2 Then
                                    DrawColumnDropMarker(DragBuffer.Graphics, CInt(xRect.Left), CInt(xRect.Top), CInt(xRect.Left), CInt(xRect.Bottom - 1), blnCleared, False)
                                    If intColumn <= CurrentCell.Height Then
                                        SplitTargetCell.Height = intColumn
                                    Else
                                        SplitTargetCell.Height = intColumn - 1
                                    End If
                                Else
                                    DrawColumnDropMarker(DragBuffer.Graphics, CInt(xRect.Right), CInt(xRect.Top), CInt(xRect.Right), CInt(xRect.Bottom - 1), blnCleared, False)
                                    If (intColumn < CurrentCell.Height) Then
                                        SplitTargetCell.Height = intColumn + 1
                                    Else
                                        SplitTargetCell.Height = intColumn
                                    End If
                                End If
                                RenderDragBuffer()
                            End If
                        ElseIf DragMode = DragKind.RowHeaderDrag AndAlso throttled = False Then
                            ' Row header drags mirror the column logic vertically: a one-time jump
                            ' to the top, one-row steps past the edges while moving that way, and
                            ' snapping to _firstRow.
                            If IsScrollingUp AndAlso CurrentCell.Width < _firstRow + _fixedRowCount AndAlso intRow >= _firstRow + _fixedRowCount AndAlso VerticalScrollEnabled AndAlso _verticalScrollBar.Value > _verticalScrollBar.Mininum Then
                                DrawRowDropMarker(DragBuffer.Graphics, 0, 0, 0, 0, False, True)
                                blnCleared = True

                                _verticalScrollBar.Value = _verticalScrollBar.Mininum
                                IsScrollingUp = False
                            End If
                            ' Past ResizeLimit.Y the view scrolls down a row while the pointer
                            ' moves down, and the target becomes the last visible row, or the one
                            ' before it if that row isn't visible.
                            If e.Y >= ResizeLimit.Y Then
                                If VerticalScrollEnabled AndAlso _verticalScrollBar.Value < _verticalScrollBar.Maxinum AndAlso e.Y > LastMousePosition.Y Then
                                    DrawRowDropMarker(DragBuffer.Graphics, 0, 0, 0, 0, False, True)
                                    blnCleared = True

                                    _verticalScrollBar.Value = _verticalScrollBar.Value + 1
                                End If
                                intRow = GetLastVisibleRow()
                                'Check the selection row is hided by user
                                If IsRowVisible(intRow) = False Then
                                    intRow = intRow - 1
                                End If
                            End If
                            ' At or above the first scrollable row, the view scrolls up one row
                            ' while the pointer moves up, and the target becomes _scrollTopRow
                            ' when that is past the frozen rows.
                            If e.Y <= _gridBounds.Y + GetRowTop(_firstRow + _fixedRowCount) AndAlso IsScrollingUp = False Then
                                If VerticalScrollEnabled AndAlso _verticalScrollBar.Value > _verticalScrollBar.Mininum Then
                                    If e.Y < LastMousePosition.Y Then
                                        DrawRowDropMarker(DragBuffer.Graphics, 0, 0, 0, 0, False, True)
                                        blnCleared = True

                                        _verticalScrollBar.Value = _verticalScrollBar.Value - 1
                                    End If
                                    If _scrollTopRow > _firstRow + _fixedRowCount Then
                                        intRow = _scrollTopRow
                                    End If
                                End If
                                If _scrollTopRow = _firstRow + _fixedRowCount AndAlso e.Y <= _gridBounds.Y + GetRowTop(_firstRow) Then
                                    intRow = _firstRow
                                End If
                            End If

                            'Backup last position
                            LastMousePosition.Y = e.Y

                            ' Row bounds are taken in the dragged cell's column, so the marker
                            ' spans that cell's width.
                            If intRow <> -1 Then
                                Dim yRect As RectangleF

                                yRect = GetCellBounds(intRow, CurrentCell.Height)

                                ' The upper half drops above the row and the lower half below it,
                                ' with the same adjustment as for columns. Dragging row 3, the
                                ' upper half of row 6 gives 5 and the lower half gives 6.
                                If e.Y < yRect.Top + yRect.Height / 2 Then
                                    DrawRowDropMarker(DragBuffer.Graphics, CInt(yRect.Left), CInt(yRect.Top), CInt(yRect.Right - 1), CInt(yRect.Top), blnCleared, False)
                                    If intRow <= CurrentCell.Width Then
                                        SplitTargetCell.Width = intRow
                                    Else
                                        SplitTargetCell.Width = intRow - 1
                                    End If
                                Else
                                    DrawRowDropMarker(DragBuffer.Graphics, CInt(yRect.Left), CInt(yRect.Bottom), CInt(yRect.Right - 1), CInt(yRect.Bottom), blnCleared, False)
                                    If intRow < CurrentCell.Width Then
                                        SplitTargetCell.Width = intRow + 1
                                    Else
                                        SplitTargetCell.Width = intRow
                                    End If
                                End If
                                RenderDragBuffer()
                            End If
                        End If
                    Else
                        ' Sign as start point
                        LastMousePosition.X = e.X
                        ' A selection drag records the position and starts the 50 ms edge-scroll
                        ' timer if it isn't already running. This happens when the pointer leaves
                        ' the area bounded by ResizeLimit, or moves to a cell other than
                        ' CurrentCell.
                        LastMousePosition.Y = e.Y
                        If e.X > 0 AndAlso e.X < ResizeLimit.X AndAlso e.Y > 0 AndAlso e.Y < ResizeLimit.Y Then
                            If intRow <> CurrentCell.Width OrElse intColumn <> CurrentCell.Height Then
                                If TimerRunningFlags(EdgeScrollTimerId) = False Then
                                    StartTimer(EdgeScrollTimerId, 50)
                                End If
                            End If
                        Else
                            If TimerRunningFlags(EdgeScrollTimerId) = False Then
                                StartTimer(EdgeScrollTimerId, 50)
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

End Class
