Partial Public Class grdView
    Inherits Control

#Region " Fields "
    ''' <summary>Input context of the grid's window: taken in New, used by WndProc for IME input and released in Dispose.</summary>
    Private _imeContext As IntPtr
    ''' <summary>Key data of the key that opened the editor, handed to KeyDownEdit by StartEdit.</summary>
    Private _lastKeyData As Keys
    ''' <summary>Set by StartEdit once an editor has been shown.</summary>
    Private _editorShown As Boolean
    ''' <summary>The caller's _autoRedraw, kept by BeginRangeUpdate while a Range setter runs.</summary>
    Private _rangeRedraw As Boolean
#End Region

#Region " Editing Events "
    ' Each event takes the delegate whose EventArgs its RaiseEvent calls hand over.

    ''' <summary>Raised before an editor opens on a cell; Cancel keeps the cell closed.</summary>
    Public Event BeforeEdit As CellCancelEventHandler
    ''' <summary>Raised after an edit has been committed to the cell.</summary>
    Public Event AfterEdit As CellEventHandler
    ''' <summary>Raised before an edit is committed; Cancel keeps the editor open.</summary>
    Public Event CellValidating As CellCancelEventHandler
    ''' <summary>Raised while the text in an open editor changes.</summary>
    Public Event CellValueChanging As CellValueChangingEventHandler
    Public Event KeyDownEdit As KeyEditEventHandler
    Public Event KeyPressEdit As KeyPressEditEventHandler
    Public Event KeyUpEdit As KeyEditEventHandler
    ''' <summary>Raised when Escape is pressed in an open editor; Cancel keeps the edit.</summary>
    Public Event EscapeEditing As CellCancelEventHandler
    Public Event ComboDropDown As ComboDropDownEventHandler
    Public Event ComboDropDownClosed As ComboDropDownClosedEventHandler
    Public Event ComboSelectedIndexChanged As CellEventHandler
    Public Event CellButtonClick As CellButtonClickEventHandler
#End Region

#Region " Grid Events "
    Public Event BeforeSort As BeforeSortEventHandler
    Public Event AfterSort As AfterSortEventHandler
    ''' <summary>Raised before a column or row is resized with the mouse; Cancel stops it.</summary>
    Public Event BeforeUserResize As CellCancelEventHandler
    Public Event BeforeHyperlinkClick As BeforeHyperlinkClickEventHandler
    Public Event HyperlinkClick As HyperlinkClickEventHandler
    Public Event RowLeave As RowLeaveEventHandler
    ''' <summary>Raised in virtual mode when the new-row line needs a row.</summary>
    Public Event NewRowNeeded As NewRowNeededHandler
    ''' <summary>Raised for each cell of a new row so its default value can be given.</summary>
    Public Event DefaultValueNeeded As DefaultValueNeededHandler
    ''' <summary>Raised in OwnerDraw mode before a cell is painted; Handled skips the grid's own drawing.</summary>
    Public Event CellPainting As CellPaintingEventHandler
    ''' <summary>Raised when a value cannot be read from or written to the data source.</summary>
    Public Event DataError As DataErrorEventHandler
#End Region

#Region " Error Messages "
    ''' <summary>
    ''' The message for one of the grid's error codes, as ErrorInfo and the thrown exceptions
    ''' carry it.
    ''' </summary>
    Private Function GetErrorMessage(ByVal errorCode As Integer) As String
        Select Case errorCode
            Case 600 : Return "Invalid property value."
            Case 601 : Return "Invalid Row or Column specified."
            Case 606 : Return "A range cannot span both header and data cells."
            Case 607 : Return "A range cannot span both frozen and scrolling cells."
            Case 608 : Return "The first row or column of the range lies after its last row or column."
            Case 609 : Return "The count must be greater than zero."
            Case 610 : Return "The grid could not be built."
            Case 613 : Return "The selected paper size is not available on the printer."
            Case 614 : Return "No printer is installed."
            Case 615 : Return "The left and right margins leave less than 2 cm of the paper width."
            Case 616 : Return "The top and bottom margins leave less than 2 cm of the paper height."
            Case 617 : Return "The print range holds no rows or columns."
            Case Else : Return "Error " & errorCode & "."
        End Select
    End Function
#End Region

#Region " Cell Formats and Borders "
    ''' <summary>
    ''' Sets one property of a cell's format (prop 0 to 10, the CellStyle fields in their order:
    ''' TextAlign, PictureAlign, BackColor, ForeColor, CellFont, EditMask, Format, DecimalPlaces,
    ''' Digits, WordWrap, IsReadOnly) or of its border (prop 11 to 22, the BorderEdge values). Row
    ''' and col are display positions. Formats and borders are shared tables with a use count
    ''' (BorderWeight, Weight): the cell moves to an entry that already holds the new values, or to
    ''' a new one, and the old entry gives back its count. Border entry 0 means no border and is
    ''' not counted.
    ''' </summary>
    Private Sub SetCellProperty(ByVal row As Integer, ByVal col As Integer, ByVal prop As Integer, ByVal value As Object)
        Dim oldIndex As Integer
        Dim newIndex As Integer
        Dim i As Integer

        If prop < BorderEdge.Start Then
            oldIndex = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex
            Dim fmt As CellStyle = _cellFormats(oldIndex)
            Select Case prop
                Case 0 : fmt.TextAlign = CType(value, TextAlignment)
                Case 1 : fmt.PictureAlign = CType(value, PictureAlignment)
                Case 2 : fmt.BackColor = CType(value, Color)
                Case 3 : fmt.ForeColor = CType(value, Color)
                Case 4 : fmt.CellFont = CType(value, Font)
                Case 5 : fmt.EditMask = CType(value, EditMask)
                Case 6 : fmt.Format = CStr(value)
                Case 7 : fmt.DecimalPlaces = CInt(value)
                Case 8 : fmt.Digits = CShort(value)
                Case 9 : fmt.WordWrap = CBool(value)
                Case 10 : fmt.IsReadOnly = CBool(value)
            End Select
            If SameFormat(fmt, _cellFormats(oldIndex)) Then Return

            newIndex = -1
            For i = 0 To UBound(_cellFormats)
                If _cellFormats(i).BorderWeight > 0 AndAlso SameFormat(fmt, _cellFormats(i)) Then
                    newIndex = i
                    Exit For
                End If
            Next
            If newIndex = -1 Then
                ' The cell is the only user of its entry, so the entry itself changes.
                If _cellFormats(oldIndex).BorderWeight <= 1 Then
                    fmt.BorderWeight = _cellFormats(oldIndex).BorderWeight
                    _cellFormats(oldIndex) = fmt
                    Return
                End If
                For i = 0 To UBound(_cellFormats)
                    If _cellFormats(i).BorderWeight <= 0 Then
                        newIndex = i
                        Exit For
                    End If
                Next
                If newIndex = -1 Then
                    newIndex = UBound(_cellFormats) + 1
                    ReDim Preserve _cellFormats(newIndex)
                End If
                fmt.BorderWeight = 0
                _cellFormats(newIndex) = fmt
            End If
            _cellFormats(oldIndex).BorderWeight -= 1
            _cellFormats(newIndex).BorderWeight += 1
            _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex = newIndex
        Else
            oldIndex = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex
            Dim border As BorderStyles = CellStyles(oldIndex)
            ' The BorderStyles fields keep the names of the file's Borders section in another
            ' order: TopStyle is the left line, BottomStyle the top, LeftStyle the right,
            ' RightStyle the bottom, and the Inner ones the two diagonals (SaveFile, OpenFile).
            Select Case prop
                Case BorderEdge.Start : border.TopStyle = CType(value, LineStyle)
                Case BorderEdge.Header : border.BottomStyle = CType(value, LineStyle)
                Case BorderEdge.Body : border.LeftStyle = CType(value, LineStyle)
                Case BorderEdge.Footer : border.RightStyle = CType(value, LineStyle)
                Case BorderEdge.Total : border.InnerHorizontalStyle = CType(value, LineStyle)
                Case BorderEdge.Flush : border.InnerVerticalStyle = CType(value, LineStyle)
                Case BorderEdge.Close : border.TopColor = CType(value, Color)
                Case BorderEdge.Verify : border.BottomColor = CType(value, Color)
                Case BorderEdge.Commit : border.LeftColor = CType(value, Color)
                Case BorderEdge.Retry : border.RightColor = CType(value, Color)
                Case BorderEdge.Cancel : border.HorizontalColor = CType(value, Color)
                Case BorderEdge.Done : border.VerticalColor = CType(value, Color)
            End Select
            If SameBorders(border, CellStyles(oldIndex)) Then Return

            newIndex = -1
            If SameBorders(border, CellStyles(0)) Then newIndex = 0
            If newIndex = -1 Then
                For i = 1 To UBound(CellStyles)
                    If CellStyles(i).Weight > 0 AndAlso SameBorders(border, CellStyles(i)) Then
                        newIndex = i
                        Exit For
                    End If
                Next
            End If
            If newIndex = -1 Then
                If oldIndex <> 0 AndAlso CellStyles(oldIndex).Weight <= 1 Then
                    border.Weight = CellStyles(oldIndex).Weight
                    CellStyles(oldIndex) = border
                    Return
                End If
                For i = 1 To UBound(CellStyles)
                    If CellStyles(i).Weight <= 0 Then
                        newIndex = i
                        Exit For
                    End If
                Next
                If newIndex = -1 Then
                    newIndex = UBound(CellStyles) + 1
                    ReDim Preserve CellStyles(newIndex)
                End If
                border.Weight = 0
                CellStyles(newIndex) = border
            End If
            If oldIndex <> 0 Then CellStyles(oldIndex).Weight -= 1
            If newIndex <> 0 Then CellStyles(newIndex).Weight += 1
            _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex = newIndex
        End If
    End Sub

    ''' <summary>True when two format entries hold the same values; the use counts are not compared.</summary>
    Private Function SameFormat(ByRef a As CellStyle, ByRef b As CellStyle) As Boolean
        Return a.TextAlign = b.TextAlign AndAlso a.PictureAlign = b.PictureAlign AndAlso _
            a.BackColor = b.BackColor AndAlso a.ForeColor = b.ForeColor AndAlso _
            Object.Equals(a.CellFont, b.CellFont) AndAlso a.EditMask = b.EditMask AndAlso _
            a.Format = b.Format AndAlso a.DecimalPlaces = b.DecimalPlaces AndAlso a.Digits = b.Digits AndAlso _
            a.WordWrap = b.WordWrap AndAlso a.IsReadOnly = b.IsReadOnly AndAlso a.Kind = b.Kind
    End Function

    ''' <summary>True when two border entries draw the same lines; the use counts are not compared.</summary>
    Private Function SameBorders(ByRef a As BorderStyles, ByRef b As BorderStyles) As Boolean
        Return a.TopStyle = b.TopStyle AndAlso a.BottomStyle = b.BottomStyle AndAlso _
            a.LeftStyle = b.LeftStyle AndAlso a.RightStyle = b.RightStyle AndAlso _
            a.InnerHorizontalStyle = b.InnerHorizontalStyle AndAlso a.InnerVerticalStyle = b.InnerVerticalStyle AndAlso _
            a.TopColor = b.TopColor AndAlso a.BottomColor = b.BottomColor AndAlso _
            a.LeftColor = b.LeftColor AndAlso a.RightColor = b.RightColor AndAlso _
            a.HorizontalColor = b.HorizontalColor AndAlso a.VerticalColor = b.VerticalColor
    End Function

    ''' <summary>
    ''' The index of the format entry that holds the grid's defaults. An entry in use is shared;
    ''' otherwise the first unused entry (or a new one at the end) is filled with the defaults. The
    ''' caller adds the use count for the cells it points at the entry.
    ''' </summary>
    Private Function GetDefaultFormatIndex() As Integer
        Dim fmt As CellStyle
        Dim i As Integer
        Dim free As Integer = -1

        fmt.TextAlign = _defaultTextAlignment
        fmt.PictureAlign = _defaultPictureAlignment
        fmt.BackColor = _cellBackColor
        fmt.ForeColor = _cellForeColor
        fmt.CellFont = _cellFont
        fmt.EditMask = _defaultEditMask
        fmt.Format = _defaultFormat
        fmt.DecimalPlaces = _defaultIndent
        fmt.Digits = _defaultBorder
        fmt.WordWrap = _defaultWordWrap
        fmt.IsReadOnly = _defaultLocked
        fmt.Kind = _defaultCellType

        For i = 0 To UBound(_cellFormats)
            If _cellFormats(i).BorderWeight > 0 Then
                If SameFormat(fmt, _cellFormats(i)) Then Return i
            ElseIf free = -1 Then
                free = i
            End If
        Next
        If free = -1 Then
            free = UBound(_cellFormats) + 1
            ReDim Preserve _cellFormats(free)
        End If
        _cellFormats(free) = fmt
        Return free
    End Function

    ''' <summary>
    ''' Fills border entry 0, the one every cell without borders points at, with the default
    ''' lines and colour. It is never counted.
    ''' </summary>
    Private Sub ResetBorders()
        CellStyles(0).TopStyle = _defaultLeftLine
        CellStyles(0).BottomStyle = _defaultTopLine
        CellStyles(0).LeftStyle = _defaultRightLine
        CellStyles(0).RightStyle = _defaultBottomLine
        CellStyles(0).InnerHorizontalStyle = _defaultHeaderLine
        CellStyles(0).InnerVerticalStyle = _defaultFooterLine
        CellStyles(0).TopColor = _defaultCornerColor
        CellStyles(0).BottomColor = _defaultCornerColor
        CellStyles(0).LeftColor = _defaultCornerColor
        CellStyles(0).RightColor = _defaultCornerColor
        CellStyles(0).HorizontalColor = _defaultCornerColor
        CellStyles(0).VerticalColor = _defaultCornerColor
        CellStyles(0).Weight = 0
    End Sub
#End Region

#Region " Data Source Properties "
    ''' <summary>Index of the item property with this name, or -1.</summary>
    Private Function FindPropertyIndex(ByVal name As String) As Integer
        Dim props As System.ComponentModel.PropertyDescriptorCollection = _currencyManager.GetItemProperties
        Dim p As Integer
        For p = 0 To props.Count - 1
            If String.Equals(props(p).Name, name) Then Return p
        Next
        Return -1
    End Function

    Private Function GetPropertyConverter(ByVal index As Integer) As System.ComponentModel.TypeConverter
        Return _currencyManager.GetItemProperties()(index).Converter
    End Function

    Private Function GetPropertyType(ByVal index As Integer) As Type
        Return _currencyManager.GetItemProperties()(index).PropertyType
    End Function

    Private Function IsPropertyReadOnly(ByVal index As Integer) As Boolean
        Return _currencyManager.GetItemProperties()(index).IsReadOnly
    End Function
#End Region

#Region " Selection "
    ''' <summary>True when the cell lies in range (display positions).</summary>
    Private Function IsCellInRange(ByVal row As Integer, ByVal col As Integer, ByVal range As CellRange) As Boolean
        Return row >= range.StartRow AndAlso row <= range.EndRow AndAlso col >= range.StartColumn AndAlso col <= range.EndColumn
    End Function

    ''' <summary>True when the cell lies in one of the stored selected ranges.</summary>
    Private Function IsCellMarked(ByVal row As Integer, ByVal col As Integer) As Boolean
        Dim area As RenteTia.CellRange
        For Each area In _selectedRanges
            If row >= area.FirstRow AndAlso row <= area.LastRow AndAlso col >= area.FirstCol AndAlso col <= area.LastCol Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when the cell shows as selected. While a Ctrl drag runs, _activeRange adds to the
    ''' stored ranges (Fixed) or takes away from them (Fit); otherwise the stored ranges alone
    ''' decide.
    ''' </summary>
    Private Function IsSelectedCell(ByVal row As Integer, ByVal col As Integer) As Boolean
        Select Case _dragMode
            Case DragMode2.Fixed
                Return IsCellMarked(row, col) OrElse IsCellInRange(row, col, _activeRange)
            Case DragMode2.Fit
                Return IsCellMarked(row, col) AndAlso Not IsCellInRange(row, col, _activeRange)
        End Select
        Return IsCellMarked(row, col)
    End Function

    ''' <summary>
    ''' Makes the cell at row, col the whole selection (CellSelection). The current cell itself is
    ''' not moved. A row or column outside the data cells (-1 for none) leaves nothing selected.
    ''' </summary>
    Private Sub SetCurrentCell(ByVal row As Integer, ByVal col As Integer)
        Dim area As New RenteTia.CellRange
        Dim selection As CellRange

        _selectedRanges.Clear()
        If row < _firstRow OrElse row >= _rowCount OrElse col < _firstColumn OrElse col >= _columnCount Then Return

        selection = CellSelection(row, col)
        area.FirstRow = selection.StartRow
        area.LastRow = selection.EndRow
        area.FirstCol = selection.StartColumn
        area.LastCol = selection.EndColumn
        area.Label = CStr(area.FirstRow)
        _selectedRanges.Add(area, area.Label)
    End Sub

    ''' <summary>
    ''' The selection that the cell at row, col makes, widened as the selection mode wants: the
    ''' row (ByRow, ListBox), the column (ByColumn) or else the cell's merged range. MergeIndex -1
    ''' marks a cell outside any merge; any other value indexes _mergedRanges, so part of a merge
    ''' is never selected alone.
    ''' </summary>
    Private Function CellSelection(ByVal row As Integer, ByVal col As Integer) As CellRange
        Dim area As CellRange
        Dim merge As Integer

        If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
            area.StartRow = row
            area.EndRow = row
            area.StartColumn = _firstColumn
            area.EndColumn = _columnCount - 1
        ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
            area.StartRow = _firstRow
            area.EndRow = _rowCount - 1
            area.StartColumn = col
            area.EndColumn = col
        Else
            area.StartRow = row
            area.EndRow = row
            area.StartColumn = col
            area.EndColumn = col
            merge = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex
            If merge <> -1 Then area = _mergedRanges(merge).Range
        End If
        Return area
    End Function
#End Region

#Region " Merged Ranges "
    ''' <summary>
    ''' Widens range until every merged range it touches lies wholly inside it. Widening can reach
    ''' further merged ranges, so the search repeats until nothing changes.
    ''' </summary>
    Private Sub ExpandRangeToMerged(ByRef range As CellRange)
        Dim i As Integer
        Dim grown As Boolean

        Do
            grown = False
            For i = 0 To UBound(_mergedRanges)
                If _mergedRanges(i).IsAnchored Then
                    With _mergedRanges(i).Range
                        If .StartRow <= range.EndRow AndAlso .EndRow >= range.StartRow AndAlso .StartColumn <= range.EndColumn AndAlso .EndColumn >= range.StartColumn Then
                            If .StartRow < range.StartRow Then range.StartRow = .StartRow : grown = True
                            If .EndRow > range.EndRow Then range.EndRow = .EndRow : grown = True
                            If .StartColumn < range.StartColumn Then range.StartColumn = .StartColumn : grown = True
                            If .EndColumn > range.EndColumn Then range.EndColumn = .EndColumn : grown = True
                        End If
                    End With
                End If
            Next
        Loop While grown
    End Sub

    ''' <summary>
    ''' Merges the cells from startRow, startCol to endRow, endCol into one merged range. Merged
    ''' ranges inside it are released; the caller has widened it over any it touched.
    ''' </summary>
    Private Sub MergeInRange(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer)
        Dim i As Integer
        Dim slot As Integer = -1
        Dim row As Integer
        Dim col As Integer

        For i = 0 To UBound(_mergedRanges)
            If _mergedRanges(i).IsAnchored Then
                If _mergedRanges(i).Range.StartRow >= startRow AndAlso _mergedRanges(i).Range.EndRow <= endRow AndAlso _mergedRanges(i).Range.StartColumn >= startCol AndAlso _mergedRanges(i).Range.EndColumn <= endCol Then
                    _mergedRanges(i).IsAnchored = False
                End If
            End If
        Next
        For i = 0 To UBound(_mergedRanges)
            If Not _mergedRanges(i).IsAnchored Then
                slot = i
                Exit For
            End If
        Next
        If slot = -1 Then
            slot = UBound(_mergedRanges) + 1
            ReDim Preserve _mergedRanges(slot)
        End If

        _mergedRanges(slot).Range.StartRow = startRow
        _mergedRanges(slot).Range.StartColumn = startCol
        _mergedRanges(slot).Range.EndRow = endRow
        _mergedRanges(slot).Range.EndColumn = endCol
        _mergedRanges(slot).IsAnchored = True

        For row = startRow To endRow
            For col = startCol To endCol
                _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = slot
                _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
            Next
        Next
        If _autoRedraw Then RedrawGrid(False)
    End Sub

    ''' <summary>Releases the merged range that holds the cell at row, col; an unmerged cell changes nothing.</summary>
    Private Sub UnMergeRange(ByVal row As Integer, ByVal col As Integer)
        Dim merge As Integer = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex
        Dim r As Integer
        Dim c As Integer

        If merge = -1 Then Return
        For r = _mergedRanges(merge).Range.StartRow To _mergedRanges(merge).Range.EndRow
            For c = _mergedRanges(merge).Range.StartColumn To _mergedRanges(merge).Range.EndColumn
                _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).MergeIndex = -1
                _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
            Next
        Next
        _mergedRanges(merge).IsAnchored = False
        If _autoRedraw Then RedrawGrid(False)
    End Sub
#End Region

#Region " Range Setters "
    ' Each setter applies one cell property to every cell from startRow, startCol to endRow,
    ' endCol (display positions), through the per-cell accessors of grdView.CellAccessors.vb or
    ' SetCellProperty, and repaints the range once. grdView.SelectionAndPageOptions.vb calls them
    ' for each selected range; the names are the ones range.vb calls.

    ''' <summary>
    ''' Checks both corners (error 601 on a bad one) and switches _autoRedraw off while the cells
    ''' change, so the per-cell accessors do not repaint one by one.
    ''' </summary>
    Private Function BeginRangeUpdate(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Boolean
        If Not IsValidCell(startRow, startCol) OrElse Not IsValidCell(endRow, endCol) Then Return False
        _rangeRedraw = _autoRedraw
        _autoRedraw = False
        Return True
    End Function

    ''' <summary>Restores _autoRedraw and, when it is on, repaints the range with the merged ranges it touches.</summary>
    Private Sub EndRangeUpdate(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer)
        Dim area As CellRange
        Dim row As Integer
        Dim col As Integer

        _autoRedraw = _rangeRedraw
        If Not _autoRedraw Then Return
        area.StartRow = startRow
        area.StartColumn = startCol
        area.EndRow = endRow
        area.EndColumn = endCol
        ExpandRangeToMerged(area)
        For row = area.StartRow To area.EndRow
            For col = area.StartColumn To area.EndColumn
                _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
            Next
        Next
        RedrawGrid(False)
    End Sub

    ''' <summary>
    ''' Runs setCell on every cell from startRow, startCol to endRow, endCol between
    ''' BeginRangeUpdate and EndRangeUpdate; nothing runs when BeginRangeUpdate refuses the range.
    ''' </summary>
    Private Sub UpdateRange(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer, ByVal setCell As Action(Of Integer, Integer))
        Dim row, col As Integer
        If Not BeginRangeUpdate(startRow, startCol, endRow, endCol) Then Exit Sub
        For row = startRow To endRow
            For col = startCol To endCol
                setCell(row, col)
            Next
        Next
        EndRangeUpdate(startRow, startCol, endRow, endCol)
    End Sub

    Private WriteOnly Property RangeTextAlignment(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As TextAlignment
        Set(ByVal value As TextAlignment)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxAlignment(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangePictureAlignment(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As PictureAlignment
        Set(ByVal value As PictureAlignment)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) PictureBoxAlignment(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangeBackColor(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Color
        Set(ByVal value As Color)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxBackColor(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangeForeColor(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Color
        Set(ByVal value As Color)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxForeColor(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangeFont(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Font
        Set(ByVal value As Font)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxFont(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangeFontName(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As String
        Set(ByVal value As String)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxFontFamily(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangeFontSize(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Single
        Set(ByVal value As Single)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxFontSize(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangeFontBold(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Boolean
        Set(ByVal value As Boolean)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxFontBold(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangeFontItalic(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Boolean
        Set(ByVal value As Boolean)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxFontItalic(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangeFontUnderline(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Boolean
        Set(ByVal value As Boolean)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxFontUnderSingleline(row, col) = value)
        End Set
    End Property

    Private WriteOnly Property RangeFontStrikethrough(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Boolean
        Set(ByVal value As Boolean)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) TextBoxFontStrikeOut(row, col) = value)
        End Set
    End Property

    ''' <summary>The number or date format string of the cells (CellStyle.Format, property 6).</summary>
    Private WriteOnly Property RangeFormatString(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As String
        Set(ByVal value As String)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) SetCellProperty(row, col, CellProperty.Redo, value))
        End Set
    End Property

    ''' <summary>Word wrap of the cells' text (CellStyle.WordWrap, property 9).</summary>
    Private WriteOnly Property RangeWrapText(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Boolean
        Set(ByVal value As Boolean)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) SetCellProperty(row, col, CellProperty.Paste, value))
        End Set
    End Property

    ''' <summary>Locks the cells against editing (CellStyle.IsReadOnly, property 10, read by CanEditCell).</summary>
    Private WriteOnly Property RangeLocked(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer) As Boolean
        Set(ByVal value As Boolean)
            UpdateRange(startRow, startCol, endRow, endCol, Sub(row, col) SetCellProperty(row, col, CellProperty.Find, value))
        End Set
    End Property
#End Region

#Region " Columns and Rows "
    ''' <summary>
    ''' Gives the column the width of its widest text (cells of merged ranges and hidden rows are
    ''' left out) with the cell margins and grid line, as MeasureText gives them. A column without
    ''' text keeps its width.
    ''' </summary>
    Private Sub AutoFitColumn(ByVal col As Integer)
        Dim row As Integer
        Dim value As Object
        Dim widest As Single

        For row = 0 To _rowCount - 1
            If Not _rows(_rowOrder(row)).IsHidden AndAlso _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1 Then
                value = Items(row, col)
                If value IsNot Nothing AndAlso Len(value.ToString) > 0 Then
                    widest = Math.Max(widest, MeasureText(value, row, col, True).Width)
                End If
            End If
        Next
        If widest <= 0 Then Return
        _columns(_columnOrder(col)).Height = CInt(Math.Ceiling(widest))
        UpdateScrollBars()
        If _autoRedraw Then RedrawGrid(True)
    End Sub

    ''' <summary>
    ''' Gives the row the height of its tallest text (wrapped to the column width where the cell
    ''' wraps; cells of merged ranges and hidden columns are left out) with the cell margins and
    ''' grid line. A row without text keeps its height.
    ''' </summary>
    Private Sub AutoFitRow(ByVal row As Integer)
        Dim col As Integer
        Dim value As Object
        Dim tallest As Single
        Dim wraps As Boolean

        For col = 0 To _columnCount - 1
            If Not _columns(_columnOrder(col)).IsHidden AndAlso _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1 Then
                value = Items(row, col)
                If value IsNot Nothing AndAlso Len(value.ToString) > 0 Then
                    ' Word wrap comes from the cell's format unbound and from the column bound, as
                    ' PaintCell reads it.
                    If _currencyManager Is Nothing Then
                        wraps = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).WordWrap
                    Else
                        wraps = _columns(_columnOrder(col)).WordWrap
                    End If
                    If wraps Then
                        tallest = Math.Max(tallest, MeasureWrappedText(value, row, col).Height)
                    Else
                        tallest = Math.Max(tallest, MeasureText(value, row, col, True).Height)
                    End If
                End If
            End If
        Next
        If tallest <= 0 Then Return
        _rows(_rowOrder(row)).Width = CInt(Math.Ceiling(tallest))
        UpdateScrollBars()
        If _autoRedraw Then RedrawGrid(True)
    End Sub

    ''' <summary>
    ''' Moves the column at display position fromCol to position toCol; the columns between shift
    ''' by one. Only the display order changes.
    ''' </summary>
    Private Sub MoveColumn(ByVal fromCol As Integer, ByVal toCol As Integer)
        MoveInOrder(_columnOrder, fromCol, toCol)
    End Sub

    ''' <summary>
    ''' Moves the row at display position fromRow to position toRow; the rows between shift by
    ''' one. Only the display order changes.
    ''' </summary>
    Private Sub MoveRow(ByVal fromRow As Integer, ByVal toRow As Integer)
        MoveInOrder(_rowOrder, fromRow, toRow)
    End Sub

    ''' <summary>
    ''' Moves the entry at position fromIndex of a display order to toIndex; the entries between
    ''' shift by one.
    ''' </summary>
    Private Sub MoveInOrder(ByVal order() As Integer, ByVal fromIndex As Integer, ByVal toIndex As Integer)
        Dim moved As Integer = order(fromIndex)
        Dim i As Integer

        If fromIndex = toIndex Then Return
        If fromIndex < toIndex Then
            For i = fromIndex To toIndex - 1
                order(i) = order(i + 1)
            Next
        Else
            For i = fromIndex To toIndex + 1 Step -1
                order(i) = order(i - 1)
            Next
        End If
        order(toIndex) = moved
        UpdateScrollBars()
    End Sub
#End Region

End Class
