Partial Public Class grdView
    Inherits System.Windows.Forms.Control

#Region "Define Variables"

    Private _focusRectMode As FocusRectMode
    Private _comboButtonMode As ShowComboButton
    ''' <summary>
    ''' When True and the column is not marked IsSelected, link text is asked for through the
    ''' CellValueNeeded event instead of being read from the caption stored on the cell.
    ''' </summary>
    Private IsVirtualMode As Boolean
    ''' <summary>
    ''' Whether this is set decides where a cell's kind comes from. When set, the Kind of the cell's
    ''' column applies to every row of that column. When Nothing, each cell's own format entry in
    ''' _cellFormats decides.
    ''' </summary>
    Private _currencyManager As CurrencyManager
    ''' <summary>
    ''' Read only in the Focus and Editing branches. There, True is enough to let a click on the
    ''' current text or link cell open a text editor, whatever _selectionMode and _focusRectMode
    ''' hold.
    ''' </summary>
    Private _singleClickEdit As Boolean
    ''' <summary>
    ''' Read only in the MouseMove hover branch. While True, hovering over an editable merged anchor
    ''' returns before the commit, the scroll and the hover-cell update.
    ''' </summary>
    Private _comboDropped As Boolean
    ''' <summary>
    ''' When True, a click on an editable cell first calls CommitEdit for _currentCell. A False
    ''' result cancels the whole click, so no editor opens and no link is followed.
    ''' </summary>
    Private _isEditing As Boolean
    ''' <summary>
    ''' Width holds the row and Height the column of the cell being edited; both are passed to
    ''' CommitEdit.
    ''' </summary>
    Private _currentCell As CellPosition
    ''' <summary>
    ''' Index into TimerRunningFlags and the id given to StopTimer. The flag is checked first, so
    ''' following a link while the timer is idle makes no StopTimer call.
    ''' </summary>
    Private EdgeScrollTimerId As Integer
    ''' <summary>
    ''' Used as a timer id and as an index into TimerRunningFlags.
    ''' </summary>
    Private _cancelRedraw As Integer
    ''' <summary>
    ''' Indexed by timer id. True while that timer is running; checked before starting or stopping a
    ''' timer.
    ''' </summary>
    Private TimerRunningFlags() As Boolean
    ''' <summary>
    ''' Width holds the row and Height the column of the last hovered cell, after mapping to any
    ''' merged anchor.
    ''' </summary>
    Private _lastHoverCell As CellPosition

#End Region

    ''' <summary>
    ''' Handles one mouse action on the cell at row and col: hovering (EditAction.Off) or clicking
    ''' (EditAction.On). What happens depends on _comboButtonMode. A cell inside a merged range is
    ''' always handled through the top-left cell of that range, so the link, the editor and the
    ''' current-cell test all refer to that anchor cell. Any other action value, and any
    ''' _comboButtonMode other than the three handled here, does nothing.
    ''' </summary>
    Private Sub ProcessCellAction(ByVal row As Integer, ByVal col As Integer, ByVal action As EditAction)
        ' Set only when the cell belongs to a merged range. Outside those branches, row and col
        ' keep the values passed in.
        Dim mergeRow, mergeCol As Integer
        Dim isControl As Boolean
        ' Shift and Ctrl are read once at entry, so every branch sees the same key state even if
        ' events raised below take time.
        Dim isShift As Boolean = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
        ' Shift and Ctrl together set both flags. Either one alone blocks every editor that tests
        ' them.
        isControl = (Control.ModifierKeys And Keys.Control) = Keys.Control
        ' Starts False. Only the current-cell tests set it, so a link is followed or an editor
        ' opened only after one of those tests passes.
        Dim isCurrent As Boolean

        ' Each mode branch tests the action itself, so a hover and a click in the same mode can
        ' follow different rules for the same cell.
        Select Case _comboButtonMode
            Case RenteTia.ShowComboButton.MouseMove
                If action = EditAction.Off Then
                    ' A MergeIndex of -1 means the cell is in no merged range. AndAlso rejects
                    ' positions before _firstRow or _firstColumn before _rowOrder and _columnOrder
                    ' are indexed, so those positions never reach the merge lookup.
                    If row >= _firstRow AndAlso col >= _firstColumn AndAlso _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                        ' MergeIndex picks the entry in _mergedRanges, and its StartRow and
                        ' StartColumn give the top-left anchor. For example, hovering at row 6,
                        ' column 3 of a range whose StartRow is 5 and StartColumn is 2 sets
                        ' mergeRow 5 and mergeCol 2.
                        mergeRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartRow
                        mergeCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartColumn
                        ' Editability is asked of the anchor, not the hovered cell. The commit and
                        ' scroll below therefore depend on the range as a whole.
                        If CanEditCell(mergeRow, mergeCol) Then
                            ' While a combo list is dropped down, hovering leaves the edit, the
                            ' scroll position and the hover cell untouched.
                            If _comboDropped Then
                                Return
                            End If
                            ' In this mode, hovering over an editable merged cell commits the
                            ' running edit. If the commit is refused, the method stops so the
                            ' editor stays open on its current cell.
                            If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
                                Return
                            End If
                            ' A merged range whose anchor row has scrolled above the view is
                            ' scrolled back, so the editor can open at its top-left cell. Fixed
                            ' rows are excluded. For example, with _firstRow 0, _fixedRowCount 1
                            ' and _scrollTopRow 5, a range starting at row 3 scrolls to row 3,
                            ' while one starting at row 0 does not scroll. The column test below
                            ' follows the same rule.
                            If mergeRow < _scrollTopRow AndAlso mergeRow >= _firstRow + _fixedRowCount AndAlso VerticalScrollEnabled Then
                                ' ScrollRowToOffset receives the anchor row itself. With
                                ' VerticalScrollEnabled False the view stays where it is, even
                                ' when the anchor row lies above it.
                                ScrollRowToOffset(mergeRow)
                            End If
                            If mergeCol < _scrollLeftColumn AndAlso mergeCol >= _firstColumn + _fixedColumnCount AndAlso HorizontalScrollEnabled Then
                                ' For example, with _firstColumn 0, _fixedColumnCount 2 and
                                ' _scrollLeftColumn 6, an anchor in column 4 scrolls to column 4.
                                ' An anchor in column 1 lies in the fixed columns and does not
                                ' scroll.
                                ScrollColumnToOffset(mergeCol)
                            End If
                        End If
                        ' row and col take the anchor even when the cell is not editable, so the
                        ' hover test below sees every cell of the range as the anchor.
                        row = mergeRow
                        col = mergeCol
                    End If
                    ' The hover cell is compared after mapping to the merged anchor. Moving the
                    ' mouse within one merged range therefore counts as one cell and does not
                    ' restart the redraw. In _lastHoverCell, Width holds the row and Height the
                    ' column.
                    If row <> _lastHoverCell.Width OrElse col <> _lastHoverCell.Height Then
                        ' The new cell is stored before the timer check. A later hover over the
                        ' same cell, or over any cell of the same merged range, then skips this
                        ' block entirely.
                        _lastHoverCell.Width = row
                        _lastHoverCell.Height = col
                        ' The timer is started only when it is not already running, so a quick run
                        ' of cell changes shares one pending redraw instead of restarting it each
                        ' time.
                        If Not TimerRunningFlags(_cancelRedraw) Then
                            ' _cancelRedraw is both the id passed to StartTimer and the index of
                            ' its flag in TimerRunningFlags. 50 is the interval argument.
                            StartTimer(_cancelRedraw, 50)
                        End If
                    End If
                ElseIf action = EditAction.On Then
                    ' Reset for each click, so nothing from an earlier hover or click can make the
                    ' cell count as current.
                    isCurrent = False
                    ' A negative row means the click was outside the data rows. Such a click does
                    ' nothing in this mode.
                    If row >= 0 Then
                        If col < 0 Then
                            ' A click with a valid row and a negative column also ends here,
                            ' before any array is indexed with the negative column.
                            Return
                        End If
                        ' The clicked cell is replaced by the anchor of its merged range before
                        ' the cell kind and editability are read. Scrolling happens only when that
                        ' anchor is editable.
                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                            mergeRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartRow
                            mergeCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartColumn
                            ' row and col are replaced before CanEditCell, the kind lookup and the
                            ' link lookup. A click on any cell of a range therefore behaves
                            ' exactly as a click on its top-left cell.
                            row = mergeRow
                            col = mergeCol
                            ' Scrolling depends on the anchor being editable, but row and col
                            ' already hold the anchor either way.
                            If CanEditCell(mergeRow, mergeCol) Then
                                If mergeRow < _scrollTopRow AndAlso mergeRow >= _firstRow + _fixedRowCount AndAlso VerticalScrollEnabled Then
                                    ScrollRowToOffset(mergeRow)
                                End If
                                If mergeCol < _scrollLeftColumn AndAlso mergeCol >= _firstColumn + _fixedColumnCount AndAlso HorizontalScrollEnabled Then
                                    ScrollColumnToOffset(mergeCol)
                                End If
                            End If
                        End If
                        ' In bound mode (_currencyManager set) the cell kind comes from the
                        ' column. Otherwise it comes from the cell's own format, found through
                        ' CellDetails.FormatIndex.
                        Dim cellKind As CellType
                        If _currencyManager Is Nothing Then
                            ' FormatIndex picks the entry in _cellFormats whose Kind is used.
                            ' Cells sharing a format index also share their kind.
                            cellKind = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Kind
                        Else
                            ' The Kind is read from the _columns entry that _columnOrder maps col
                            ' to, so all rows of that column get the same kind.
                            cellKind = _columns(_columnOrder(col)).Kind
                        End If
                        ' A cell that is not editable can only act as a link. Any other kind of
                        ' cell that is not editable ignores the click.
                        If Not CanEditCell(row, col) Then
                            If cellKind = CellType.HyperLink Then
                                Dim linkValue As Object
                                ' The link text comes from GetCellValue for columns marked
                                ' IsSelected, from the CellValueNeeded event in virtual mode, and
                                ' otherwise from the stored caption. A handler that leaves Value
                                ' as Nothing means no link.
                                If _columns(_columnOrder(col)).IsSelected Then
                                    ' GetCellValue receives the anchor position, not the position
                                    ' that was clicked.
                                    linkValue = GetCellValue(row, col)
                                ElseIf IsVirtualMode Then
                                    ' The args carry the anchor position. Value is read back once
                                    ' RaiseEvent has run every attached handler.
                                    Dim valueArgs As New CellValueEventArgs(row, col)
                                    RaiseEvent CellValueNeeded(Me, valueArgs)
                                    linkValue = valueArgs.Value
                                Else
                                    ' The caption is read from the anchor's own cell entry,
                                    ' through the same row and column maps used for the kind.
                                    linkValue = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                                End If
                                ' An empty or Nothing value never raises a click, whether or not
                                ' the cell is current.
                                If linkValue IsNot Nothing AndAlso linkValue.ToString().Length > 0 Then
                                    ' A link is followed only if the clicked cell is already the
                                    ' current cell, so the first click selects it and a later
                                    ' click opens it. For a merged cell, the current cell counts
                                    ' as clicked when its own merged range starts at the same
                                    ' anchor row and column.
                                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                        ' With no current cell (either coordinate -1 or below),
                                        ' the merged test is skipped, and it also keeps _rowOrder
                                        ' and _columnOrder from being indexed with a negative
                                        ' value. isCurrent then stays False.
                                        If _currentRow > -1 AndAlso _currentColumn > -1 Then
                                            ' Example: the clicked anchor is row 4, column 2. If
                                            ' the current cell is row 5, column 3 and its range
                                            ' also starts at 4, 2, the cell counts as current. If
                                            ' the current cell lies in a range starting at 4, 3,
                                            ' it does not.
                                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                isCurrent = True
                                            End If
                                        End If
                                    ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                        ' An unmerged clicked cell counts as current only when
                                        ' both coordinates match exactly.
                                        isCurrent = True
                                    End If
                                End If
                                ' isCurrent can only become True inside the non-empty check above,
                                ' so linkValue.ToString() below never sees Nothing.
                                If isCurrent Then
                                    ' A running edge-scroll timer is stopped before the link is
                                    ' followed, so scrolling does not continue afterwards.
                                    If TimerRunningFlags(EdgeScrollTimerId) Then
                                        ' StopTimer receives the same id that indexes the flag.
                                        StopTimer(EdgeScrollTimerId)
                                    End If
                                    ' The anchor position goes with the link text, so handlers see
                                    ' the top-left cell of a merged link.
                                    RaiseHyperlinkClick(row, col, linkValue.ToString())
                                End If
                                ' Returns for every read-only link cell, current or not, so
                                ' nothing below runs for it.
                                Return
                            End If
                        Else
                            ' Any running edit must commit before a new editor opens. If the
                            ' commit is refused, the click is dropped and the old edit stays open.
                            If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
                                Return
                            End If
                            ' In MouseMove mode, no editor kind checks Shift or Ctrl, or
                            ' _singleClickEdit. Only the current-cell test gates the editor.
                            Select Case cellKind
                                ' A checkbox editor opens only when the click lands on the cell
                                ' that is already current.
                                Case CellType.CheckBox
                                    ' Each case repeats the same current-cell test. A merged
                                    ' clicked cell matches through its range's anchor, and an
                                    ' unmerged one matches by exact position.
                                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                        If _currentRow > -1 AndAlso _currentColumn > -1 Then
                                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                isCurrent = True
                                            End If
                                        End If
                                    ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                        isCurrent = True
                                    End If
                                    If isCurrent Then
                                        ' BeginCellEdit gets the anchor position, so a merged
                                        ' checkbox is always edited at its top-left cell.
                                        BeginCellEdit(row, col, CellType.CheckBox)
                                    End If
                                ' An editable link cell that is already current follows its link.
                                ' Otherwise, if it is current through the test below, it opens a
                                ' text editor.
                                Case CellType.HyperLink
                                    ' Editable links read their text from the same three sources,
                                    ' in the same order, as read-only links.
                                    Dim linkValue As Object
                                    If _columns(_columnOrder(col)).IsSelected Then
                                        linkValue = GetCellValue(row, col)
                                    ElseIf IsVirtualMode Then
                                        Dim valueArgs As New CellValueEventArgs(row, col)
                                        RaiseEvent CellValueNeeded(Me, valueArgs)
                                        linkValue = valueArgs.Value
                                    Else
                                        linkValue = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                                    End If
                                    If linkValue IsNot Nothing AndAlso linkValue.ToString().Length > 0 Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            ' When either current coordinate equals _emptyIndex,
                                            ' the merged test is skipped and the cell does not
                                            ' count as current.
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                    End If
                                    If isCurrent Then
                                        If TimerRunningFlags(EdgeScrollTimerId) Then
                                            StopTimer(EdgeScrollTimerId)
                                        End If
                                        ' A non-empty link on the current cell is followed and no
                                        ' editor opens, so in this mode that cell's text can only
                                        ' be edited when its link value is empty.
                                        RaiseHyperlinkClick(row, col, linkValue.ToString())
                                    Else
                                        ' This second test is the same as the one above, so it
                                        ' matters only when the link value was empty, because the
                                        ' first test was then skipped.
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' An editable link cell is edited with the TextBox
                                            ' editor kind.
                                            BeginCellEdit(row, col, CellType.TextBox)
                                        End If
                                    End If
                                ' Example: the current cell is row 2, column 1. A click on row 3,
                                ' column 1 leaves isCurrent False and opens nothing, while a click
                                ' on row 2, column 1 opens the text editor.
                                Case CellType.TextBox
                                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                        If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                isCurrent = True
                                            End If
                                        End If
                                    ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                        isCurrent = True
                                    End If
                                    If isCurrent Then
                                        ' The editor opens at the anchor position with the TextBox
                                        ' kind.
                                        BeginCellEdit(row, col, CellType.TextBox)
                                    End If
                                ' The same gate as the text case applies here. Only a click on the
                                ' current cell, or on any cell of its merged range, opens the
                                ' combo editor.
                                Case CellType.ComboBox
                                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                        If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                isCurrent = True
                                            End If
                                        End If
                                    ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                        isCurrent = True
                                    End If
                                    If isCurrent Then
                                        ' The ComboBox kind read above is passed through
                                        ' unchanged.
                                        BeginCellEdit(row, col, CellType.ComboBox)
                                    End If
                                ' A calendar cell follows the same current-cell rule as the other
                                ' kinds in this mode.
                                Case CellType.Calendar
                                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                        If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                isCurrent = True
                                            End If
                                        End If
                                    ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                        isCurrent = True
                                    End If
                                    If isCurrent Then
                                        ' BeginCellEdit opens the calendar editor at the anchor
                                        ' cell.
                                        BeginCellEdit(row, col, CellType.Calendar)
                                    End If
                                ' A button cell is also opened through BeginCellEdit, under the
                                ' same current-cell rule.
                                Case CellType.Button
                                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                        If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                isCurrent = True
                                            End If
                                        End If
                                    ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                        isCurrent = True
                                    End If
                                    If isCurrent Then
                                        ' Here a button is started as an edit of the anchor cell,
                                        ' not through a separate click event.
                                        BeginCellEdit(row, col, CellType.Button)
                                    End If
                            End Select
                        End If
                    End If
                End If

            ' Focus mode: hovering only shows a hand cursor over non-empty links. It does not
            ' commit edits, scroll, or start the hover timer.
            Case RenteTia.ShowComboButton.Focus
                ' Hovering in this mode neither commits nor scrolls, so _comboDropped and
                ' _isEditing are not consulted.
                If action = EditAction.Off Then
                    ' The anchor lookup runs only for cells at or beyond _firstRow and
                    ' _firstColumn. A header cell keeps its own position.
                    If row >= _firstRow AndAlso col >= _firstColumn AndAlso _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                        ' For example, hovering anywhere in a range whose StartRow is 3 and
                        ' StartColumn is 1 reads the kind and link of row 3, column 1.
                        mergeRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartRow
                        mergeCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartColumn
                        row = mergeRow
                        col = mergeCol
                    End If
                    ' Repeated after the mapping, so an unmerged cell before _firstRow or
                    ' _firstColumn skips the kind and link lookups entirely.
                    If row >= _firstRow AndAlso col >= _firstColumn Then
                        Dim cellKind As CellType
                        If _currencyManager Is Nothing Then
                            ' The hover uses the same rule for the kind as a click: the column's
                            ' Kind when bound, otherwise the cell's format.
                            cellKind = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Kind
                        Else
                            cellKind = _columns(_columnOrder(col)).Kind
                        End If
                        If cellKind = CellType.HyperLink Then
                            Dim linkValue As Object
                            ' On hover, a virtual-mode grid raises CellValueNeeded for every link
                            ' cell the mouse passes over, not only on a click.
                            If _columns(_columnOrder(col)).IsSelected Then
                                linkValue = GetCellValue(row, col)
                            ElseIf IsVirtualMode Then
                                Dim valueArgs As New CellValueEventArgs(row, col)
                                RaiseEvent CellValueNeeded(Me, valueArgs)
                                linkValue = valueArgs.Value
                            Else
                                linkValue = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                            End If
                            ' The hand cursor is not shown while UseWaitCursor is set, so the wait
                            ' cursor is not replaced.
                            If linkValue IsNot Nothing AndAlso linkValue.ToString().Length > 0 AndAlso Not UseWaitCursor Then
                                ' This branch only ever sets the cursor to Hand. Nothing in this
                                ' method sets any other cursor.
                                Cursor = Cursors.Hand
                            End If
                        End If
                    End If
                ElseIf action = EditAction.On Then
                    ' Unlike hovering, a click with row below 0 does nothing at all, and with col
                    ' below 0 it returns at once.
                    isCurrent = False
                    ' The click path in this mode repeats the MouseMove click path up to the
                    ' commit. It differs only in which editors test the modifier keys and the
                    ' single-click condition.
                    If row >= 0 Then
                        If col < 0 Then
                            Return
                        End If
                        ' The clicked cell is mapped to its anchor without a _firstRow or
                        ' _firstColumn test, as in the other click branches.
                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                            mergeRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartRow
                            mergeCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartColumn
                            row = mergeRow
                            col = mergeCol
                            ' The scroll follows the same anchor rules as in MouseMove mode and
                            ' needs the anchor to be editable.
                            If CanEditCell(mergeRow, mergeCol) Then
                                If mergeRow < _scrollTopRow AndAlso mergeRow >= _firstRow + _fixedRowCount AndAlso VerticalScrollEnabled Then
                                    ScrollRowToOffset(mergeRow)
                                End If
                                If mergeCol < _scrollLeftColumn AndAlso mergeCol >= _firstColumn + _fixedColumnCount AndAlso HorizontalScrollEnabled Then
                                    ScrollColumnToOffset(mergeCol)
                                End If
                            End If
                        End If
                        Dim cellKind As CellType
                        If _currencyManager Is Nothing Then
                            ' The kind is read after the mapping, so a merged range takes the kind
                            ' of its anchor cell.
                            cellKind = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Kind
                        Else
                            cellKind = _columns(_columnOrder(col)).Kind
                        End If
                        ' A read-only cell that is not a link ignores the click here too.
                        If Not CanEditCell(row, col) Then
                            If cellKind = CellType.HyperLink Then
                                Dim linkValue As Object
                                If _columns(_columnOrder(col)).IsSelected Then
                                    linkValue = GetCellValue(row, col)
                                ElseIf IsVirtualMode Then
                                    Dim valueArgs As New CellValueEventArgs(row, col)
                                    RaiseEvent CellValueNeeded(Me, valueArgs)
                                    linkValue = valueArgs.Value
                                Else
                                    linkValue = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                                End If
                                ' An empty or Nothing link leaves isCurrent False, so nothing is
                                ' raised and the method returns below.
                                If linkValue IsNot Nothing AndAlso linkValue.ToString().Length > 0 Then
                                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                        If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                isCurrent = True
                                            End If
                                        End If
                                    ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                        isCurrent = True
                                    End If
                                End If
                                ' Only the current link cell is followed. The first click on a
                                ' read-only link opens nothing.
                                If isCurrent Then
                                    If TimerRunningFlags(EdgeScrollTimerId) Then
                                        StopTimer(EdgeScrollTimerId)
                                    End If
                                    RaiseHyperlinkClick(row, col, linkValue.ToString())
                                End If
                                ' Every read-only link cell ends here, current or not.
                                Return
                            End If
                        Else
                            ' As in MouseMove mode, a refused commit drops the click before any
                            ' editor test runs.
                            If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
                                Return
                            End If
                            ' Kinds other than the six cases below open no editor.
                            Select Case cellKind
                                Case CellType.CheckBox
                                    ' With Shift or Ctrl held, the checkbox, combo, calendar and
                                    ' button editors do not open in this mode. Text and link cells
                                    ' do not check these keys.
                                    If Not isShift AndAlso Not isControl Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' The checkbox opens only without modifiers and only
                                            ' on the current cell.
                                            BeginCellEdit(row, col, CellType.CheckBox)
                                        End If
                                    End If
                                Case CellType.HyperLink
                                    Dim linkValue As Object
                                    If _columns(_columnOrder(col)).IsSelected Then
                                        linkValue = GetCellValue(row, col)
                                    ElseIf IsVirtualMode Then
                                        Dim valueArgs As New CellValueEventArgs(row, col)
                                        RaiseEvent CellValueNeeded(Me, valueArgs)
                                        linkValue = valueArgs.Value
                                    Else
                                        linkValue = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                                    End If
                                    ' The link is tested for being current before the single-click
                                    ' condition, so a non-empty current link is followed even when
                                    ' _singleClickEdit is False.
                                    If linkValue IsNot Nothing AndAlso linkValue.ToString().Length > 0 Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                    End If
                                    ' A link is followed only when isCurrent was set inside the
                                    ' non-empty check, so linkValue is known to be non-empty here.
                                    If isCurrent Then
                                        If TimerRunningFlags(EdgeScrollTimerId) Then
                                            StopTimer(EdgeScrollTimerId)
                                        End If
                                        RaiseHyperlinkClick(row, col, linkValue.ToString())
                                    ElseIf _singleClickEdit OrElse (_selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None) Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' Because the repeated test can only pass when the
                                            ' link value was empty, the text editor opens only for
                                            ' an empty link on the current cell.
                                            BeginCellEdit(row, col, CellType.TextBox)
                                        End If
                                    End If
                                ' Text cells ignore Shift and Ctrl, but they open only under the
                                ' single-click condition.
                                Case CellType.TextBox
                                    ' Example: with _singleClickEdit True, a click on the current
                                    ' text cell opens the editor even while Shift is held. With
                                    ' _singleClickEdit False and _selectionMode not Free, nothing
                                    ' opens.
                                    If _singleClickEdit OrElse (_selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None) Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' The editor opens at the anchor with the TextBox
                                            ' kind.
                                            BeginCellEdit(row, col, CellType.TextBox)
                                        End If
                                    End If
                                Case CellType.ComboBox
                                    ' Example: a Ctrl-click on the current combo cell opens
                                    ' nothing. Any running edit has still been committed, because
                                    ' the commit above runs first.
                                    If Not isShift AndAlso Not isControl Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' The combo editor opens at the anchor position.
                                            BeginCellEdit(row, col, CellType.ComboBox)
                                        End If
                                    End If
                                Case CellType.Calendar
                                    ' Calendar cells follow the same modifier rule as combo cells
                                    ' in this mode and ignore _singleClickEdit.
                                    If Not isShift AndAlso Not isControl Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' The calendar editor opens at the anchor cell.
                                            BeginCellEdit(row, col, CellType.Calendar)
                                        End If
                                    End If
                                Case CellType.Button
                                    ' A button cell opens only on a plain click on the current
                                    ' cell.
                                    If Not isShift AndAlso Not isControl Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' BeginCellEdit receives the Button kind for the
                                            ' anchor.
                                            BeginCellEdit(row, col, CellType.Button)
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                End If

            ' Editing mode: hovering behaves as in Focus mode. On a click, every editor kind is
            ' gated by the single-click condition, and only checkbox also checks Shift and Ctrl.
            Case RenteTia.ShowComboButton.Editing
                ' Hovering here is the same as in Focus mode: it only sets the hand cursor over a
                ' non-empty link.
                If action = EditAction.Off Then
                    ' Positions before _firstRow or _firstColumn skip the merge lookup, as in the
                    ' other hover branches.
                    If row >= _firstRow AndAlso col >= _firstColumn AndAlso _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                        mergeRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartRow
                        mergeCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartColumn
                        row = mergeRow
                        col = mergeCol
                    End If
                    ' This test runs after the mapping to the anchor.
                    If row >= _firstRow AndAlso col >= _firstColumn Then
                        Dim cellKind As CellType
                        If _currencyManager Is Nothing Then
                            cellKind = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Kind
                        Else
                            cellKind = _columns(_columnOrder(col)).Kind
                        End If
                        If cellKind = CellType.HyperLink Then
                            Dim linkValue As Object
                            If _columns(_columnOrder(col)).IsSelected Then
                                linkValue = GetCellValue(row, col)
                            ElseIf IsVirtualMode Then
                                Dim valueArgs As New CellValueEventArgs(row, col)
                                RaiseEvent CellValueNeeded(Me, valueArgs)
                                linkValue = valueArgs.Value
                            Else
                                linkValue = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                            End If
                            ' A Nothing or empty link, or a set UseWaitCursor, leaves the cursor
                            ' as it is.
                            If linkValue IsNot Nothing AndAlso linkValue.ToString().Length > 0 AndAlso Not UseWaitCursor Then
                                Cursor = Cursors.Hand
                            End If
                        End If
                    End If
                ElseIf action = EditAction.On Then
                    isCurrent = False
                    ' A negative row makes the click do nothing.
                    If row >= 0 Then
                        If col < 0 Then
                            Return
                        End If
                        ' From here on, the clicked cell is replaced by its merged anchor.
                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                            mergeRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartRow
                            mergeCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).range.StartColumn
                            row = mergeRow
                            col = mergeCol
                            ' The scroll needs the anchor to be editable and the matching scroll
                            ' direction to be enabled.
                            If CanEditCell(mergeRow, mergeCol) Then
                                If mergeRow < _scrollTopRow AndAlso mergeRow >= _firstRow + _fixedRowCount AndAlso VerticalScrollEnabled Then
                                    ScrollRowToOffset(mergeRow)
                                End If
                                If mergeCol < _scrollLeftColumn AndAlso mergeCol >= _firstColumn + _fixedColumnCount AndAlso HorizontalScrollEnabled Then
                                    ScrollColumnToOffset(mergeCol)
                                End If
                            End If
                        End If
                        Dim cellKind As CellType
                        If _currencyManager Is Nothing Then
                            cellKind = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Kind
                        Else
                            cellKind = _columns(_columnOrder(col)).Kind
                        End If
                        ' A read-only cell can only act as a link. Every other read-only kind
                        ' ignores the click.
                        If Not CanEditCell(row, col) Then
                            If cellKind = CellType.HyperLink Then
                                Dim linkValue As Object
                                If _columns(_columnOrder(col)).IsSelected Then
                                    linkValue = GetCellValue(row, col)
                                ElseIf IsVirtualMode Then
                                    Dim valueArgs As New CellValueEventArgs(row, col)
                                    RaiseEvent CellValueNeeded(Me, valueArgs)
                                    linkValue = valueArgs.Value
                                Else
                                    linkValue = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                                End If
                                ' A read-only link follows the same current-cell rule as in the
                                ' other modes.
                                If linkValue IsNot Nothing AndAlso linkValue.ToString().Length > 0 Then
                                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                        If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                isCurrent = True
                                            End If
                                        End If
                                    ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                        isCurrent = True
                                    End If
                                End If
                                If isCurrent Then
                                    ' The edge-scroll timer is stopped before the link events are
                                    ' raised.
                                    If TimerRunningFlags(EdgeScrollTimerId) Then
                                        StopTimer(EdgeScrollTimerId)
                                    End If
                                    RaiseHyperlinkClick(row, col, linkValue.ToString())
                                End If
                                ' Nothing below runs for a read-only link cell.
                                Return
                            End If
                        Else
                            ' The running edit commits before any editor or link test in this mode
                            ' as well.
                            If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
                                Return
                            End If
                            Select Case cellKind
                                Case CellType.CheckBox
                                    ' Only the checkbox editor checks the modifier keys in this
                                    ' mode.
                                    If Not isShift AndAlso Not isControl Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' The checkbox editor opens without _singleClickEdit
                                            ' or the Free selection test, but only on the current
                                            ' cell with no modifier held.
                                            BeginCellEdit(row, col, CellType.CheckBox)
                                        End If
                                    End If
                                Case CellType.HyperLink
                                    Dim linkValue As Object
                                    If _columns(_columnOrder(col)).IsSelected Then
                                        linkValue = GetCellValue(row, col)
                                    ElseIf IsVirtualMode Then
                                        Dim valueArgs As New CellValueEventArgs(row, col)
                                        RaiseEvent CellValueNeeded(Me, valueArgs)
                                        linkValue = valueArgs.Value
                                    Else
                                        linkValue = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                                    End If
                                    ' A current, non-empty link is followed regardless of the
                                    ' single-click condition.
                                    If linkValue IsNot Nothing AndAlso linkValue.ToString().Length > 0 Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                    End If
                                    If isCurrent Then
                                        If TimerRunningFlags(EdgeScrollTimerId) Then
                                            StopTimer(EdgeScrollTimerId)
                                        End If
                                        RaiseHyperlinkClick(row, col, linkValue.ToString())
                                    ElseIf _singleClickEdit OrElse (_selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None) Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' As in Focus mode, the text editor opens only for an
                                            ' empty link on the current cell.
                                            BeginCellEdit(row, col, CellType.TextBox)
                                        End If
                                    End If
                                Case CellType.TextBox
                                    ' Text cells open on the current cell only when the
                                    ' single-click condition holds. Modifier keys are not read.
                                    If _singleClickEdit OrElse (_selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None) Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' BeginCellEdit opens the text editor at the anchor.
                                            BeginCellEdit(row, col, CellType.TextBox)
                                        End If
                                    End If
                                ' The combo, calendar and button editors here depend only on the
                                ' single-click condition, with no modifier check.
                                Case CellType.ComboBox
                                    If _singleClickEdit OrElse (_selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None) Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' Example: with _singleClickEdit True, a Shift-click
                                            ' on the current combo cell opens the editor here,
                                            ' where Focus mode would open nothing.
                                            BeginCellEdit(row, col, CellType.ComboBox)
                                        End If
                                    End If
                                Case CellType.Calendar
                                    ' The calendar needs the single-click condition and the
                                    ' current-cell test, and nothing else.
                                    If _singleClickEdit OrElse (_selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None) Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' The calendar editor opens at the anchor position.
                                            BeginCellEdit(row, col, CellType.Calendar)
                                        End If
                                    End If
                                Case CellType.Button
                                    ' The button needs the single-click condition and the
                                    ' current-cell test.
                                    If _singleClickEdit OrElse (_selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None) Then
                                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow = row AndAlso _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn = col Then
                                                    isCurrent = True
                                                End If
                                            End If
                                        ElseIf _currentRow = row AndAlso _currentColumn = col Then
                                            isCurrent = True
                                        End If
                                        If isCurrent Then
                                            ' The button is started at the anchor through
                                            ' BeginCellEdit.
                                            BeginCellEdit(row, col, CellType.Button)
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Raises BeforeHyperlinkClick, then HyperlinkClick, then opens the target with the shell. Only
    ''' the Before handler can stop the open, by setting Cancel. HyperlinkClick is raised before the
    ''' open and cannot prevent it.
    ''' </summary>
    Private Sub RaiseHyperlinkClick(ByVal row As Integer, ByVal col As Integer, ByVal link As String)
        ' beforeArgs carries the link exactly as passed in. The trimmed form below is used only to
        ' open the target.
        Dim beforeArgs As New BeforeHyperlinkClickEventArgs(row, col, link)
        Dim clickArgs As HyperlinkClickEventArgs
        RaiseEvent BeforeHyperlinkClick(Me, beforeArgs)
        If Not beforeArgs.Cancel Then
            ' clickArgs is built only when no Before handler set Cancel. Nothing reads it after
            ' the event, so HyperlinkClick handlers cannot change what opens.
            clickArgs = New HyperlinkClickEventArgs(row, col, link)
            RaiseEvent HyperlinkClick(Me, clickArgs)
            ' Text containing "@" with no "/", ":", "?" or "#" before it is treated as an e-mail
            ' address. It is trimmed, prefixed with "Mailto:" and never passed through
            ' TryGetWebAddress.
            Dim atPos As Integer = InStr(Trim(link), "@")
            If atPos > 0 AndAlso Trim(link).IndexOfAny(New Char() {"/"c, ":"c, "?"c, "#"c}, 0, atPos - 1) < 0 Then
                ' Text starting with "@" also lands here, because no character is searched before
                ' it.
                Process.Start("Mailto:" & Trim(link))
            Else
                Dim address As Uri = Nothing
                ' Text that is not accepted as a web address opens nothing, and no event reports
                ' this.
                If TryGetWebAddress(Trim(link), address) Then
                    Process.Start(address.OriginalString)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the trimmed link text and returns True only for an absolute URI with an http, https,
    ''' ftp or mailto scheme. On True, address holds the parsed URI that RaiseHyperlinkClick opens.
    ''' </summary>
    Private Shared Function TryGetWebAddress(ByVal target As String, ByRef address As Uri) As Boolean
        ' A string that already parses as an absolute URI with some other scheme is judged on that
        ' scheme. It is not retried with the prefix and is rejected at the end.
        If Not Uri.TryCreate(target, UriKind.Absolute, address) Then
            If Not Uri.TryCreate("http://" & target, UriKind.Absolute, address) Then
                ' When both attempts fail, TryCreate leaves address as Nothing and the caller
                ' opens nothing.
                Return False
            End If
        End If
        ' The scheme comparison is limited to these four; any other scheme, including file, gives
        ' False.
        Return address.Scheme = Uri.UriSchemeHttp OrElse address.Scheme = Uri.UriSchemeHttps OrElse address.Scheme = Uri.UriSchemeFtp OrElse address.Scheme = Uri.UriSchemeMailto
    End Function

End Class
