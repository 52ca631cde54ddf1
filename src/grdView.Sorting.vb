' Sorts the grid's body rows by a primary column and an optional secondary column. A bound list
' that supports sorting is asked to sort itself, and an unbound grid that is not in virtual mode
' has its rows reordered in place. A sort first commits any open edit and stops when any body cell
' is merged. It then works out each column's new SortOrder, lets BeforeSort handlers replace or
' cancel it, and raises AfterSort once the rows are ordered. Between calls, _cursorState holds the
' sort columns and the heading cells found above the body, and each call sets IsVisible back to
' True on the cells recorded by the call before.
Option Explicit On
Option Strict On
Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class grdView
  Inherits Control


#Region "成员..."

#End Region

  Public Sub Sort( _
  ByVal Column As Int32, _
  Optional ByVal Order As SortOrder = SortOrder.Auto, _
  Optional ByVal SubColumn As Int32 = -1, _
  Optional ByVal SubOrder As SortOrder = SortOrder.Auto)

    ' A pending edit is committed first, and if the commit fails the sort stops with nothing
    ' changed.
    If _isEditing AndAlso Not Me.CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub

    ' With neither column given there is nothing to sort, so the call returns before any state is
    ' touched.
    If Column = -1 AndAlso SubColumn = -1 Then Exit Sub

    For i As Int32 = _firstRow To _rowCount - 1
      For j As Int32 = 0 To _columnCount - 1
        ' Any body cell that belongs to a merged range (MergeIndex other than -1) stops the sort
        ' without an error, because moving rows would split the merge.
        If _rows(_rowOrder(i)).CellDetails(_columnOrder(j)).MergeIndex <> -1 Then Exit Sub
      Next j
    Next i

    If Column <> -1 Then
      ' An out-of-range column is reported as error 601 through the ErrorInfo event instead of
      ' throwing.
      If Column < 0 OrElse Column >= _columnCount Then
        _errorCode = 601 : _errorMessage = GetErrorMessage(_errorCode) : RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage)) : Exit Sub
      End If
    End If

    If SubColumn <> -1 Then
      If SubColumn < 0 OrElse SubColumn >= _columnCount Then
        _errorCode = 601 : _errorMessage = GetErrorMessage(_errorCode) : RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage)) : Exit Sub
      End If
    End If

    ' When only the secondary column is given, it becomes the primary column and takes its order
    ' with it. A secondary column equal to the primary, or one with order None, is dropped.
    If Column = _emptyIndex AndAlso SubColumn <> _emptyIndex Then
      Column = SubColumn : Order = SubOrder : SubColumn = _emptyIndex
    ElseIf Column = SubColumn OrElse SubOrder = SortOrder.None Then
      SubColumn = _emptyIndex
    End If

    ' MinSize and MaxSize hold a row in Width and a column in Height. The bounds checks skip a
    ' record that is empty or no longer fits the grid's row and column counts.
    If _cursorState.MinSize.Width >= 0 AndAlso _cursorState.MinSize.Width < _rowCount AndAlso _cursorState.MinSize.Height >= 0 AndAlso _cursorState.MinSize.Height < _columnCount Then _rows(_rowOrder(_cursorState.MinSize.Width)).CellDetails(_columnOrder(_cursorState.MinSize.Height)).IsVisible = True
    If _cursorState.MaxSize.Width >= 0 AndAlso _cursorState.MaxSize.Width < _rowCount AndAlso _cursorState.MaxSize.Height >= 0 AndAlso _cursorState.MaxSize.Height < _columnCount Then _rows(_rowOrder(_cursorState.MaxSize.Width)).CellDetails(_columnOrder(_cursorState.MaxSize.Height)).IsVisible = True

    ' All records are cleared here, so a call with Order None ends with no sort columns recorded
    ' and only redraws.
    _cursorState.MinWidth = _emptyIndex : _cursorState.MinSize.Width = _emptyIndex : _cursorState.MinSize.Height = _emptyIndex : _cursorState.MinHeight = _emptyIndex : _cursorState.MaxSize.Width = _emptyIndex : _cursorState.MaxSize.Height = _emptyIndex
    If Order = SortOrder.None Then
      If _autoRedraw Then RedrawGrid(False)
    Else
      ' Saving both orders lets a cancelled BeforeSort restore each column exactly as it was.
      Dim savedOrder As SortOrder = _columns(_columnOrder(Column)).SortOrder
      Dim savedSubOrder As SortOrder = If(SubColumn <> _emptyIndex, _columns(_columnOrder(SubColumn)).SortOrder, SortOrder.None)
      ' Auto toggles the order. Ascending becomes Descending, and Descending or None becomes
      ' Ascending, so two Auto calls on an unsorted column give Ascending and then Descending.
      If Order = SortOrder.Auto Then
        If _columns(_columnOrder(Column)).SortOrder = SortOrder.Ascending Then
          _columns(_columnOrder(Column)).SortOrder = SortOrder.Descending
        Else
          _columns(_columnOrder(Column)).SortOrder = SortOrder.Ascending
        End If
      Else
        _columns(_columnOrder(Column)).SortOrder = Order
      End If
      If SubColumn <> _emptyIndex AndAlso SubOrder <> SortOrder.None Then
        If SubOrder = SortOrder.Auto Then
          If _columns(_columnOrder(SubColumn)).SortOrder = SortOrder.Ascending Then
            _columns(_columnOrder(SubColumn)).SortOrder = SortOrder.Descending
          Else
            _columns(_columnOrder(SubColumn)).SortOrder = SortOrder.Ascending
          End If
        Else
          _columns(_columnOrder(SubColumn)).SortOrder = SubOrder
        End If
      End If
      ' BeforeSort and AfterSort are raised only while _isSorting is set. Otherwise the computed
      ' order is used as it stands.
      If _isSorting Then
        Dim newOrder As SortOrder = _columns(_columnOrder(Column)).SortOrder
        Dim beforeArgs As New BeforeSortEventArgs(Column, newOrder)
        RaiseEvent BeforeSort(Me, beforeArgs)
        ' A handler that leaves None or Auto cancels the sort. The columns go back to the orders
        ' they had before this call.
        If beforeArgs.Order = SortOrder.None OrElse beforeArgs.Order = SortOrder.Auto Then
          _columns(_columnOrder(Column)).SortOrder = savedOrder
          If SubColumn <> _emptyIndex Then _columns(_columnOrder(SubColumn)).SortOrder = savedSubOrder
          If _autoRedraw Then RedrawGrid(False)
          Exit Sub
        Else
          ' Only the primary column's order goes to the handler, which may replace it, for example
          ' turning Ascending into Descending.
          _columns(_columnOrder(Column)).SortOrder = beforeArgs.Order
        End If
      End If
      _cursorState.MinWidth = Column
      _cursorState.MinHeight = SubColumn
      ' When rows sit above _firstRow, each sort column's heading cell is found by walking up from
      ' the row just above the body. Hidden rows are skipped, and the walk stops at the first
      ' visible unmerged cell in that column.
      If _firstRow > 0 Then
        If Column <> _emptyIndex Then
          Dim mergedRow As Int32 = _emptyIndex
          Dim i As Int32 = _firstRow - 1
          Do While i >= 0
            If Not _rows(_rowOrder(i)).IsHidden Then
              If _rows(_rowOrder(i)).CellDetails(_columnOrder(Column)).MergeIndex = -1 Then Exit Do
              If mergedRow = _emptyIndex Then mergedRow = i
            End If
            i -= 1
          Loop
          If i >= 0 Then
            _cursorState.MinSize.Width = i : _cursorState.MinSize.Height = Column
          ElseIf mergedRow <> _emptyIndex Then
            _cursorState.MinSize.Width = _mergedRanges(_rows(_rowOrder(mergedRow)).CellDetails(_columnOrder(Column)).MergeIndex).Range.StartRow : _cursorState.MinSize.Height = _mergedRanges(_rows(_rowOrder(mergedRow)).CellDetails(_columnOrder(Column)).MergeIndex).Range.StartColumn
          End If
        End If
        If SubColumn <> _emptyIndex Then
          Dim mergedRow As Int32 = _emptyIndex
          Dim i As Int32 = _firstRow - 1
          Do While i >= 0
            If Not _rows(_rowOrder(i)).IsHidden Then
              If _rows(_rowOrder(i)).CellDetails(_columnOrder(SubColumn)).MergeIndex = -1 Then Exit Do
              If mergedRow = _emptyIndex Then mergedRow = i
            End If
            i -= 1
          Loop
          If i >= 0 Then
            _cursorState.MaxSize.Width = i : _cursorState.MaxSize.Height = SubColumn
          ElseIf mergedRow <> _emptyIndex Then
            _cursorState.MaxSize.Width = _mergedRanges(_rows(_rowOrder(mergedRow)).CellDetails(_columnOrder(SubColumn)).MergeIndex).Range.StartRow : _cursorState.MaxSize.Height = _mergedRanges(_rows(_rowOrder(mergedRow)).CellDetails(_columnOrder(SubColumn)).MergeIndex).Range.StartColumn
            ' When both columns lead to the same merged start cell, only MinSize keeps it, so the
            ' cell is not recorded twice.
            If _cursorState.MinSize.Width = _cursorState.MaxSize.Width AndAlso _cursorState.MinSize.Height = _cursorState.MaxSize.Height Then
              _cursorState.MaxSize.Width = _emptyIndex : _cursorState.MaxSize.Height = _emptyIndex
            End If
          End If
        End If
      End If
      If _currencyManager IsNot Nothing Then
        ' IsItalic stays set only while ApplySort runs, and Finally clears it even when the list
        ' throws.
        _editState.IsItalic = True
        Try
          ' A bound list is sorted only on the primary column, only when it supports sorting and
          ' the column's IsSelected is set. Level selects the property descriptor, and the
          ' secondary column is not applied to bound data.
          If TypeOf _currencyManager.List Is IBindingList AndAlso DirectCast(_currencyManager.List, IBindingList).SupportsSorting AndAlso _columns(_columnOrder(Column)).IsSelected Then
            DirectCast(_currencyManager.List, IBindingList).ApplySort(_currencyManager.GetItemProperties()(_columns(_columnOrder(Column)).Level), DirectCast(IIf(_columns(_columnOrder(Column)).SortOrder = SortOrder.Ascending, ListSortDirection.Ascending, ListSortDirection.Descending), ListSortDirection))
          End If
        Finally
          _editState.IsItalic = False
        End Try
      ElseIf Not IsVirtualMode Then
        ' When a new-row placeholder exists, the last row is left out of the sort so it stays at
        ' the bottom.
        If Not Me.HasNewRow Then
          SortSegmentByType(_firstRow, _rowCount - 1, Column, _columns(_columnOrder(Column)).SortOrder)
        Else
          SortSegmentByType(_firstRow, _rowCount - 2, Column, _columns(_columnOrder(Column)).SortOrder)
        End If
        ' After the primary pass, SortColumnGroups receives both column indices to order by the
        ' secondary column.
        If SubColumn <> _emptyIndex AndAlso _columns(_columnOrder(SubColumn)).SortOrder <> SortOrder.None Then
          SortColumnGroups(Column, SubColumn)
        End If
      End If
      ' Virtual mode reaches this point without any reordering, yet it still redraws and raises
      ' AfterSort.
      If _autoRedraw Then RedrawGrid(True)
      ' AfterSort reports the order actually applied, including any change made by a BeforeSort
      ' handler.
      If _isSorting Then RaiseEvent AfterSort(Me, New AfterSortEventArgs(Column, _columns(_columnOrder(Column)).SortOrder))
    End If
  End Sub

End Class
