' Binds the grid to a list through a CurrencyManager and rebuilds the row and column arrays from
' it. SetDataSource resolves the manager from the BindingContext, or defers until a source
' implementing ISupportInitializeNotification raises Initialized, then calls RefreshLayout.
' RefreshLayout either rebuilds everything from the item properties (RebuildGrid) or keeps the
' header rows and existing columns and rebinds them by caption (UpdateGrid), then marks the sorted
' column and restores the current cell. Rows before _firstRow are header rows, and data row r maps
' to list index r - _firstRow, with one extra trailing row when HasNewRow is True. A bound
' column's Level is the index of its item property, which GetCellValue and SetCellValue use to
' read and write values.
Imports System.ComponentModel

Partial Public Class grdView
    Inherits Control

    Private _hasLockedCells As Boolean
    Private _autoSortEnabled As Boolean
    Private _autoGenerateColumns As Boolean
    ''' <summary>
    ''' Used as is by HasNewRow while unbound; when bound it must also be allowed by the list
    ''' itself.
    ''' </summary>
    Private _allowAddRowsDefault As Boolean
    Private _allowDeleteRowsDefault As Boolean
    ''' <summary>
    ''' Kept even while _currencyManager is Nothing, so OnSourceInitialized can retry binding with
    ''' the same source and member.
    ''' </summary>
    Private _dataSource As Object
    Private _dataMember As String

    ''' <summary>
    ''' IBindingList.AllowNew decides when the list offers it; a plain IList must exist and be
    ''' neither read-only nor fixed-size. Unbound always gives False.
    ''' </summary>
    Private ReadOnly Property AllowsAdd() As Boolean
        Get
            If _currencyManager Is Nothing Then
                Return False
            End If
            If TypeOf _currencyManager.List Is IBindingList Then
                Return CType(_currencyManager.List, IBindingList).AllowNew
            End If
            Return Not (_currencyManager.List Is Nothing) AndAlso Not _currencyManager.List.IsReadOnly AndAlso Not _currencyManager.List.IsFixedSize
        End Get
    End Property
    ''' <summary>
    ''' Unlike AllowsAdd, a fixed-size plain IList still counts as editable, because editing
    ''' replaces values without changing the item count.
    ''' </summary>
    Private ReadOnly Property AllowsEdit() As Boolean
        Get
            If _currencyManager Is Nothing Then
                Return False
            End If
            If TypeOf _currencyManager.List Is IBindingList Then
                Return CType(_currencyManager.List, IBindingList).AllowEdit
            End If
            If _currencyManager.List Is Nothing Then
                Return False
            End If
            Return Not _currencyManager.List.IsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' row and col are display positions, mapped through _rowOrder and _columnOrder; -1 in either
    ''' means no cell and yields False.
    ''' </summary>
    Private ReadOnly Property CanEditCell(ByVal row As Integer, ByVal col As Integer) As Boolean
        Get
            If row = -1 OrElse col = -1 Then
                Return False
            End If
            Dim editable As Boolean = True
            ' editable stays True only when _hasLockedCells is set, neither the row nor the column
            ' is merged, and the cell's format is not read-only.
            If Not _hasLockedCells OrElse _rows(_rowOrder(row)).IsMerged OrElse _columns(_columnOrder(col)).IsMerged OrElse _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).IsReadOnly Then
                editable = False
            End If
            ' When bound, an otherwise editable cell also needs an editable list, and a bound
            ' column (IsSelected) whose property descriptor reported read-only is refused.
            If _currencyManager IsNot Nothing Then
                If editable Then
                    If Not AllowsEdit Then
                        editable = False
                    ElseIf _columns(_columnOrder(col)).IsSelected AndAlso _columns(_columnOrder(col)).bIsReadOnly Then
                        editable = False
                    End If
                End If
            End If
            Return editable
        End Get
    End Property
    ''' <summary>
    ''' Same rules as AllowsAdd, but with IBindingList.AllowRemove.
    ''' </summary>
    Private ReadOnly Property AllowsRemove() As Boolean
        Get
            If _currencyManager Is Nothing Then
                Return False
            End If
            If TypeOf _currencyManager.List Is IBindingList Then
                Return CType(_currencyManager.List, IBindingList).AllowRemove
            End If
            Return Not (_currencyManager.List Is Nothing) AndAlso Not _currencyManager.List.IsReadOnly AndAlso Not _currencyManager.List.IsFixedSize
        End Get
    End Property
    ''' <summary>
    ''' Unbound, the default flag alone decides. Bound, both the flag and the list must allow
    ''' adding; for example a DataView with AllowNew False hides the new row even if the flag is
    ''' set.
    ''' </summary>
    Friend ReadOnly Property HasNewRow() As Boolean
        Get
            If _currencyManager Is Nothing Then
                Return _allowAddRowsDefault
            End If
            If Not _allowAddRowsDefault OrElse Not AllowsAdd Then
                Return False
            End If
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Mirrors HasNewRow: the default flag alone when unbound, the flag and AllowsRemove together
    ''' when bound.
    ''' </summary>
    Private ReadOnly Property CanDeleteRows() As Boolean
        Get
            If _currencyManager Is Nothing Then
                Return _allowDeleteRowsDefault
            End If
            If Not _allowDeleteRowsDefault OrElse Not AllowsRemove Then
                Return False
            End If
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Results come back through the ByRef arguments; an unbound, unsortable or unsorted list gives
    ''' Nothing and SortOrder.None.
    ''' </summary>
    Private Sub GetSortDescriptor(ByRef sortProperty As PropertyDescriptor, ByRef direction As SortOrder)
        Dim bindingList As IBindingList = CType(IIf(_currencyManager IsNot Nothing, TryCast(_currencyManager.List, IBindingList), Nothing), IBindingList)
        Dim bindingListView As IBindingListView = CType(IIf(bindingList IsNot Nothing, TryCast(bindingList, IBindingListView), Nothing), IBindingListView)
        If bindingList Is Nothing OrElse Not bindingList.SupportsSorting OrElse Not bindingList.IsSorted Then
            sortProperty = Nothing
            direction = SortOrder.None
        Else
            ' A single sort property takes priority; only when it is Nothing is the first entry of
            ' an IBindingListView's SortDescriptions used, and later entries of a multi-column
            ' sort are ignored.
            If bindingList.SortProperty IsNot Nothing Then
                sortProperty = bindingList.SortProperty
                direction = CType(IIf(bindingList.SortDirection = ListSortDirection.Ascending, SortOrder.Ascending, SortOrder.Descending), SortOrder)
            Else
                If bindingListView IsNot Nothing Then
                    Dim sds As ListSortDescriptionCollection = bindingListView.SortDescriptions
                    If sds IsNot Nothing AndAlso sds.Count > 0 AndAlso sds(0).PropertyDescriptor IsNot Nothing Then
                        sortProperty = sds(0).PropertyDescriptor
                        direction = CType(IIf(sds(0).SortDirection = ListSortDirection.Ascending, SortOrder.Ascending, SortOrder.Descending), SortOrder)
                    Else
                        sortProperty = Nothing
                        direction = SortOrder.None
                    End If
                Else
                    sortProperty = Nothing
                    direction = SortOrder.None
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Every cursor field starts at _emptyIndex, so with no binding, auto-sort off or no sort
    ''' property, no sort position is recorded. MinWidth receives the display index of the sorted
    ''' column, and MinSize holds the header cell (row in Width, column in Height) that shows the
    ''' sort mark.
    ''' </summary>
    Private Sub ApplySortCursor()
        _cursorState.MinWidth = _emptyIndex
        _cursorState.MinHeight = _emptyIndex
        _cursorState.MinSize.Width = _emptyIndex
        _cursorState.MinSize.Height = _emptyIndex
        _cursorState.MaxSize.Width = _emptyIndex
        _cursorState.MaxSize.Height = _emptyIndex
        Dim sortProperty As PropertyDescriptor
        Dim direction As SortOrder
        If Not _currencyManager Is Nothing AndAlso _autoSortEnabled Then
            sortProperty = Nothing
            GetSortDescriptor(sortProperty, direction)
            If Not sortProperty Is Nothing Then
                Dim i As Integer
                For i = 0 To _columnCount - 1
                    ' Only bound columns are matched, by caption against the property name,
                    ' ignoring case.
                    If _columns(_columnOrder(i)).IsSelected AndAlso String.Equals(_columns(_columnOrder(i)).Caption, sortProperty.Name, StringComparison.OrdinalIgnoreCase) Then Exit For
                Next i
                ' i equals _columnCount when no column matched, and then nothing is marked.
                If i < _columnCount Then
                    _cursorState.MinWidth = i
                    _columns(_columnOrder(i)).SortOrder = direction
                    ' Walks the header rows upward from the lowest one and skips hidden rows. It
                    ' stops at the first visible row whose cell in the sorted column is not merged
                    ' (MergeIndex -1).
                    If _firstRow > 0 Then
                        Dim first_empty_col As Integer = _emptyIndex
                        Dim r As Integer
                        For r = _firstRow - 1 To 0 Step -1
                            If Not _rows(_rowOrder(r)).IsHidden Then
                                If _rows(_rowOrder(r)).CellDetails(_columnOrder(_cursorState.MinWidth)).MergeIndex = -1 Then Exit For
                                ' Remembers the lowest visible header row whose cell is merged, as
                                ' a fallback when every visible header cell in the column is
                                ' merged.
                                If first_empty_col = _emptyIndex Then first_empty_col = r
                            End If
                        Next r
                        ' r stays non-negative only when the loop exited at an unmerged cell;
                        ' after a full pass r is -1.
                        If r >= 0 Then
                            _cursorState.MinSize.Width = r
                            _cursorState.MinSize.Height = _cursorState.MinWidth
                        ElseIf first_empty_col <> _emptyIndex Then
                            ' Example: _firstRow = 3, rows 2 and 1 visible and merged, row 0
                            ' hidden. The loop ends with r = -1 and first_empty_col = 2, so the
                            ' mark goes to the start row and column of the merged range that row
                            ' 2's cell refers to.
                            _cursorState.MinSize.Width = _mergedRanges(_rows(_rowOrder(first_empty_col)).CellDetails(_columnOrder(_cursorState.MinWidth)).MergeIndex).Range.StartRow
                            _cursorState.MinSize.Height = _mergedRanges(_rows(_rowOrder(first_empty_col)).CellDetails(_columnOrder(_cursorState.MinWidth)).MergeIndex).Range.StartColumn
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Produces one column per item property, in property order, with Level set to the property's
    ''' index. Caption holds the property name for matching in BindColumn, ApplySortCursor and
    ''' RebuildAutoColumns. Note holds the display name, falling back to the name, and becomes
    ''' header text in RebuildGrid.
    ''' </summary>
    Private Function BuildColumns() As ColumnInfo()
        Dim cols As New ArrayList
        Dim props As PropertyDescriptorCollection = _currencyManager.GetItemProperties
        Dim p As Integer
        Dim column As ColumnInfo
        For p = 0 To props.Count - 1
            column = New ColumnInfo()
            column.Height = _defaultColumnWidth
            column.Alignment = TextAlignment.CenterCenter
            column.Index = -1
            ' Boolean properties get a check box cell type.
            If props(p).PropertyType.Equals(GetType(Boolean)) Then column.Kind = CellType.CheckBox
            column.IsSelected = True
            column.Level = p
            column.Caption = props(p).Name
            column.Tip = props(p).Name
            column.Note = CStr(IIf(Not String.IsNullOrEmpty(props(p).DisplayName), props(p).DisplayName, props(p).Name))
            column.Converter = props(p).Converter
            column.ValueType = props(p).PropertyType
            ' IsRequired carries IsBrowsable; RebuildAutoColumns adds only columns with it set.
            column.IsRequired = props(p).IsBrowsable
            column.bIsReadOnly = props(p).IsReadOnly
            column.BackColor = _cellBackColor
            column.ForeColor = _cellForeColor
            ' Each column gets its own clone of the grid font rather than sharing one Font
            ' instance.
            column.CellFont = CType(_cellFont.Clone, Font)
            column.TextAlign = _defaultTextAlignment
            column.PictureAlign = _defaultPictureAlignment
            column.EditMask = _defaultEditMask
            column.Format = _defaultFormat
            column.DecimalPlaces = _defaultIndent
            column.Digits = _defaultBorder
            column.WordWrap = _defaultWordWrap
            column.Indent = -1
            cols.Add(column)
        Next p
        ' Sized to cols.Count elements; with no properties, an upper bound of -1 gives an empty
        ' array.
        BuildColumns = New ColumnInfo(cols.Count - 1) {}
        cols.CopyTo(BuildColumns)
    End Function
    ''' <summary>
    ''' ByRef updates the caller's array element in place. The column is matched to an item property
    ''' by its caption. Without a match it is unbound (IsSelected False, Level -1), while ValueType
    ''' and bIsReadOnly keep their old values.
    ''' </summary>
    Private Sub BindColumn(ByRef column As ColumnInfo)
        Dim lColumnNumber As Integer

        If _currencyManager Is Nothing Then
            lColumnNumber = -1
        Else
            lColumnNumber = FindPropertyIndex(column.Caption)
        End If
        If lColumnNumber <> -1 Then
            column.IsSelected = True
            column.Level = lColumnNumber
            column.Converter = GetPropertyConverter(lColumnNumber)
            column.ValueType = GetPropertyType(lColumnNumber)
            column.bIsReadOnly = IsPropertyReadOnly(lColumnNumber)
            If column.ValueType.Equals(GetType(Boolean)) Then column.Kind = CellType.CheckBox
        Else
            column.IsSelected = False
            column.Level = -1
            column.Converter = Nothing
        End If
    End Sub
    Private Sub RebuildGrid()
        Dim r As Integer
        Dim c As Integer
        Dim groups As Object
        Dim builtColumns() As ColumnInfo

        Try
            If _currencyManager Is Nothing Then
                _firstRow = 1
                _fixedRowCount = 0
                _rowCount = CInt(_firstRow + IIf(HasNewRow, 1, 0))

            Else
                _firstColumn = 1
                _fixedColumnCount = 0
                _columnCount = _firstColumn + _currencyManager.GetItemProperties.Count

                _firstRow = 1
                _fixedRowCount = 0
                _rowCount = CInt(_firstRow + _currencyManager.Count + IIf(HasNewRow, 1, 0))

            End If

            ' Merged ranges, styles, borders and formats are all discarded, so no old MergeIndex
            ' or FormatIndex can point past the new arrays.
            ReDim _mergedRanges(0)
            ReDim CellStyles(0)

            ResetBorders()

            ReDim _cellFormats(0)

            groups = GetDefaultFormatIndex()
            ' _growthStep spare rows are allocated beyond _rowCount; ReDim with bound
            ' _allocatedRows gives _allocatedRows + 1 elements.
            _allocatedRows = _rowCount + _growthStep

            ReDim _rows(_allocatedRows)
            ReDim _rowOrder(_allocatedRows)

            If groups = 0 Then
                'non-grouped recordset
                For r = 0 To _rowCount - 1
                    _rowOrder(r) = r
                    _rows(r).Width = _defaultRowHeight
                    ' Each row holds _columnCount + 1 cells. MergeIndex -1 marks a cell outside any
                    ' merged range.
                    ReDim _rows(r).CellDetails(_columnCount)
                    For c = 0 To _columnCount - 1
                        _rows(r).CellDetails(c).MergeIndex = -1
                        _rows(r).CellDetails(c).ImageIndex = -1
                    Next
                Next r
            Else
                'grouped recordset
                For r = 0 To _rowCount - 1
                    _rowOrder(r) = r
                    _rows(r).Width = _defaultRowHeight
                    ReDim _rows(r).CellDetails(_columnCount)
                    For c = 0 To _columnCount - 1
                        ' Grouped recordsets stamp the default format index into every cell
                        ' explicitly.
                        _rows(r).CellDetails(c).FormatIndex = CInt(groups)
                        _rows(r).CellDetails(c).MergeIndex = -1
                        _rows(r).CellDetails(c).ImageIndex = -1
                    Next
                Next r
            End If

            ' Reallocating drops every previous column definition, so the unbound branch resets
            ' each column to grid defaults and unbound state.
            ReDim _columns(_columnCount)
            ReDim _columnOrder(_columnCount)
            If _currencyManager Is Nothing Then
                For c = 0 To _columnCount - 1
                    _columnOrder(c) = c
                    _columns(c).Height = _defaultColumnWidth
                    _columns(c).Alignment = TextAlignment.CenterCenter
                    _columns(c).Index = -1
                    _columns(c).IsSelected = False
                    _columns(c).Level = -1
                    _columns(c).Converter = Nothing
                    _columns(c).BackColor = _cellBackColor
                    _columns(c).ForeColor = _cellForeColor
                    _columns(c).CellFont = CType(_cellFont.Clone, Font)
                    _columns(c).TextAlign = _defaultTextAlignment
                    _columns(c).PictureAlign = _defaultPictureAlignment
                    _columns(c).EditMask = _defaultEditMask
                    _columns(c).Format = _defaultFormat
                    _columns(c).DecimalPlaces = _defaultIndent
                    _columns(c).Digits = _defaultBorder
                    _columns(c).WordWrap = _defaultWordWrap
                    _columns(c).Indent = -1
                Next c
            Else
                ' Column 0 is the header column: it keeps Level -1 and is never tied to a
                ' property.
                _columnOrder(0) = 0

                _columns(0).Height = _defaultColumnWidth
                _columns(0).Alignment = TextAlignment.CenterCenter
                _columns(0).Index = -1

                _columns(0).Level = -1
                _columns(0).BackColor = _cellBackColor
                _columns(0).ForeColor = _cellForeColor
                _columns(0).CellFont = CType(_cellFont.Clone, Font)
                _columns(0).TextAlign = _defaultTextAlignment
                _columns(0).PictureAlign = _defaultPictureAlignment
                _columns(0).EditMask = _defaultEditMask
                _columns(0).Format = _defaultFormat
                _columns(0).DecimalPlaces = _defaultIndent
                _columns(0).Digits = _defaultBorder
                _columns(0).WordWrap = _defaultWordWrap
                _columns(0).Indent = -1
                builtColumns = BuildColumns()

                For c = _firstColumn To _columnCount - 1
                    _columnOrder(c) = c
                    ' builtColumns is zero-based, so property column c comes from builtColumns(c -
                    ' 1) because _firstColumn is 1; header row 0 shows the column's display name.
                    _columns(c) = builtColumns(c - 1)
                    _rows(0).CellDetails(c).Caption = _columns(c).Note
                Next c
            End If

            ' Stores the total cell count in the default format's BorderWeight, e.g. 7 rows by 4
            ' columns gives 28.
            _cellFormats(CInt(groups)).BorderWeight = _rowCount * _columnCount

        Catch ex As Exception
            ' Any failure is reported to callers only as a new exception carrying the message for
            ' error code 610.
            _errorCode = 610
            _errorMessage = GetErrorMessage(_errorCode)
            Throw New Exception(_errorMessage)
        End Try
    End Sub
    Private Sub UpdateGrid()

        Dim rNumber As Integer
        Dim lColumnNumber As Integer
        Dim lGroupNumber As Object
        Dim tmp_recarr() As GridRow
        Dim bError As Boolean
        Dim x As Integer

        Try
            ReDim CellStyles(0)

            ResetBorders()

            ReDim _cellFormats(0)

            lGroupNumber = GetDefaultFormatIndex()
            ' Without header rows, a single blank header row is created and every merged range is
            ' dropped.
            If _rowCount = 0 OrElse _firstRow = 0 Then
                _rowCount = 1
                _firstRow = 1
                ReDim _rows(_rowCount)
                ReDim _rowOrder(_rowCount)
                _rowOrder(0) = 0
                _rows(0).Width = _defaultRowHeight
                ReDim _rows(0).CellDetails(_columnCount)
                For lColumnNumber = 0 To _columnCount - 1
                    _rows(0).CellDetails(lColumnNumber).FormatIndex = CInt(lGroupNumber)
                    _rows(0).CellDetails(lColumnNumber).MergeIndex = -1
                    _rows(0).CellDetails(lColumnNumber).ImageIndex = -1
                Next lColumnNumber
                ReDim _mergedRanges(0)
            Else
                'store the header rows
                ReDim tmp_recarr(_firstRow)
                For rNumber = 0 To _firstRow - 1
                    tmp_recarr(rNumber) = _rows(_rowOrder(rNumber))
                Next rNumber

                _rowCount = _firstRow
                ReDim _rows(_rowCount)
                ReDim _rowOrder(_rowCount)
                For rNumber = 0 To _rowCount - 1
                    _rowOrder(rNumber) = rNumber
                    _rows(rNumber) = tmp_recarr(rNumber)
                    For lColumnNumber = 0 To _columnCount - 1
                        ' Header cells fall back to the default format and border 0, because
                        ' _cellFormats and the borders were just cleared.
                        _rows(rNumber).CellDetails(lColumnNumber).FormatIndex = CInt(lGroupNumber)
                        _rows(rNumber).CellDetails(lColumnNumber).BorderIndex = 0
                    Next lColumnNumber
                Next rNumber

                'cope with the merged ranges
                For x = 0 To _mergedRanges.Length - 1
                    ' A merged range stays anchored only while a kept header cell still refers to
                    ' it through MergeIndex. Ranges that referred only to discarded data rows are
                    ' released.
                    If _mergedRanges(x).IsAnchored Then
                        bError = False
                        For rNumber = 0 To _rowCount - 1
                            For lColumnNumber = 0 To _columnCount - 1
                                If _rows(rNumber).CellDetails(lColumnNumber).MergeIndex = x Then
                                    bError = True
                                    Exit For
                                End If
                                If bError Then
                                    Exit For
                                End If
                            Next lColumnNumber
                        Next rNumber
                        If Not bError Then
                            _mergedRanges(x).IsAnchored = False
                        End If
                    End If
                Next
            End If

            _fixedRowCount = 0

            If _currencyManager Is Nothing Then
                _rowCount = CInt(_firstRow + IIf(HasNewRow, 1, 0))
            Else
                ' Data rows come after the header rows: e.g. _firstRow = 2 with 10 items and a new
                ' row gives 13 rows.
                _rowCount = CInt(_firstRow + _currencyManager.Count + IIf(HasNewRow, 1, 0))
            End If

            _allocatedRows = _rowCount + _growthStep

            ' Preserve keeps the copied header rows while the arrays grow to the new size.
            ReDim Preserve _rows(_allocatedRows)
            ReDim Preserve _rowOrder(_allocatedRows)

            If lGroupNumber = 0 Then
                'non-grouped recordset
                For rNumber = _firstRow To _rowCount - 1
                    _rowOrder(rNumber) = rNumber
                    _rows(rNumber).Width = _defaultRowHeight
                    ReDim _rows(rNumber).CellDetails(_columnCount)
                    For lColumnNumber = 0 To _columnCount - 1
                        _rows(rNumber).CellDetails(lColumnNumber).MergeIndex = -1
                        _rows(rNumber).CellDetails(lColumnNumber).ImageIndex = -1
                    Next lColumnNumber
                Next rNumber
            Else
                'grouped recordset
                For rNumber = _firstRow To _rowCount - 1
                    _rowOrder(rNumber) = rNumber
                    _rows(rNumber).Width = _defaultRowHeight
                    ReDim _rows(rNumber).CellDetails(_columnCount)
                    For lColumnNumber = 0 To _columnCount - 1
                        _rows(rNumber).CellDetails(lColumnNumber).FormatIndex = CInt(lGroupNumber)
                        _rows(rNumber).CellDetails(lColumnNumber).MergeIndex = -1
                        _rows(rNumber).CellDetails(lColumnNumber).ImageIndex = -1
                    Next lColumnNumber
                Next rNumber
            End If

            ' Every column is unbound first; only columns with a non-empty caption are rebound, so
            ' captionless columns stay unbound.
            For lColumnNumber = 0 To _columnCount - 1
                _columns(_columnOrder(lColumnNumber)).IsSelected = False
                _columns(_columnOrder(lColumnNumber)).Level = -1
                _columns(_columnOrder(lColumnNumber)).Converter = Nothing
                If Len(_columns(_columnOrder(lColumnNumber)).Caption) Then
                    BindColumn(_columns(_columnOrder(lColumnNumber)))
                End If
            Next lColumnNumber

            _cellFormats(CInt(lGroupNumber)).BorderWeight = _rowCount * _columnCount

        Catch ex As Exception
            _errorCode = 610
            _errorMessage = GetErrorMessage(_errorCode)
            Throw New Exception(_errorMessage)
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the rebuild path, then marks the sort column, resets both scroll bars to their
    ''' minimum, and restores the current cell.
    ''' </summary>
    Private Sub RefreshLayout()

        If _autoGenerateColumns Then
            RebuildGrid()
        Else
            UpdateGrid()
        End If

        ApplySortCursor()

        UpdateScrollBars()

        If VerticalScrollEnabled Then _verticalScrollBar.Value = _verticalScrollBar.Mininum
        If HorizontalScrollEnabled Then _horizontalScrollBar.Value = _horizontalScrollBar.Mininum

        ' No data rows (only headers, plus the new row if shown) leaves no current row. Otherwise,
        ' when bound, the list position maps to a row, e.g. _firstRow = 1 and Position 4 give row
        ' 5.
        If _rowCount = IIf(HasNewRow, _firstRow + 1, _firstRow) Then
            _currentRow = -1
        ElseIf _currencyManager Is Nothing Then
            _currentRow = _firstRow
        Else
            _currentRow = _currencyManager.Position + _firstRow
        End If

        ' With no data columns there is no current column; an out-of-range current column snaps to
        ' the first data column.
        If _firstColumn = _columnCount Then
            _currentColumn = -1
        ElseIf _currentColumn < _firstColumn OrElse _currentColumn >= _columnCount Then
            _currentColumn = _firstColumn
        End If

        RestoreScrollPosition(_currentRow, _currentColumn)

        If _autoRedraw = True Then
            RedrawGrid(True)
        End If

    End Sub
    ''' <summary>
    ''' Requires a bound _currencyManager. Rebuilds only the data rows for a changed list count,
    ''' keeping header rows, columns and merged ranges. Unlike RefreshLayout, it does not reset the
    ''' scroll bar values.
    ''' </summary>
    Private Sub RefreshRowsFromList()
        Dim r As Integer
        Dim c As Integer
        Dim lGroupNumber As Object
        Dim headerRows() As GridRow

        Try
            ReDim CellStyles(0)

            ResetBorders()

            ReDim _cellFormats(0)

            lGroupNumber = GetDefaultFormatIndex()
            'store the header rows only
            ReDim headerRows(_firstRow)
            For r = 0 To _firstRow - 1
                headerRows(r) = _rows(_rowOrder(r))
            Next r

            _rowCount = _firstRow
            ReDim _rows(_rowCount)
            ReDim _rowOrder(_rowCount)
            For r = 0 To _rowCount - 1
                _rowOrder(r) = r
                _rows(r) = headerRows(r)
                For c = 0 To _columnCount - 1
                    _rows(r).CellDetails(c).FormatIndex = CInt(lGroupNumber)
                    _rows(r).CellDetails(c).BorderIndex = 0
                Next c
            Next r

            _rowCount = CInt(_firstRow + _currencyManager.Count + IIf(HasNewRow, 1, 0))

            _allocatedRows = _rowCount + _growthStep

            ReDim Preserve _rows(_allocatedRows)
            ReDim Preserve _rowOrder(_allocatedRows)

            If lGroupNumber = 0 Then
                'non-grouped recordset
                For r = _firstRow To _rowCount - 1
                    _rowOrder(r) = r
                    _rows(r).Width = _defaultRowHeight
                    ReDim _rows(r).CellDetails(_columnCount)
                    For c = 0 To _columnCount - 1
                        _rows(r).CellDetails(c).MergeIndex = -1
                        _rows(r).CellDetails(c).ImageIndex = -1
                    Next c
                Next r
            Else
                'grouped recordset
                For r = _firstRow To _rowCount - 1
                    _rowOrder(r) = r
                    _rows(r).Width = _defaultRowHeight
                    ReDim _rows(r).CellDetails(_columnCount)
                    For c = 0 To _columnCount - 1
                        _rows(r).CellDetails(c).FormatIndex = CInt(lGroupNumber)
                        _rows(r).CellDetails(c).MergeIndex = -1
                        _rows(r).CellDetails(c).ImageIndex = -1
                    Next c
                Next r
            End If

            _cellFormats(CInt(lGroupNumber)).BorderWeight = _rowCount * _columnCount

            ' Fixed rows are cleared when header plus fixed rows would exceed the remaining row
            ' count.
            If _firstRow + _fixedRowCount > _rowCount Then
                _fixedRowCount = 0
            End If

            UpdateScrollBars()

            If _rowCount = IIf(HasNewRow, _firstRow + 1, _firstRow) Then
                _currentRow = -1
            ElseIf _currencyManager Is Nothing Then
                _currentRow = _firstRow
            Else
                _currentRow = _currencyManager.Position + _firstRow
            End If

            If _firstColumn = _columnCount Then
                _currentColumn = -1
            ElseIf _currentColumn < _firstColumn OrElse _currentColumn >= _columnCount Then
                _currentColumn = _firstColumn
            End If

            RestoreScrollPosition(_currentRow, _currentColumn)

            If _autoRedraw = True Then
                RedrawGrid(True)
            End If

        Catch ex As Exception
            _errorCode = 610
            _errorMessage = GetErrorMessage(_errorCode)
            Throw New Exception(_errorMessage)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the header rows and discards every data row without recreating them. It rebinds the
    ''' bound columns, and under auto-generation removes columns whose property has gone and appends
    ''' browsable properties that have no column yet.
    ''' </summary>
    Private Sub RebuildAutoColumns()
        Dim i As Integer
        Dim j As Integer
        Dim tmp_recarr() As GridRow

        ReDim tmp_recarr(_firstRow)
        For i = 0 To _firstRow - 1
            tmp_recarr(i) = _rows(_rowOrder(i))
        Next i

        _rowCount = _firstRow
        ReDim _rows(_rowCount)
        ReDim _rowOrder(_rowCount)
        For i = 0 To _rowCount - 1
            _rowOrder(i) = i
            _rows(i) = tmp_recarr(i)
        Next i

        j = 0
        While j < _columnCount
            If _columns(_columnOrder(j)).IsSelected Then
                BindColumn(_columns(_columnOrder(j)))
                If _autoGenerateColumns AndAlso Not _columns(_columnOrder(j)).IsSelected Then
                    RemoveColumn(j, True, False)
                    ' RemoveColumn shifts the following columns down, so j is stepped back to
                    ' examine the column that now occupies position j.
                    j -= 1
                End If
            End If
            j += 1
        End While

        If Not _autoGenerateColumns Then
            Exit Sub
        End If

        Dim builtColumns() As ColumnInfo = BuildColumns()
        For i = 0 To builtColumns.Length - 1
            If builtColumns(i).IsRequired Then
                Dim base_found As Boolean = False
                For j = 0 To _columnCount - 1
                    ' Matching is by caption, case-insensitive under the invariant culture,
                    ' against every column entry.
                    If String.Compare(builtColumns(i).Caption, _columns(j).Caption, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                        base_found = True
                        Exit For
                    End If
                Next j
                If Not base_found Then
                    ' A column is inserted and the one at the last display position is overwritten
                    ' with the built definition.
                    InsertColumn(-1, True, False)
                    _columns(_columnOrder(_columnCount - 1)) = builtColumns(i)
                End If
            End If
        Next i

        ApplySortCursor()
    End Sub
    ''' <summary>
    ''' _editState.IsLocked blocks re-entry while a binding is in progress. A Nothing member becomes
    ''' an empty string before it is stored and passed to the BindingContext.
    ''' </summary>
    Private Sub SetDataSource(ByVal source As Object, ByVal member As String)
        If _editState.IsLocked = True Then
            Return
        End If

        If member Is Nothing Then
            member = String.Empty
        End If

        Dim initNotifier As ISupportInitializeNotification = TryCast(_dataSource, ISupportInitializeNotification)
        ' Detaches a pending Initialized handler from the previous source, so it cannot rebind
        ' after the source has been replaced.
        If initNotifier IsNot Nothing AndAlso _editState.IsMerged = True Then
            RemoveHandler initNotifier.Initialized, AddressOf Me.OnSourceInitialized
            _editState.IsMerged = False
        End If

        ResetEditState()

        _dataSource = source
        _dataMember = member
        _editState.IsLocked = True
        Try
            DetachDataSourceEvents()
            ' DBNull is treated like Nothing: the grid becomes unbound.
            If _dataSource IsNot Nothing AndAlso MyBase.BindingContext IsNot Nothing AndAlso _dataSource IsNot Convert.DBNull Then
                initNotifier = TryCast(_dataSource, ISupportInitializeNotification)
                ' A source that has not finished initializing is not bound yet; the grid stays
                ' unbound until its Initialized event calls OnSourceInitialized.
                If initNotifier IsNot Nothing AndAlso Not initNotifier.IsInitialized Then
                    If _editState.IsMerged = False Then
                        AddHandler initNotifier.Initialized, AddressOf Me.OnSourceInitialized
                        _editState.IsMerged = True
                    End If

                    _currencyManager = Nothing
                Else
                    _currencyManager = TryCast(MyBase.BindingContext(_dataSource, _dataMember), CurrencyManager)
                End If
            Else
                _currencyManager = Nothing
            End If
            AttachDataSourceEvents()
        Finally
            ' The lock is released even if the BindingContext lookup throws; RefreshLayout runs
            ' after release.
            _editState.IsLocked = False
        End Try

        RefreshLayout()
    End Sub
    ''' <summary>
    ''' Detaches itself first so it runs once per deferral, then repeats SetDataSource with the
    ''' stored source and member.
    ''' </summary>
    Private Sub OnSourceInitialized(ByVal sender As Object, ByVal e As EventArgs)
        Dim initNotifier As ISupportInitializeNotification = TryCast(_dataSource, ISupportInitializeNotification)
        If initNotifier IsNot Nothing Then
            RemoveHandler initNotifier.Initialized, AddressOf Me.OnSourceInitialized
        End If

        _editState.IsMerged = False

        SetDataSource(_dataSource, _dataMember)
    End Sub
    ''' <summary>
    ''' True when a new source must start with an empty data member: a Nothing source (unbinding),
    ''' or a member that names no property of the source's items. A member that fits is kept.
    ''' </summary>
    Private Function CanBindDataSource(ByVal source As Object) As Boolean
        ' Before the control is created, or without a binding context, this returns False.
        If Not Me.Created Then
            Return False
        End If

        If MyBase.BindingContext Is Nothing Then
            Return False
        End If

        If source IsNot Nothing Then
            ' Looking up the source without a member gives the manager for the source's own list,
            ' whose item properties are then searched for _dataMember.
            Dim lm As CurrencyManager = TryCast(MyBase.BindingContext(source), CurrencyManager)
            If lm Is Nothing Then
                Return False
            End If

            Dim p As PropertyDescriptorCollection = lm.GetItemProperties()
            If _dataMember.Length <> 0 AndAlso _
               p(_dataMember) IsNot Nothing Then
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' _editState.IsFixed is set only while the event is processed; Finally clears it even when
    ''' processing throws.
    ''' </summary>
    Private Sub OnListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
        _editState.IsFixed = True
        Try
            OnListChanged(e)
        Finally
            _editState.IsFixed = False
        End Try
    End Sub
    ''' <summary>
    ''' Skipped entirely while _editState.IsSelected is set. _editState.Level is -1 for the duration
    ''' and is put back to 0 by Finally, including on the early return when IsWrapped is set.
    ''' </summary>
    Private Sub OnPositionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _editState.IsSelected = True Then
            Return
        End If

        _editState.Level = -1
        Try
            If _editState.IsWrapped = True Then
                Return
            End If

            MoveToListPosition()

            EnsureVisible(_currentRow, _currentColumn)

            If _autoRedraw = True Then
                RedrawGrid(True)
            End If
        Finally
            _editState.Level = 0
        End Try
    End Sub
    ''' <summary>
    ''' Expects a bound _currencyManager. It moves only when data columns and data rows exist, the
    ''' position is valid and below the data row count, and the current row differs; e.g. _firstRow
    ''' = 1 and Position 2 move to row 3. The order is CellLeave, LeaveCell, move, scroll,
    ''' EnterCell, CellEnter.
    ''' </summary>
    Private Sub MoveToListPosition()

        If _columnCount > _firstColumn AndAlso _rowCount > IIf(HasNewRow, _firstRow + 1, _firstRow) AndAlso _currencyManager.Position <> -1 AndAlso _currencyManager.Position < _rowCount - _firstRow AndAlso _currentRow <> _currencyManager.Position + _firstRow Then
            ' The leave and enter events are raised only for a current cell that lies inside the
            ' grid.
            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
            End If

            LeaveCell(_currentRow, _currentColumn, False)
            _currentRow = _currencyManager.Position + _firstRow

            RestoreScrollPosition(_currentRow, _currentColumn)

            EnterCell(_currentRow, _currentColumn)

            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
            End If
        End If
    End Sub
    ''' <summary>
    ''' The list index is row - _firstRow and the property index is the column's Level. Rows at or
    ''' past the list count (such as the new row) give Nothing, and any exception, including from
    ''' header rows or unbound columns, also gives Nothing.
    ''' </summary>
    Private Function GetCellValue(ByVal row As Integer, ByVal col As Integer) As Object
        Try
            If row - _firstRow >= _currencyManager.Count Then
                Return Nothing
            End If
            Return _currencyManager.GetItemProperties().Item(_columns(_columnOrder(col)).Level).GetValue(_currencyManager.List.Item(row - _firstRow))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writing to rows at or past the list count, such as the new row, reports success without
    ''' storing anything. Nothing or an empty string is written as DBNull.Value.
    ''' </summary>
    Private Function SetCellValue(ByVal row As Integer, ByVal col As Integer, ByVal value As Object) As Boolean
        Try
            If row - _firstRow >= _currencyManager.Count Then
                Return True
            End If

            If value IsNot Nothing AndAlso Len(value.ToString) Then
                Dim vType As Type = value.GetType()
                Dim columnType As Type = _columns(_columnOrder(col)).ValueType

                ' When the value's type does not fit the column, the property's converter is tried
                ' first, then the value type's own converter. Example: "12" into an Int32 column
                ' is converted by Int32Converter to 12. With neither, the value is passed through
                ' unchanged.
                If Not columnType.IsAssignableFrom(vType) Then
                    Dim tc As TypeConverter = GetPropertyConverter(_columns(_columnOrder(col)).Level)
                    If tc IsNot Nothing AndAlso tc.CanConvertFrom(vType) Then
                        value = tc.ConvertFrom(value)
                    Else
                        tc = TypeDescriptor.GetConverter(vType)
                        If tc IsNot Nothing AndAlso tc.CanConvertTo(columnType) Then
                            value = tc.ConvertTo(value, columnType)
                        End If
                    End If
                End If
            Else
                value = DBNull.Value
            End If

            Dim pd1 As PropertyDescriptor = _currencyManager.GetItemProperties().Item(_columns(_columnOrder(col)).Level)
            pd1.SetValue(_currencyManager.List.Item(row - _firstRow), value)
            Return True
        Catch ex As Exception
            ' Failures raise DataError; a handler that sets ThrowException makes the exception
            ' propagate, otherwise False is returned.
            Dim args As New DataErrorEventArgs(row, col, ex)
            RaiseEvent DataError(Me, args)

            If args.ThrowException Then
                Throw args.Exception
            End If

            Return False
        End Try
    End Function
End Class
