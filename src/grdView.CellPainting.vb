' Paints one grid cell. It picks back and fore colours from the current-cell, selection, merge,
' alternating-row and frozen-area state, fills the cell, overlays per-column or per-row selection
' strips inside merged ranges, then resolves and formats the content. A CellPainting handler may
' draw that content; otherwise the code draws a checkbox, or an image plus aligned text. Error and
' comment indicators, bottom and right borders with corner joins, diagonal lines and the focus
' rectangle follow in that order, so each later step draws over the earlier ones. Cell geometry
' and clipping come from fields the caller sets beforehand.
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Windows.Forms.VisualStyles
Partial Public Class grdView
    Inherits Control

    ''' <summary>
    ''' row and col are display positions; _rowOrder and _columnOrder map them to the storage
    ''' indices used with _rows, _columns and CellDetails. Before the call, _headerBounds must hold
    ''' the cell rectangle and _cellClip and _textClip the clip regions. The merged-range passes
    ''' below lay the range's columns and rows out starting from _headerBounds.Left and Top. The
    ''' method recomputes the shared _textBounds field on every call and leaves the Graphics clip at
    ''' _cellClip when it returns.
    ''' </summary>
    Private Sub PaintCell(ByRef g As Graphics, ByRef row As Integer, ByRef col As Integer)

        ' One Win32 rectangle is reused for three jobs in turn: the running strip in the
        ' merged-selection overlay, the top-left corner of a checkbox, and the focus rectangle at
        ' the end. Each use sets the fields it reads, so none of them depends on the value left by
        ' an earlier one.
        Dim rc As modWin32API.Rect
        ' Linestyle1 and linecolor describe the bottom edge, and Linestyle2 and linecolor2 the
        ' right edge. Each is chosen from the cell's own border entry first, then from the
        ' neighbour that shares the edge.
        Dim Linestyle1 As LineStyle
        Dim Linestyle2 As LineStyle

        ' linewidth records how thick the styled bottom edge was drawn: 1 for Thin or Dot, 2 for
        ' Thick. The right-edge grid line subtracts it so the grid line stops above that border
        ' instead of painting over it.
        Dim linewidth As Integer

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        ' Counts the selected cells of a merged range, hidden ones included. When the count equals
        ' the range's full span, the text switches to the selection fore colour.
        Dim selCount As Integer

        ' Index of the first visible row (or column) after this cell or after its merged range.
        ' When none exists, the search loop runs to completion and the variable ends equal to
        ' _rowCount (or _columnCount), which the later "< _rowCount" and "< _columnCount" tests
        ' rely on.
        Dim nextRow As Integer
        Dim nextCol As Integer

        Dim gcol As Integer
        Dim grow As Integer

        Dim prevCol As Integer
        Dim prevRow As Integer

        ' Pixels by which a border segment is pulled back over the junction with the previous
        ' segment, 1 or 2 according to whether the crossing border is Thin or Thick. This keeps a
        ' multi-segment merged-cell border from leaving a notch where the lines meet.
        Dim joinWidth As Integer
        Dim joinHeight As Integer

        ' In the plain-cell path, x and y are the width and height of the corner patch at the
        ' bottom-right. In the merged path they are running pixel positions along the bottom and
        ' right edges. VB starts both at zero, and the corner patch is drawn only if both become
        ' positive.
        Dim x As Integer
        Dim y As Integer

        Dim linecolor As Color
        Dim linecolor2 As Color
        Dim cornerColor As Color

        Dim bMerged As Boolean = False
        Dim drawfocusrect As Boolean = False

        ' Holds either the raw value or, after the formatting step, the display string. Whatever
        ' is here is passed to the CellPainting handler and drawn as text or read as a checkbox
        ' state.
        Dim cellContent As Object

        Dim ce As CellPaintingEventArgs
        ' These locals shadow the control's own BackColor and ForeColor properties, so every use
        ' inside this method refers to the colours computed for this cell, not to the control's
        ' colours.
        Dim BackColor As Color
        Dim ForeColor As Color

        Dim pa As PictureAlignment
        Dim ta As TextAlignment

        Dim fmt As String

        Dim wordWrap As Boolean

        Dim cellKind As CellType

        Dim imageIndex As Integer

        Dim valueArgs As CellValueEventArgs


        ' bMerged is set when this cell and the current cell share one merged range, meaning the
        ' same MergeIndex other than -1. Every cell of that range is then coloured and focused like
        ' the current cell.
        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
            ' -1 in either field means there is no current cell, so no merged range can be "the
            ' current one" and bMerged stays False.
            If _currentRow <> -1 AndAlso _currentColumn <> -1 Then
                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 Then
                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex Then
                        bMerged = True
                    End If
                End If
            End If
        End If

        ' The current cell, or any cell in its merged range, takes this branch. It decides whether
        ' the dotted focus rectangle is drawn and routes colour selection to la0 (ordinary
        ' colours) or la1 (selection-driven colours).
        If bMerged OrElse (row = _currentRow AndAlso col = _currentColumn) Then
            ' ByCell mode always qualifies. ByRow mode qualifies only when highlighting is off or
            ' the selection mode is neither ByRow nor ListBox. In those ByRow cases a per-cell
            ' focus mark is still wanted.
            If _focusRectMode = FocusRectMode.ByCell OrElse
               (_focusRectMode = FocusRectMode.ByRow AndAlso _highlightMode = HighLightMode.Never) OrElse
               (_focusRectMode = FocusRectMode.ByRow AndAlso _selectionMode <> RenteTia.SelectionMode.ByRow AndAlso
               _selectionMode <> RenteTia.SelectionMode.ListBox) Then
                ' For cells inside a merged range the focus rectangle is allowed only in these
                ' cases: highlighting is off; Free mode with neither a pending click nor a handled
                ' character; or Free mode when _extendToLastRow and _multiSelect are not both set.
                ' Cells outside any merge always pass.
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1 OrElse
                  (Not _clickPending AndAlso Not _charHandled AndAlso _selectionMode = RenteTia.SelectionMode.Free) OrElse
                  _highlightMode = HighLightMode.Never OrElse
                  ((Not _extendToLastRow OrElse Not _multiSelect) AndAlso _selectionMode = RenteTia.SelectionMode.Free) Then

                    ' In ListBox mode an unselected current cell gets no focus rectangle. Every
                    ' other mode draws it once the tests above pass.
                    If _selectionMode <> RenteTia.SelectionMode.ListBox OrElse IsSelectedCell(row, col) Then
                        drawfocusrect = True
                    End If

                End If
            End If


            ' Routing when highlighting is on. An unselected ListBox cell goes to la0. A cell
            ' outside any merge goes to la1. For a merged cell with no pending click, a handled
            ' character goes to la0 and Free mode goes to la1. Everything else, including a
            ' pending click, and any cell when highlighting is Never, falls through to la0.
            If _highlightMode <> HighLightMode.Never Then
                If _selectionMode = RenteTia.SelectionMode.ListBox AndAlso Not IsSelectedCell(row, col) Then
                    GoTo la0
                End If
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1 Then
                    GoTo la1
                End If
                If Not _clickPending Then
                    If _charHandled Then
                        GoTo la0
                    End If
                    If _selectionMode = RenteTia.SelectionMode.Free Then
                        GoTo la1
                    End If
                End If
            End If
' la0 resolves ordinary, non-highlighted colours. The same four-way rule is repeated at la1, la2
' and the final Else: alternating rows, unbound frozen, unbound normal and bound. Keep all copies
' in step when changing one.
la0:
            ' Alternating rows go by parity counted from _firstRow: with _firstRow = 1, row 1 gets
            ' _cellBackColor and row 2 gets _cellBackColorAlt. Frozen cells alternate too; only
            ' their fore colour comes from _frozenForeColor.
            If _alternateRows Then
                If (row - _firstRow) Mod 2 = 0 Then
                    BackColor = _cellBackColor
                Else
                    BackColor = _cellBackColorAlt
                End If
                ' Unbound grids (_currencyManager Nothing) read colours from the cell's format
                ' entry indexed by its FormatIndex value; bound grids read them from the column.
                If _currencyManager Is Nothing Then
                    ' A cell is frozen if its row is before _firstRow + _fixedRowCount or its
                    ' column is before _firstColumn + _fixedColumnCount. With _firstRow = 1 and
                    ' _fixedRowCount = 2, rows 0, 1 and 2 count as frozen and row 3 is the first
                    ' scrolling row.
                    If row < _firstRow + _fixedRowCount OrElse col < _firstColumn + _fixedColumnCount Then
                        ForeColor = _frozenForeColor
                    Else
                        ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                    End If
                Else
                    ForeColor = _columns(_columnOrder(col)).ForeColor
                End If
            ElseIf _currencyManager Is Nothing Then
                ' For frozen cells the cell's own format colours win while _frozenBackColor and
                ' _frozenForeColor are still at their defaults. Changing either one overrides it
                ' for every frozen cell.
                If row < _firstRow + _fixedRowCount OrElse col < _firstColumn + _fixedColumnCount Then
                    If _frozenBackColor = _defaultFrozenBackColor Then
                        BackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                    Else
                        BackColor = _frozenBackColor
                    End If
                    If _frozenForeColor = _defaultFrozenForeColor Then
                        ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                    Else
                        ForeColor = _frozenForeColor
                    End If
                Else
                    BackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                    ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                End If
            Else
                BackColor = _columns(_columnOrder(col)).BackColor
                ForeColor = _columns(_columnOrder(col)).ForeColor
            End If
            ' Skips the la1 block so the ordinary colours just chosen are not overwritten by the
            ' selection colours.
            GoTo la4
' la1 uses selection colours outright in non-Free modes when no edit is in progress. In Free mode,
' or while editing, a cell that shows a focus rectangle, or any cell once _hasLockedCells is set,
' keeps its ordinary colours, so the focus rectangle alone marks it. Otherwise the selection
' colours apply.
la1:
            If _selectionMode <> RenteTia.SelectionMode.Free And Not _isEditing Then
                BackColor = _selectionBackColor
                ForeColor = _selectionForeColor
            ElseIf drawfocusrect OrElse _hasLockedCells Then
                If _alternateRows Then
                    If (row - _firstRow) Mod 2 = 0 Then
                        BackColor = _cellBackColor
                    Else
                        BackColor = _cellBackColorAlt
                    End If
                    If _currencyManager Is Nothing Then
                        If row < _firstRow + _fixedRowCount OrElse col < _firstColumn + _fixedColumnCount Then
                            ForeColor = _frozenForeColor
                        Else
                            ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                        End If
                    Else
                        ForeColor = _columns(_columnOrder(col)).ForeColor
                    End If
                ElseIf _currencyManager Is Nothing Then
                    If row < _firstRow + _fixedRowCount OrElse col < _firstColumn + _fixedColumnCount Then
                        If _frozenBackColor = _defaultFrozenBackColor Then
                            BackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                        Else
                            BackColor = _frozenBackColor
                        End If
                        If _frozenForeColor = _defaultFrozenForeColor Then
                            ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                        Else
                            ForeColor = _frozenForeColor
                        End If
                    Else
                        BackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                        ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                    End If
                Else
                    BackColor = _columns(_columnOrder(col)).BackColor
                    ForeColor = _columns(_columnOrder(col)).ForeColor
                End If
            Else
                ' Free mode or editing, with no focus rectangle and no locked cells: the cell is
                ' painted as selected.
                BackColor = _selectionBackColor
                ForeColor = _selectionForeColor
            End If

        ElseIf IsSelectedCell(row, col) Then
            If _highlightMode <> HighLightMode.Never Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <= -1 Then
                    GoTo la3
                End If
                If Not _clickPending Then
                    If _charHandled Then
                        GoTo la2
                    End If
                    If _selectionMode = RenteTia.SelectionMode.Free Then
                        GoTo la3
                    End If
                End If
            End If
la2:
            If _alternateRows Then
                If (row - _firstRow) Mod 2 = 0 Then
                    BackColor = _cellBackColor
                Else
                    BackColor = _cellBackColorAlt
                End If
                If _currencyManager Is Nothing Then
                    If row < _firstRow + _fixedRowCount OrElse col < _firstColumn + _fixedColumnCount Then
                        ForeColor = _frozenForeColor
                    Else
                        ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                    End If
                Else
                    ForeColor = _columns(_columnOrder(col)).ForeColor
                End If
            ElseIf _currencyManager Is Nothing Then
                If row < _firstRow + _fixedRowCount OrElse col < _firstColumn + _fixedColumnCount Then
                    If _frozenBackColor = _defaultFrozenBackColor Then
                        BackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                    Else
                        BackColor = _frozenBackColor
                    End If
                    If _frozenForeColor = _defaultFrozenForeColor Then
                        ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                    Else
                        ForeColor = _frozenForeColor
                    End If
                Else
                    BackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                    ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                End If
            Else
                BackColor = _columns(_columnOrder(col)).BackColor
                ForeColor = _columns(_columnOrder(col)).ForeColor
            End If
            ' Jumps over la3 so the ordinary colours from la2 survive.
            GoTo la4
la3:
            BackColor = _selectionBackColor
            ForeColor = _selectionForeColor

        Else
            ' Neither current nor selected: plain colours under the same alternating, frozen and
            ' bound rules as la0.
            If _alternateRows Then
                If (row - _firstRow) Mod 2 = 0 Then
                    BackColor = _cellBackColor
                Else
                    BackColor = _cellBackColorAlt
                End If
                If _currencyManager Is Nothing Then
                    If row < _firstRow + _fixedRowCount OrElse col < _firstColumn + _fixedColumnCount Then
                        ForeColor = _frozenForeColor
                    Else
                        ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                    End If
                Else
                    ForeColor = _columns(_columnOrder(col)).ForeColor
                End If
            ElseIf _currencyManager Is Nothing Then
                If row < _firstRow + _fixedRowCount OrElse col < _firstColumn + _fixedColumnCount Then
                    If _frozenBackColor = _defaultFrozenBackColor Then
                        BackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                    Else
                        BackColor = _frozenBackColor
                    End If
                    If _frozenForeColor = _defaultFrozenForeColor Then
                        ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                    Else
                        ForeColor = _frozenForeColor
                    End If
                Else
                    BackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                    ForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                End If
            Else
                BackColor = _columns(_columnOrder(col)).BackColor
                ForeColor = _columns(_columnOrder(col)).ForeColor
            End If
        End If
' Every branch above has assigned both BackColor and ForeColor by this point. The whole cell
' rectangle is filled under _cellClip before any overlay, text or border is drawn, so all later
' drawing sits on top of this background.
la4:
        g.SetClip(_cellClip)

        Using backBrush As New SolidBrush(BackColor)
            g.FillRectangle(backBrush, _headerBounds)
        End Using


        ' Merged cells may be only partly selected. This overlay paints selection-coloured strips
        ' for just the selected columns or rows inside the merged rectangle. It is skipped in Free
        ' mode with no pending click or handled character, when highlighting is Never, and in Free
        ' mode unless both _extendToLastRow and _multiSelect are set.
        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
            If Not _clickPending AndAlso Not _charHandled AndAlso _selectionMode = RenteTia.SelectionMode.Free Then
                GoTo jump
            End If
            If _highlightMode <> HighLightMode.Never Then
                If Not (_extendToLastRow AndAlso _multiSelect) AndAlso _selectionMode = RenteTia.SelectionMode.Free Then
                    GoTo jump
                End If
                ' The overlay is also skipped while editing, when the range's StartRow and
                ' StartColumn equal _currentCell.Width and _currentCell.Height respectively. In
                ' that case the background fill stays as painted.
                If Not _isEditing OrElse
                    _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow <> _currentCell.Width OrElse
                    _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn <> _currentCell.Height Then
                    ' Column-wise strips apply in ByColumn mode and in Free mode with a click
                    ' pending. The row-wise block below applies in ByRow, ListBox, and Free mode
                    ' with a handled character. When a click is pending and a character was
                    ' handled together in Free mode, both blocks run.
                    If _selectionMode = RenteTia.SelectionMode.ByColumn OrElse
                        (_clickPending AndAlso _selectionMode = RenteTia.SelectionMode.Free) Then
                        selCount = 0
                        ' rc starts as a zero-width strip at the cell's left edge covering the
                        ' full cell height. Each visible column of the range widens it by that
                        ' column's Height value, then the strip slides right.
                        modWin32API.SetRect(rc, CInt(_headerBounds.Left), CInt(_headerBounds.Top), CInt(_headerBounds.Left), CInt(_headerBounds.Bottom))
                        ' Hidden columns add no width but still count toward selCount when
                        ' selected, so a fully selected range still reaches the full-span total.
                        For j = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            If Not _columns(_columnOrder(j)).IsHidden Then
                                If IsSelectedCell(row, j) Then
                                    selCount += 1
                                    rc.Right = rc.Left + _columns(_columnOrder(j)).Height
                                    g.FillRectangle(New SolidBrush(_selectionBackColor), New RectangleF(rc.Left, rc.Top, rc.Right - rc.Left, rc.Bottom - rc.Top))
                                    ' The search for the next visible column k leaves k =
                                    ' EndColumn + 1 when there is none, which fails the range
                                    ' test. A grid line is drawn at a strip's right edge only
                                    ' where a selected column meets a visible unselected one.
                                    If j + 1 <= _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn Then
                                        For k = j + 1 To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                                            If Not _columns(_columnOrder(k)).IsHidden Then
                                                Exit For
                                            End If
                                        Next
                                        If k <= _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn AndAlso Not IsSelectedCell(row, k) Then
                                            If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then
                                                g.DrawLine(New Pen(_gridLineColor, _gridLineWidth), rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom)
                                            End If
                                        End If
                                    End If
                                ElseIf j + 1 <= _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn Then
                                    For k = j + 1 To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                                        If Not _columns(_columnOrder(k)).IsHidden Then
                                            Exit For
                                        End If
                                    Next
                                    If k <= _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn AndAlso IsSelectedCell(row, k) Then
                                        If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then
                                            g.DrawLine(New Pen(_gridLineColor, _gridLineWidth * 2), rc.Left + _columns(_columnOrder(j)).Height, rc.Top, rc.Left + _columns(_columnOrder(j)).Height, rc.Bottom)
                                        End If
                                    End If
                                End If
                                rc.Left = rc.Left + _columns(_columnOrder(j)).Height
                                rc.Right = rc.Left

                            ElseIf IsSelectedCell(row, j) Then
                                selCount += 1
                            End If
                        Next
                        ' The span counts hidden columns too. For StartColumn 2 and EndColumn 4,
                        ' all three columns must be selected before the text switches to the
                        ' selection fore colour; two out of three keeps the ordinary one.
                        If selCount = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn -
                               _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn + 1 Then
                            ForeColor = _selectionForeColor
                        End If
                    End If
                    If _selectionMode = RenteTia.SelectionMode.ByRow OrElse
                       _selectionMode = RenteTia.SelectionMode.ListBox OrElse
                       (_charHandled AndAlso _selectionMode = RenteTia.SelectionMode.Free) Then
                        selCount = 0
                        ' The row-wise counterpart: rc starts as a zero-height band across the
                        ' full cell width at its top edge. Each visible row adds its Width value
                        ' downward, with the same boundary-line rules as the column pass but drawn
                        ' horizontally.
                        modWin32API.SetRect(rc, CInt(_headerBounds.Left), CInt(_headerBounds.Top), CInt(_headerBounds.Right), CInt(_headerBounds.Top))
                        For i = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                            If Not _rows(_rowOrder(i)).IsHidden Then
                                If IsSelectedCell(i, col) Then
                                    selCount += 1
                                    rc.Bottom = rc.Top + _rows(_rowOrder(i)).Width
                                    g.FillRectangle(New SolidBrush(_selectionBackColor), RectangleF.FromLTRB(rc.Left, rc.Top, rc.Right, rc.Bottom))
                                    If i + 1 <= _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow Then
                                        For k = i + 1 To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                                            If Not _rows(_rowOrder(k)).IsHidden Then
                                                Exit For
                                            End If
                                        Next
                                        If k <= _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow AndAlso Not IsSelectedCell(k, col) Then
                                            If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then
                                                g.DrawLine(New Pen(_gridLineColor, _gridLineWidth), rc.Left, rc.Bottom - 1, rc.Right, rc.Bottom - 1)
                                            End If
                                        End If
                                    End If
                                ElseIf i + 1 <= _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow Then
                                    For k = i + 1 To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                                        If Not _rows(_rowOrder(k)).IsHidden Then
                                            Exit For
                                        End If
                                    Next
                                    If k <= _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow AndAlso IsSelectedCell(k, col) Then
                                        If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then
                                            g.DrawLine(New Pen(_gridLineColor, _gridLineWidth * 2), rc.Left, rc.Top + _rows(_rowOrder(i)).Width, rc.Right, rc.Top + _rows(_rowOrder(i)).Width)
                                        End If
                                    End If
                                End If
                                rc.Top = rc.Top + _rows(_rowOrder(i)).Width
                                rc.Bottom = rc.Top
                            ElseIf IsSelectedCell(i, col) Then
                                selCount += 1
                            End If
                        Next
                        ' As with columns, hidden selected rows count. With StartRow 5 and EndRow
                        ' 6, both rows must be selected for the selection fore colour.
                        If selCount = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow -
                               _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow + 1 Then
                            ForeColor = _selectionForeColor
                        End If
                    End If
                End If
            End If
        End If
jump:
        ' Display settings come from the cell's format entry in unbound grids and from the column
        ' in bound ones. The image index comes from the cell's ImageIndex or the column's Indent.
        If _currencyManager Is Nothing Then
            ta = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).TextAlign
            pa = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).PictureAlign
            fmt = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Format
            wordWrap = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).WordWrap
            imageIndex = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ImageIndex
            cellKind = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Kind
        Else
            ta = _columns(_columnOrder(col)).TextAlign
            pa = _columns(_columnOrder(col)).PictureAlign
            fmt = _columns(_columnOrder(col)).Format
            wordWrap = _columns(_columnOrder(col)).WordWrap
            imageIndex = _columns(_columnOrder(col)).Indent
            cellKind = _columns(_columnOrder(col)).Kind
        End If


        ' Content source, in priority order. The last row of a grid with a new-row slot always
        ' shows its stored Caption. A column whose IsSelected is set reads through GetCellValue.
        ' Virtual mode asks the CellValueNeeded handler. Anything else uses the stored Caption.
        ' Because the new-row test comes first, virtual mode never raises CellValueNeeded for that
        ' slot.
        If HasNewRow AndAlso row = _rowCount - 1 Then
            cellContent = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
        ElseIf _columns(_columnOrder(col)).IsSelected Then
            cellContent = GetCellValue(row, col)
        ElseIf IsVirtualMode Then

            valueArgs = New CellValueEventArgs(row, col)
            RaiseEvent CellValueNeeded(Me, valueArgs)

            cellContent = valueArgs.Value

        Else
            cellContent = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
        End If

        ' With no format string, only Calendar cells whose content is a date are rewritten; any
        ' other content is drawn as it came. The date style comes from the column even in unbound
        ' grids.
        If String.IsNullOrEmpty(fmt) Then
            If cellKind = CellType.Calendar AndAlso IsDate(cellContent) Then
                Select Case _columns(_columnOrder(col)).DateStyle
                    Case DateStyle.flexDate
                        ' Each separator is preceded by a backslash so Format treats the next
                        ' character as a literal, not as a date specifier. With separator "-", the
                        ' YMD pattern becomes yyyy\-MM\-dd. Any DateFormat other than YMD or MDY
                        ' falls to day-month-year order.
                        Select Case _defaultDateFormat
                            Case RenteTia.DateFormat.YMD
                                cellContent = Format(CDate(cellContent), "yyyy\" & _dateSeparatorText & "MM\" & _dateSeparatorText & "dd")
                            Case RenteTia.DateFormat.MDY
                                cellContent = Format(CDate(cellContent), "MM\" & _dateSeparatorText & "dd\" & _dateSeparatorText & "yyyy")
                            Case Else
                                cellContent = Format(CDate(cellContent), "dd\" & _dateSeparatorText & "MM\" & _dateSeparatorText & "yyyy")
                        End Select
                    Case DateStyle.flexTime
                        ' Time-only display uses a 24-hour clock with seconds, whatever the date
                        ' order setting.
                        cellContent = Format(CDate(cellContent), "HH:mm:ss")
                    Case Else
                        Select Case _defaultDateFormat
                            Case RenteTia.DateFormat.YMD
                                cellContent = Format(CDate(cellContent), "yyyy\" & _dateSeparatorText & "MM\" & _dateSeparatorText & "dd HH:mm:ss")
                            Case RenteTia.DateFormat.MDY
                                cellContent = Format(CDate(cellContent), "MM\" & _dateSeparatorText & "dd\" & _dateSeparatorText & "yyyy HH:mm:ss")
                            Case Else
                                cellContent = Format(CDate(cellContent), "dd\" & _dateSeparatorText & "MM\" & _dateSeparatorText & "yyyy HH:mm:ss")
                        End Select
                End Select

            End If
        Else
            Dim dbl As Double
            ' With a format string, content is first tried as a number: it is turned into text
            ' with _formatProvider and parsed as a float with group separators allowed. With a
            ' comma as group separator and fmt "N0", "1,234.4" becomes "1,234". Only content that
            ' fails as a number is tried as a date, so numeric-looking text is always formatted as
            ' a number.
            If Double.TryParse(Convert.ToString(cellContent, _formatProvider), NumberStyles.Float Or NumberStyles.AllowThousands, _formatProvider, dbl) Then
                cellContent = dbl.ToString(fmt, _formatProvider)
            ElseIf IsDate(cellContent) Then
                Dim dt As Date = Date.Parse(CStr(cellContent), _formatProvider)
                cellContent = dt.ToString(fmt, _formatProvider)
            End If
        End If

        ' The event args carry the already formatted content and the cell rectangle. The
        ' CellPainting event is raised only when owner drawing is enabled. A handler that sets
        ' Handled suppresses only the built-in checkbox, image and text; indicators, borders and
        ' the focus rectangle are still drawn afterward.
        ce = New CellPaintingEventArgs(row, col, g, _headerBounds, cellContent)
        If _ownerDrawEnabled Then
            RaiseEvent CellPainting(Me, ce)
        End If

        If Not ce.Handled Then
            If cellKind = CellType.CheckBox Then
                rc.Left = CInt(_headerBounds.Left + (_headerBounds.Width - _gridLineWidth - _checkBoxSize) / 2 + 1)
                rc.Top = CInt(_headerBounds.Top + (_headerBounds.Height - _gridLineWidth - _checkBoxSize) / 2 + 1)
                If VisualStyleRenderer.IsSupported Then
                    Dim vsr As VisualStyleRenderer
                    Dim vse As VisualStyleElement

                    ' Checked means the content's text is "True" in any letter case, or exactly
                    ' "1". Nothing, "False", "0" and any other text draw the unchecked box.
                    If cellContent IsNot Nothing AndAlso (String.Equals(cellContent.ToString, "True", StringComparison.OrdinalIgnoreCase) OrElse cellContent.ToString = "1") Then
                        vse = VisualStyleElement.Button.CheckBox.CheckedNormal
                    Else
                        vse = VisualStyleElement.Button.CheckBox.UncheckedNormal
                    End If

                    vsr = New VisualStyleRenderer(vse)
                    vsr.DrawBackground(g, New Rectangle(rc.Left, rc.Top, _checkBoxSize, _checkBoxSize))
                Else
                    If cellContent IsNot Nothing AndAlso (String.Equals(cellContent.ToString, "True", StringComparison.OrdinalIgnoreCase) OrElse cellContent.ToString = "1") Then
                        ' Without visual styles the box comes from icon resources looked up next
                        ' to this control's type. DrawIcon draws the icon at its own size, so
                        ' _checkBoxSize only affects the centring offset here.
                        Using ic As New Icon(Me.GetType, "Check.ico")
                            g.DrawIcon(ic, rc.Left, rc.Top)
                        End Using
                    Else
                        Using ic As New Icon(Me.GetType, "UnCheck.ico")
                            g.DrawIcon(ic, rc.Left, rc.Top)
                        End Using
                    End If
                End If

            Else
                ' Text area: the cell inset by _cellMargin on every side and additionally by
                ' _gridLineWidth on the right and bottom. For bounds 0,0–80,20, margin 2 and grid
                ' width 1, the result is 2,2–77,17. _textBounds is a shared field, so it must be
                ' rebuilt here before every use.
                _textBounds = RectangleF.FromLTRB(_headerBounds.Left + _cellMargin, _headerBounds.Top + _cellMargin, _headerBounds.Right - _gridLineWidth - _cellMargin, _headerBounds.Bottom - _gridLineWidth - _cellMargin)

                ' The image is drawn only for an index inside the image list's range, and before
                ' the text so the text paints over it. A negative index means no image.
                If _imageList IsNot Nothing AndAlso imageIndex >= 0 AndAlso imageIndex < _imageList.Images.Count Then
                    DrawCellImage(g, row, col, _headerBounds, imageIndex, pa)
                End If

                ' Empty content, or a text clip with no width or height, skips the text entirely
                ' and leaves only the background and image.
                If cellContent IsNot Nothing AndAlso cellContent.ToString.Length > 0 AndAlso
                (_textClip.Width > 0 AndAlso _textClip.Height > 0) Then
                    ' The font is cloned from the cell format (unbound) or the column (bound).
                    ' This lets the Dispose call after drawing release only the copy and never the
                    ' font the format or column keeps.
                    Dim f1 As Font = CType(If(_currencyManager Is Nothing, _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Clone, _columns(_columnOrder(col)).CellFont.Clone), Font)
                    Dim stringformat As New StringFormat

                    ' Word wrap: for centre and bottom alignments the wrapped height is measured
                    ' at the current width, and _textBounds shrinks to that height and moves into
                    ' place. Bounds 40 high with text measuring 16 give Y increased by 12 for
                    ' centre, or by 24 for bottom. Top alignments keep the full bounds.
                    If wordWrap Then
                        Select Case ta
                            Case TextAlignment.LeftCenter
                                stringformat.LineAlignment = StringAlignment.Center
                                Dim sz = g.MeasureString(cellContent.ToString, f1, New SizeF(_textBounds.Width, Single.MaxValue), stringformat)
                                _textBounds.Y = _textBounds.Top + (_textBounds.Height - sz.Height) / 2
                                _textBounds.Height = sz.Height
                            Case TextAlignment.CenterCenter
                                stringformat.Alignment = StringAlignment.Center
                                stringformat.LineAlignment = StringAlignment.Center
                                Dim sz = g.MeasureString(cellContent.ToString, f1, New SizeF(_textBounds.Width, Single.MaxValue), stringformat)
                                _textBounds.Y = _textBounds.Top + (_textBounds.Height - sz.Height) / 2
                                _textBounds.Height = sz.Height
                            Case TextAlignment.RightCenter
                                stringformat.Alignment = StringAlignment.Far
                                stringformat.LineAlignment = StringAlignment.Center
                                Dim sz = g.MeasureString(cellContent.ToString, f1, New SizeF(_textBounds.Width, Single.MaxValue), stringformat)
                                _textBounds.Y = _textBounds.Top + (_textBounds.Height - sz.Height) / 2
                                _textBounds.Height = sz.Height
                            ' LeftTop needs nothing: a new StringFormat already aligns near on
                            ' both axes.
                            Case TextAlignment.LeftTop
                            Case TextAlignment.CenterTop
                                stringformat.Alignment = StringAlignment.Center
                            Case TextAlignment.RightTop
                                stringformat.Alignment = StringAlignment.Far
                            Case TextAlignment.LeftBottom
                                stringformat.LineAlignment = StringAlignment.Far
                                Dim sz = g.MeasureString(cellContent.ToString, f1, New SizeF(_textBounds.Width, Single.MaxValue), stringformat)
                                _textBounds.Y = _textBounds.Bottom - sz.Height
                                _textBounds.Height = sz.Height
                            Case TextAlignment.CenterBottom
                                stringformat.Alignment = StringAlignment.Center
                                stringformat.LineAlignment = StringAlignment.Far
                                Dim sz = g.MeasureString(cellContent.ToString, f1, New SizeF(_textBounds.Width, Single.MaxValue), stringformat)
                                _textBounds.Y = _textBounds.Bottom - sz.Height
                                _textBounds.Height = sz.Height
                            Case TextAlignment.RightBottom
                                stringformat.Alignment = StringAlignment.Far
                                stringformat.LineAlignment = StringAlignment.Far
                                Dim sz = g.MeasureString(cellContent.ToString, f1, New SizeF(_textBounds.Width, Single.MaxValue), stringformat)
                                _textBounds.Y = _textBounds.Bottom - sz.Height
                                _textBounds.Height = sz.Height
                        End Select
                        ' Drawing is clipped to _textClip, so text that overflows the adjusted
                        ' bounds is cut there. The clip is set back to _cellClip after the text
                        ' step.
                        g.SetClip(_textClip)
                        Using textBrush As New SolidBrush(ForeColor)
                            g.DrawString(cellContent.ToString, f1, textBrush, _textBounds, stringformat)
                        End Using

                    Else
                        ' Ellipsis mode keeps _textBounds unchanged and relies on StringFormat
                        ' alignment. NoWrap with EllipsisCharacter trimming cuts overlong text to
                        ' a trailing ellipsis inside the bounds.
                        If _ellipsis Then
                            Select Case ta
                                Case TextAlignment.LeftTop
                                Case TextAlignment.LeftCenter
                                    stringformat.LineAlignment = StringAlignment.Center
                                Case TextAlignment.LeftBottom
                                    stringformat.LineAlignment = StringAlignment.Far

                                Case TextAlignment.CenterTop
                                    stringformat.Alignment = StringAlignment.Center
                                Case TextAlignment.CenterCenter
                                    stringformat.Alignment = StringAlignment.Center
                                    stringformat.LineAlignment = StringAlignment.Center
                                Case TextAlignment.CenterBottom
                                    stringformat.Alignment = StringAlignment.Center
                                    stringformat.LineAlignment = StringAlignment.Far

                                Case TextAlignment.RightTop
                                    stringformat.Alignment = StringAlignment.Far
                                Case TextAlignment.RightCenter
                                    stringformat.Alignment = StringAlignment.Far
                                    stringformat.LineAlignment = StringAlignment.Center
                                Case TextAlignment.RightBottom
                                    stringformat.Alignment = StringAlignment.Far
                                    stringformat.LineAlignment = StringAlignment.Far

                            End Select
                            stringformat.FormatFlags = StringFormatFlags.NoWrap
                            stringformat.Trimming = StringTrimming.EllipsisCharacter

                        Else
                            ' No wrap and no ellipsis. Left alignments keep the bounds, so long
                            ' text runs off the right and is clipped. Centre and right alignments
                            ' measure the unconstrained width and resize _textBounds to exactly
                            ' that width, so overflow spills left as well. A 100-wide text centred
                            ' in bounds at X 2, width 75, gets X = 2 + (75 − 100) / 2 = −10.5 and
                            ' width 100.
                            Select Case ta
                                Case TextAlignment.LeftTop
                                    stringformat.Trimming = StringTrimming.None
                                    stringformat.FormatFlags = StringFormatFlags.NoWrap
                                Case TextAlignment.LeftCenter
                                    stringformat.LineAlignment = StringAlignment.Center
                                    stringformat.Trimming = StringTrimming.None
                                    stringformat.FormatFlags = StringFormatFlags.NoWrap
                                Case TextAlignment.LeftBottom
                                    stringformat.LineAlignment = StringAlignment.Far
                                    stringformat.Trimming = StringTrimming.None
                                    stringformat.FormatFlags = StringFormatFlags.NoWrap

                                Case TextAlignment.CenterTop
                                    stringformat.Alignment = StringAlignment.Center
                                    stringformat.Trimming = StringTrimming.None
                                    stringformat.FormatFlags = StringFormatFlags.NoWrap
                                    Dim SZ = g.MeasureString(cellContent.ToString, f1, New SizeF(Single.MaxValue, Single.MaxValue), stringformat)
                                    _textBounds.X = _textBounds.Left + (_textBounds.Width - SZ.Width) / 2
                                    _textBounds.Width = SZ.Width
                                Case TextAlignment.CenterCenter
                                    stringformat.Alignment = StringAlignment.Center
                                    stringformat.LineAlignment = StringAlignment.Center
                                    stringformat.Trimming = StringTrimming.None
                                    stringformat.FormatFlags = StringFormatFlags.NoWrap
                                    Dim SZ = g.MeasureString(cellContent.ToString, f1, New SizeF(Single.MaxValue, Single.MaxValue), stringformat)
                                    _textBounds.X = _textBounds.Left + (_textBounds.Width - SZ.Width) / 2
                                    _textBounds.Width = SZ.Width
                                Case TextAlignment.CenterBottom
                                    stringformat.Alignment = StringAlignment.Center
                                    stringformat.LineAlignment = StringAlignment.Far
                                    stringformat.Trimming = StringTrimming.None
                                    stringformat.FormatFlags = StringFormatFlags.NoWrap
                                    Dim SZ = g.MeasureString(cellContent.ToString, f1, New SizeF(Single.MaxValue, Single.MaxValue), stringformat)
                                    _textBounds.X = _textBounds.Left + (_textBounds.Width - SZ.Width) / 2
                                    _textBounds.Width = SZ.Width

                                Case TextAlignment.RightTop
                                    stringformat.Alignment = StringAlignment.Far
                                    stringformat.Trimming = StringTrimming.None
                                    stringformat.FormatFlags = StringFormatFlags.NoWrap
                                    Dim SZ = g.MeasureString(cellContent.ToString, f1, New SizeF(Single.MaxValue, Single.MaxValue), stringformat)
                                    _textBounds.X = _textBounds.Right - SZ.Width
                                    _textBounds.Width = SZ.Width
                                Case TextAlignment.RightCenter
                                    stringformat.Alignment = StringAlignment.Far
                                    stringformat.LineAlignment = StringAlignment.Center
                                    stringformat.Trimming = StringTrimming.None
                                    stringformat.FormatFlags = StringFormatFlags.NoWrap
                                    Dim SZ = g.MeasureString(cellContent.ToString, f1, New SizeF(Single.MaxValue, Single.MaxValue), stringformat)
                                    _textBounds.X = _textBounds.Right - SZ.Width
                                    _textBounds.Width = SZ.Width
                                Case TextAlignment.RightBottom
                                    stringformat.Alignment = StringAlignment.Far
                                    stringformat.LineAlignment = StringAlignment.Far
                                    stringformat.Trimming = StringTrimming.None
                                    stringformat.FormatFlags = StringFormatFlags.NoWrap

                                    Dim SZ = g.MeasureString(cellContent.ToString, f1, New SizeF(Single.MaxValue, Single.MaxValue), stringformat)
                                    _textBounds.X = _textBounds.Right - SZ.Width
                                    _textBounds.Width = SZ.Width

                            End Select
                        End If

                        g.SetClip(_textClip)
                        Using textBrush As New SolidBrush(ForeColor)
                            g.DrawString(cellContent.ToString, f1, textBrush, _textBounds, stringformat)
                        End Using
                    End If
                    ' Releases the cloned font and the StringFormat made for this cell. Neither
                    ' object outlives this call.
                    f1.Dispose()
                    stringformat.Dispose()
                End If
            End If
        End If

        ' Indicators and borders are drawn under the cell clip, not the narrower text clip left by
        ' the text step.
        g.SetClip(_cellClip)

        ' Error icons need a cell at least 18 by 18. The icon's left edge sits 16 pixels inside
        ' the right edge, and it is centred vertically as if 14 pixels tall: a 20-high cell places
        ' it 3 pixels below the top.
        If ShowErrorIndicators AndAlso
          (_headerBounds.Width >= 18 AndAlso _headerBounds.Height >= 18) Then
            ' Bound and virtual grids ask the CellErrorTextNeeded handler on every paint of a cell
            ' at or past _firstRow and _firstColumn. The stored text is passed in and the
            ' handler's answer is stored back in the cell's ErrorText. Other grids draw from ErrorText
            ' as stored.
            If _currencyManager IsNot Nothing OrElse IsVirtualMode Then
                If row >= _firstRow AndAlso col >= _firstColumn Then
                    Dim errorArgs = New CellErrorTextNeededEventArgs(row, col, _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ErrorText)
                    RaiseEvent CellErrorTextNeeded(Me, errorArgs)
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ErrorText = errorArgs.ErrorText
                End If
            End If
            ' VB Trim and Len treat Nothing as an empty string. Error text that is missing, empty
            ' or only spaces draws no icon.
            If Len(Trim(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ErrorText)) > 0 Then
                Using errIcon As New Icon(Me.GetType, "Error.ico")
                    g.DrawIcon(errIcon, CInt(_headerBounds.Right - 16), CInt(_headerBounds.Top + (_headerBounds.Height - 14) / 2))
                End Using

            End If
        End If

        If ShowCommentIndicators AndAlso
            (_headerBounds.Width >= CommentIndicatorSize3 AndAlso _headerBounds.Height >= CommentIndicatorSize3) Then
            ' Same exchange as for error text: bound and virtual grids pass the stored comment to
            ' the CellCommentTextNeeded handler on each paint and store the answer back.
            If _currencyManager IsNot Nothing OrElse IsVirtualMode Then
                If row >= _firstRow AndAlso col >= _firstColumn Then
                    Dim commentArgs = New CellCommentTextNeededEventArgs(row, col, _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).CommentText)
                    RaiseEvent CellCommentTextNeeded(Me, commentArgs)
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).CommentText = commentArgs.CommentText
                End If
            End If
            If Len(Trim(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).CommentText)) > 0 Then
                ' A right-angled triangle filling the top-right corner, with legs
                ' CommentIndicatorSize3 long along the top and right edges. The size test above
                ' ensures it fits inside the cell.
                Dim indicatorPoints(2) As Point
                indicatorPoints(0) = New Point(CInt(_headerBounds.Right - CommentIndicatorSize3), CInt(_headerBounds.Top))
                indicatorPoints(1) = New Point(CInt(_headerBounds.Right), CInt(_headerBounds.Top))
                indicatorPoints(2) = New Point(CInt(_headerBounds.Right), CInt(_headerBounds.Top + CommentIndicatorSize3))
                Dim p As GraphicsPath
                p = New GraphicsPath
                p.AddPolygon(indicatorPoints)
                g.FillPath(New SolidBrush(_commentIndicatorColorValue), p)
                p.Dispose()
            End If
        End If


        ' A cell outside any merge draws only its own bottom and right edges. The neighbours below
        ' and to the right get their top and left edges from this cell, so each shared edge is
        ' painted once per pair of cells.
        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1 Then
            For nextRow = row + 1 To _rowCount - 1
                If Not _rows(_rowOrder(nextRow)).IsHidden Then
                    Exit For
                End If
            Next

            For nextCol = col + 1 To _columnCount - 1
                If Not _columns(_columnOrder(nextCol)).IsHidden Then Exit For
            Next

            ' Bottom edge: the cell's own RightStyle and RightColor win; otherwise the next
            ' visible row's BottomStyle and BottomColor are used. With no next visible row
            ' (nextRow = _rowCount), only the cell's own entry is consulted.
            If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).RightStyle <> LineStyle.None Then
                Linestyle1 = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).RightStyle
                linecolor = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).RightColor
            ElseIf nextRow < _rowCount AndAlso CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).BottomStyle <> LineStyle.None Then
                Linestyle1 = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).BottomStyle
                linecolor = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).BottomColor
            End If
            ' Thin and Thick are drawn with pens 2 and 4 wide, centred on the bottom line, so half
            ' of each falls outside the cell. Dot goes through DrawDashedLine one pixel higher.
            ' With no style, a grid line is drawn only when horizontal grid lines are enabled.
            Select Case Linestyle1
                Case LineStyle.Thin
                    linewidth = 1

                    Using pn As New Pen(linecolor, 2)
                        g.DrawLine(pn, _headerBounds.Left, _headerBounds.Bottom, _headerBounds.Right, _headerBounds.Bottom)
                    End Using
                Case LineStyle.Thick
                    linewidth = 2
                    Using pn As New Pen(linecolor, 4)
                        g.DrawLine(pn, _headerBounds.Left, _headerBounds.Bottom, _headerBounds.Right, _headerBounds.Bottom)
                    End Using
                Case LineStyle.Dot
                    linewidth = 1
                    DrawDashedLine(g, _headerBounds.Left, _headerBounds.Bottom - 1, _headerBounds.Right, _headerBounds.Bottom - 1, linecolor)
                Case LineStyle.None
                    If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then
                        Using pn As New Pen(_gridLineColor, 2)
                            g.DrawLine(pn, _headerBounds.Left, _headerBounds.Bottom, _headerBounds.Right, _headerBounds.Bottom)
                        End Using
                    End If

            End Select


            ' Right edge, by the same rule: the cell's LeftStyle first, then the next visible
            ' column's TopStyle.
            If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).LeftStyle <> LineStyle.None Then
                Linestyle2 = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).LeftStyle
                linecolor2 = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).LeftColor
            ElseIf nextCol < _columnCount AndAlso CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle <> LineStyle.None Then
                Linestyle2 = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle
                linecolor2 = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopColor
            End If
            Select Case Linestyle2
                Case LineStyle.Thin
                    g.DrawLine(New Pen(linecolor2, 2), _headerBounds.Right, _headerBounds.Top, _headerBounds.Right, _headerBounds.Bottom)
                Case LineStyle.Thick
                    g.DrawLine(New Pen(linecolor2, 4), _headerBounds.Right, _headerBounds.Top, _headerBounds.Right, _headerBounds.Bottom)
                Case LineStyle.Dot
                    DrawDashedLine(g, _headerBounds.Right - 1, _headerBounds.Top, _headerBounds.Right - 1, _headerBounds.Bottom, linecolor2)
                Case LineStyle.None
                    If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then
                        ' The grid segment stops linewidth pixels above the bottom. After a Thick
                        ' styled bottom (linewidth 2) it ends 2 pixels short, so the styled border
                        ' is not overdrawn. With no styled bottom, linewidth stays 0 and the full
                        ' height is drawn.
                        g.DrawLine(New Pen(_gridLineColor, 2), _headerBounds.Right, _headerBounds.Top, _headerBounds.Right, _headerBounds.Bottom - linewidth)
                    End If
            End Select
            ' Corner patch where styled borders meet at the bottom-right. Its height y comes from
            ' the diagonal neighbour's BottomStyle, else the right neighbour's RightStyle. Its
            ' width x comes from the diagonal's TopStyle, else the lower neighbour's LeftStyle,
            ' whose colour is used. A Thick width and a Thin height give a 2-by-1 fill at (Right −
            ' 2, Bottom − 1).
            If nextRow < _rowCount AndAlso nextCol < _columnCount Then
                If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).BottomStyle <> LineStyle.None Then
                    If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).BottomStyle = LineStyle.Thick Then
                        y = 2
                    Else
                        y = 1
                    End If
                ElseIf CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).RightStyle <> LineStyle.None Then
                    If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).RightStyle = LineStyle.Thick Then
                        y = 2
                    Else
                        y = 1
                    End If
                End If

                If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle <> LineStyle.None Then
                    If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle = LineStyle.Thick Then
                        x = 2
                    Else
                        x = 1
                    End If
                    cornerColor = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopColor
                ElseIf CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).LeftStyle <> LineStyle.None Then
                    If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).LeftStyle = LineStyle.Thick Then
                        x = 2
                    Else
                        x = 1
                    End If
                    cornerColor = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).LeftColor
                End If


                If x > 0 AndAlso y > 0 Then
                    g.FillRectangle(New SolidBrush(cornerColor), New RectangleF(_headerBounds.Right - x, _headerBounds.Bottom - y, x, y))
                End If
            End If
        Else

            ' Merged cells draw their bottom and right borders for the whole range, segment by
            ' segment. The neighbours are the first visible row and column beyond the range's end,
            ' found the same way as for a plain cell.
            For nextRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow + 1 To _rowCount - 1
                If Not _rows(_rowOrder(nextRow)).IsHidden Then
                    Exit For
                End If
            Next

            For nextCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn + 1 To _columnCount - 1
                If Not _columns(_columnOrder(nextCol)).IsHidden Then Exit For
            Next
            ' With a visible row below, each visible column of the range contributes one bottom
            ' segment. Segments start at _headerBounds.Left and advance by each column's Height
            ' value; columns whose Height is 0 are skipped entirely.
            If nextRow < _rowCount Then
                x = CInt(_headerBounds.Left)
                prevCol = -1
                For gcol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                    If Not _columns(_columnOrder(gcol)).IsHidden AndAlso _columns(_columnOrder(gcol)).Height <> 0 Then

                        joinWidth = 0
                        ' From the second segment on, the start is pulled left by joinWidth when
                        ' the row below has a styled TopStyle at this column, or a LeftStyle at
                        ' the previous column. A styled segment then closes the gap left at that
                        ' junction. Plain grid-line segments ignore joinWidth.
                        If prevCol >= 0 Then

                            If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(gcol)).BorderIndex).TopStyle <> LineStyle.None Then
                                If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(gcol)).BorderIndex).TopStyle = LineStyle.Thick Then
                                    joinWidth = 2
                                Else
                                    joinWidth = 1
                                End If
                            ElseIf CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(prevCol)).BorderIndex).LeftStyle <> LineStyle.None Then
                                If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(prevCol)).BorderIndex).LeftStyle = LineStyle.Thick Then
                                    joinWidth = 2
                                Else
                                    joinWidth = 1
                                End If
                            End If
                        End If
                        prevCol = gcol
                        Linestyle1 = LineStyle.None
                        ' linewidth is reset for every column, so after the loop it holds the
                        ' value for the last visible column. The right-edge pass later uses it to
                        ' shorten the grid segment at the bottom-right corner.
                        linewidth = 0

                        ' The style is read from the last non-hidden row of the range, found by
                        ' scanning upward from EndRow.
                        For grow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow Step -1
                            If Not _rows(_rowOrder(grow)).IsHidden Then Exit For
                        Next
                        If CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).RightStyle <> LineStyle.None Then
                            Linestyle1 = CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).RightStyle
                            linecolor = CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).RightColor
                        ElseIf CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(gcol)).BorderIndex).BottomStyle <> LineStyle.None Then
                            Linestyle1 = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(gcol)).BorderIndex).BottomStyle
                            linecolor = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(gcol)).BorderIndex).BottomColor
                        End If
                        Select Case Linestyle1
                            Case LineStyle.Thin
                                linewidth = 1
                                g.DrawLine(New Pen(linecolor, 2), CSng(x - joinWidth), _headerBounds.Bottom, CSng(x + _columns(_columnOrder(gcol)).Height), _headerBounds.Bottom)
                            Case LineStyle.Thick
                                linewidth = 2
                                g.DrawLine(New Pen(linecolor, 4), CSng(x - joinWidth), _headerBounds.Bottom, CSng(x + _columns(_columnOrder(gcol)).Height), _headerBounds.Bottom)
                            Case LineStyle.Dot
                                linewidth = 1
                                DrawDashedLine(g, x - joinWidth, _headerBounds.Bottom - 1, x + _columns(_columnOrder(gcol)).Height, _headerBounds.Bottom - 1, linecolor)
                            Case LineStyle.None
                                If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then
                                    g.DrawLine(New Pen(_gridLineColor, 2), CSng(x), _headerBounds.Bottom, CSng(x + _columns(_columnOrder(gcol)).Height), _headerBounds.Bottom)
                                End If
                        End Select

                        x = x + _columns(_columnOrder(gcol)).Height
                    End If
                Next gcol
            Else
                ' No visible row below the range: only the last visible row's own RightStyle
                ' applies. Plain grid-line segments are drawn where it has none, and no junction
                ' offsets are needed.
                For grow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow Step -1
                    If Not _rows(_rowOrder(grow)).IsHidden Then
                        Exit For
                    End If
                Next

                x = CInt(_headerBounds.Left)
                For gcol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                    If Not _columns(_columnOrder(gcol)).IsHidden And Not _columns(_columnOrder(gcol)).Height = 0 Then
                        If CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).RightStyle <> LineStyle.None Then
                            Select Case CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).RightStyle
                                Case LineStyle.Thin
                                    linewidth = 1
                                    g.DrawLine(New Pen(CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).RightColor, 2), CSng(x), _headerBounds.Bottom, CSng(x + _columns(_columnOrder(gcol)).Height), _headerBounds.Bottom)
                                Case LineStyle.Thick
                                    linewidth = 2
                                    g.DrawLine(New Pen(CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).RightColor, 4), CSng(x), _headerBounds.Bottom, CSng(x + _columns(_columnOrder(gcol)).Height), _headerBounds.Bottom)
                                Case LineStyle.Dot
                                    linewidth = 1
                                    DrawDashedLine(g, x, _headerBounds.Bottom - 1, x + _columns(_columnOrder(gcol)).Height, _headerBounds.Bottom - 1, CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).RightColor)
                            End Select
                        Else
                            If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then
                                g.DrawLine(New Pen(_gridLineColor, 2), CSng(x), _headerBounds.Bottom, CSng(x + _columns(_columnOrder(gcol)).Height), _headerBounds.Bottom)
                            End If

                        End If
                        x = x + _columns(_columnOrder(gcol)).Height
                    End If
                Next gcol
            End If

            ' Right-edge counterpart: one segment per visible row of the range, stepping down from
            ' _headerBounds.Top by each row's Width value. The style comes from the last visible
            ' column's LeftStyle, else the next column's TopStyle, and joinHeight mirrors
            ' joinWidth.
            If nextCol < _columnCount Then
                y = CInt(_headerBounds.Top)
                prevRow = -1
                For grow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                    If Not _rows(_rowOrder(grow)).IsHidden AndAlso _rows(_rowOrder(grow)).Width <> 0 Then
                        joinHeight = 0
                        If prevRow >= 0 Then

                            If CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(nextCol)).BorderIndex).BottomStyle <> LineStyle.None Then
                                If CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(nextCol)).BorderIndex).BottomStyle = LineStyle.Thick Then
                                    joinHeight = 2
                                Else
                                    joinHeight = 1
                                End If
                            ElseIf CellStyles(_rows(_rowOrder(prevRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).RightStyle <> LineStyle.None Then
                                If CellStyles(_rows(_rowOrder(prevRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).RightStyle = LineStyle.Thick Then
                                    joinHeight = 2
                                Else
                                    joinHeight = 1
                                End If
                            End If
                        End If
                        prevRow = grow
                        Linestyle2 = LineStyle.None
                        For gcol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn Step -1
                            If Not _columns(_columnOrder(gcol)).IsHidden Then Exit For
                        Next

                        If CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).LeftStyle <> LineStyle.None Then

                            Linestyle2 = CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).LeftStyle
                            linecolor2 = CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).LeftColor
                        ElseIf CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle <> LineStyle.None Then
                            Linestyle2 = CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle
                            linecolor2 = CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopColor
                        End If

                        Select Case Linestyle2
                            Case LineStyle.Thin
                                g.DrawLine(New Pen(linecolor2, 2), _headerBounds.Right, CSng(y - joinHeight), _headerBounds.Right, CSng(y + _rows(_rowOrder(grow)).Width))

                            Case LineStyle.Thick
                                g.DrawLine(New Pen(linecolor2, 4), _headerBounds.Right, CSng(y - joinHeight), _headerBounds.Right, CSng(y + _rows(_rowOrder(grow)).Width))

                            Case LineStyle.Dot
                                DrawDashedLine(g, _headerBounds.Right - 1, y - joinHeight, _headerBounds.Right - 1, y + _rows(_rowOrder(grow)).Width, linecolor2)


                            Case LineStyle.None
                                If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then
                                    ' Only the segment in the range's EndRow is shortened by
                                    ' linewidth, so it clears the styled bottom border. If EndRow
                                    ' itself is hidden, no segment is shortened.
                                    If grow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow Then
                                        g.DrawLine(New Pen(_gridLineColor, 2), _headerBounds.Right, CSng(y), _headerBounds.Right, CSng(y + _rows(_rowOrder(grow)).Width - linewidth))
                                    Else
                                        g.DrawLine(New Pen(_gridLineColor, 2), _headerBounds.Right, CSng(y), _headerBounds.Right, CSng(y + _rows(_rowOrder(grow)).Width))
                                    End If
                                End If

                        End Select
                        y = y + _rows(_rowOrder(grow)).Width

                    End If
                Next grow
            Else
                ' No visible column to the right: the last visible column's own LeftStyle decides
                ' each row segment, falling back to vertical grid lines when it has none.
                For gcol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn Step -1
                    If Not _columns(_columnOrder(gcol)).IsHidden Then
                        Exit For
                    End If
                Next
                y = CInt(_headerBounds.Top)
                For grow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                    If Not _rows(_rowOrder(grow)).IsHidden And Not _rows(_rowOrder(grow)).Width = 0 Then

                        If CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).LeftStyle <> LineStyle.None Then
                            Select Case CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).LeftStyle
                                Case LineStyle.Thin
                                    g.DrawLine(New Pen(CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).LeftColor, 2), _headerBounds.Right, CSng(y), _headerBounds.Right, CSng(y + _rows(_rowOrder(grow)).Width))
                                Case LineStyle.Thick
                                    g.DrawLine(New Pen(CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).LeftColor, 4), _headerBounds.Right, CSng(y), _headerBounds.Right, CSng(y + _rows(_rowOrder(grow)).Width))
                                Case LineStyle.Dot
                                    DrawDashedLine(g, _headerBounds.Right - 1, y, _headerBounds.Right - 1, y + _rows(_rowOrder(grow)).Width, CellStyles(_rows(_rowOrder(grow)).CellDetails(_columnOrder(gcol)).BorderIndex).LeftColor)
                            End Select
                        Else
                            If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then
                                g.DrawLine(New Pen(_gridLineColor, 2), _headerBounds.Right, CSng(y), _headerBounds.Right, CSng(y + _rows(_rowOrder(grow)).Width))
                            End If
                        End If

                        y = y + _rows(_rowOrder(grow)).Width
                    End If
                Next grow
            End If

        End If

        ' InnerHorizontalStyle draws a diagonal from the bottom-left corner to the top-right
        ' corner. The Thick variant uses a 2-pixel pen and stops 2 pixels in from the bottom and
        ' right edges, so it stays clear of those borders.
        If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).InnerHorizontalStyle <> LineStyle.None Then

            Select Case CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).InnerHorizontalStyle
                Case LineStyle.Thin
                    g.DrawLine(New Pen(CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).HorizontalColor, 1), _headerBounds.Left, _headerBounds.Bottom - 1, _headerBounds.Right - 1, _headerBounds.Top)
                Case LineStyle.Thick
                    g.DrawLine(New Pen(CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).HorizontalColor, 2), _headerBounds.Left, _headerBounds.Bottom - 2, _headerBounds.Right - 2, _headerBounds.Top)
                Case LineStyle.Dot
                    DrawDashedLine(g, _headerBounds.Left, _headerBounds.Bottom - 1, _headerBounds.Right - 1, _headerBounds.Top, CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).HorizontalColor)
            End Select

        End If


        ' InnerVerticalStyle draws the opposite diagonal, top-left to bottom-right. It is drawn
        ' after the other diagonal, so where they cross this one is on top.
        If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).InnerVerticalStyle <> LineStyle.None Then

            Select Case CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).InnerVerticalStyle
                Case LineStyle.Thin
                    g.DrawLine(New Pen(CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).VerticalColor, 1), _headerBounds.Left, _headerBounds.Top, _headerBounds.Right - 1, _headerBounds.Bottom - 1)
                Case LineStyle.Thick
                    g.DrawLine(New Pen(CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).VerticalColor, 2), _headerBounds.Left - 1, _headerBounds.Top - 1, _headerBounds.Right - 2, _headerBounds.Bottom - 2)
                Case LineStyle.Dot
                    DrawDashedLine(g, _headerBounds.Left, _headerBounds.Top, _headerBounds.Right - 1, _headerBounds.Bottom - 1, CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).VerticalColor)
            End Select

        End If


        ' The focus rectangle is skipped for rows or columns whose Width or Height is 1 or less.
        ' Its right edge pulls in by _gridLineWidth when vertical grid lines, the cell's LeftStyle
        ' or the next column's TopStyle put a line there, so the dotted frame sits inside that
        ' line. The bottom edge follows the same rule.
        If drawfocusrect AndAlso _rows(_rowOrder(row)).Width > 1 AndAlso _columns(_columnOrder(col)).Height > 1 Then
            rc.Right = CInt(_headerBounds.Right)
            If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical OrElse CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).LeftStyle <> LineStyle.None Then
                rc.Right = CInt(_headerBounds.Right - _gridLineWidth)
            ElseIf nextCol < _columnCount AndAlso CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle <> LineStyle.None Then
                rc.Right = CInt(_headerBounds.Right - _gridLineWidth)
            End If
            rc.Bottom = CInt(_headerBounds.Bottom)
            If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal OrElse CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).RightStyle <> LineStyle.None Then
                rc.Bottom = CInt(_headerBounds.Bottom - _gridLineWidth)
            ElseIf nextRow < _rowCount AndAlso CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).BottomStyle <> LineStyle.None Then
                rc.Bottom = CInt(_headerBounds.Bottom - _gridLineWidth)
            End If
            ' The left and top come straight from _headerBounds. Only right and bottom were
            ' adjusted above.
            modWin32API.SetRect(rc, CInt(_headerBounds.Left), CInt(_headerBounds.Top), rc.Right, rc.Bottom)
            ' While the device context is borrowed with GetHdc, the Graphics object cannot be
            ' used. It is released immediately after the single Win32 drawing call so the caller
            ' can keep painting.
            Dim lret As IntPtr = g.GetHdc
            modWin32API.DrawFocusRect(lret, rc)
            g.ReleaseHdc(lret)
        End If

    End Sub


End Class
