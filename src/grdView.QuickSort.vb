' Sorts the grid's rows by one column using three recursive Quicksort variants that differ only in
' how a cell caption is compared: parsed as a Double with _formatProvider, compared as a plain
' string, or compared after UCase. Each variant works on a range of positions in _rowOrder and
' reads each row's cell for the column mapped through _columnOrder(col). Each call partitions its
' range around the middle row's caption by exchanging rows through SwapColumns, then recurses on
' the two disjoint subranges left on either side.
Partial Public Class grdView
    Inherits Control

#Region " Key Fields and Events "

#Region " Enums "

#Region " Public "

#End Region

#Region " Private "

#End Region

#End Region

#Region " Delegates "

#Region " Public "

#Region " Layout "

#End Region

#Region " Paint "

#Region " Cells "

#End Region

#End Region

#Region " Columns "

#End Region

#End Region

#Region " Functionality"

#Region " Filtering "

#End Region

#Region " Selection "

#End Region

#Region " Sorting "

#End Region

#Region " Visual "

#End Region

#End Region

#Region " Internal "

#End Region

#End Region

    ' A culture-related information about the format of real numbers.
    Private _formatProvider As IFormatProvider
    ' An internal array of data rows.
    ' Row order array: sorting rearranges this array of indexes
    ' into the data rows, not the data itself.
    ' Maps grid column indexes to data columns.

#End Region

#Region " Sorting "

    ' Recursive Quicksort procedure operating on a float-type column
    '
    ' Parameters:
    '   lowerbound - lower bound of the array being sorted
    '   upperbound - upper bound of the array being sorted
    '   col - index of the column being sorted
    '   direction - sort order: Ascending or Descending
    '
    Private Sub QuickSortNumeric(ByVal lowerbound As Integer, ByVal upperbound As Integer, ByRef col As Integer, ByVal direction As SortOrder)
        Dim i As Integer
        Dim j As Integer
        Dim pivot As Double
        ' Check if anything left to sort
        If (lowerbound >= upperbound) Then Return
        ' Otherwise, start Quicksort
        i = lowerbound
        j = upperbound
        ' The pivot is taken from the middle position by integer division (bounds 0 and 9 give
        ' position 4), and its parsed value is copied into a local once, so it stays fixed even if
        ' swaps move that row.
        pivot = Double.Parse(Me._rows(Me._rowOrder(((i + j) _
                        \ 2))).CellDetails(Me._columnOrder(col)).Caption,
                     Me._formatProvider)
        ' Both branches use the same Hoare-style partition; the descending branch only flips the
        ' two comparisons, so larger values collect at the low end.
        If (direction = SortOrder.Ascending) Then
            Do While (i <= j)
                ' Scans stop on any value equal to the pivot, and the pivot value lies inside the
                ' range, so neither scan can run past the bounds on the first pass. Double.Parse
                ' throws if a caption cannot be parsed with _formatProvider, which ends the whole
                ' sort.
                While (Double.Parse(Me._rows(Me._rowOrder(i)).CellDetails(Me._columnOrder(col)).Caption,
                            Me._formatProvider) < pivot)
                    i = (i + 1)
                End While
                While (Double.Parse(Me._rows(Me._rowOrder(j)).CellDetails(Me._columnOrder(col)).Caption,
                            Me._formatProvider) > pivot)
                    j = (j - 1)
                End While
                ' While the scans have not crossed, the rows at positions i and j are on the wrong
                ' sides. The row indexes found there go to SwapColumns, and both ends then step
                ' inward past them.
                If (i <= j) Then
                    Me.SwapColumns(Me._rowOrder(i), Me._rowOrder(j))
                    i = (i + 1)
                    j = (j - 1)
                End If
            Loop

        Else
            ' In descending order, i skips values above the pivot and j skips values below it.
            Do While (i <= j)
                While (Double.Parse(Me._rows(Me._rowOrder(i)).CellDetails(Me._columnOrder(col)).Caption,
                            Me._formatProvider) > pivot)
                    i = (i + 1)
                End While
                While (Double.Parse(Me._rows(Me._rowOrder(j)).CellDetails(Me._columnOrder(col)).Caption,
                            Me._formatProvider) < pivot)
                    j = (j - 1)
                End While
                If (i <= j) Then
                    Me.SwapColumns(Me._rowOrder(i), Me._rowOrder(j))
                    i = (i + 1)
                    j = (j - 1)
                End If
            Loop

        End If
        ' Recursive calls, to sort the subarrays
        If (j <= ((lowerbound + upperbound) _
                        \ 2)) Then
            ' Worked example, ascending: captions 3,1,4,1,5 at positions 0 to 4 give the pivot 4
            ' from position 2. i stops at 2 and j stops at 3, and the swap gives 3,1,1,4,5,
            ' leaving i=3 and j=2. Since j does not exceed the midpoint 2, the range 0 to 2 is
            ' sorted first, then 3 to 4.
            Me.QuickSortNumeric(lowerbound, j, col, direction)
            Me.QuickSortNumeric(i, upperbound, col, direction)

        Else
            ' When j lies past the midpoint, the right part is sorted first; the two subranges
            ' never overlap, so the order of the calls does not change the result.
            Me.QuickSortNumeric(i, upperbound, col, direction)
            Me.QuickSortNumeric(lowerbound, j, col, direction)

        End If
    End Sub
    'QuickSortNumeric

    ' A case-sensitive string sort of a string-type column
    '
    Private Sub QuickSortText(ByVal lowerbound As Integer, ByVal upperbound As Integer, ByRef col As Integer, ByVal direction As SortOrder)
        Dim i As Integer
        Dim j As Integer
        Dim pivot As String
        ' Check if anything left to sort
        If (lowerbound >= upperbound) Then Return
        ' Otherwise, start Quicksort
        i = lowerbound
        j = upperbound
        ' The pivot caption is copied once from the middle position, the same way as in the
        ' numeric sort.
        pivot = Me._rows(Me._rowOrder(((i + j) _
                        \ 2))).CellDetails(Me._columnOrder(col)).Caption
        If (direction = SortOrder.Ascending) Then
            Do While (i <= j)
                ' The < and > operators on strings follow the Option Compare setting in effect for
                ' this source file.
                While (Me._rows(Me._rowOrder(i)).CellDetails(Me._columnOrder(col)).Caption < pivot)
                    i = (i + 1)
                End While
                While (Me._rows(Me._rowOrder(j)).CellDetails(Me._columnOrder(col)).Caption > pivot)
                    j = (j - 1)
                End While
                If (i <= j) Then
                    ' The partition and swap steps match the numeric sort; only the key is the raw
                    ' caption.
                    Me.SwapColumns(Me._rowOrder(i), Me._rowOrder(j))
                    i = (i + 1)
                    j = (j - 1)
                End If
            Loop

        Else
            Do While (i <= j)
                While (Me._rows(Me._rowOrder(i)).CellDetails(Me._columnOrder(col)).Caption > pivot)
                    i = (i + 1)
                End While
                While (Me._rows(Me._rowOrder(j)).CellDetails(Me._columnOrder(col)).Caption < pivot)
                    j = (j - 1)
                End While
                If (i <= j) Then
                    Me.SwapColumns(Me._rowOrder(i), Me._rowOrder(j))
                    i = (i + 1)
                    j = (j - 1)
                End If
            Loop

        End If
        ' Recursive calls, to sort the subarrays
        If (j <= ((lowerbound + upperbound) _
                        \ 2)) Then
            ' Recursion mirrors the numeric sort: the side ending at j is taken first when j is
            ' not past the midpoint.
            Me.QuickSortText(lowerbound, j, col, direction)
            Me.QuickSortText(i, upperbound, col, direction)

        Else
            Me.QuickSortText(i, upperbound, col, direction)
            Me.QuickSortText(lowerbound, j, col, direction)

        End If
    End Sub
    'QuickSortText

    ' A string sort of a string-type column (ignoring the case)
    '
    Private Sub QuickSortTextIgnoreCase(ByVal lowerbound As Integer, ByVal upperbound As Integer, ByRef col As Integer, ByVal direction As SortOrder)
        Dim i As Integer
        Dim j As Integer
        Dim pivot As String
        ' Check if anything left to sort
        If (lowerbound >= upperbound) Then Return
        ' Otherwise, start Quicksort
        i = lowerbound
        j = upperbound
        ' Both the pivot and every caption it is compared with are upper-cased, so captions that
        ' differ only in letter case count as equal. UCase is recomputed on each comparison.
        pivot = UCase(Me._rows(Me._rowOrder(((i + j) _
                        \ 2))).CellDetails(Me._columnOrder(col)).Caption)
        If (direction = SortOrder.Ascending) Then
            Do While (i <= j)
                While (UCase(Me._rows(Me._rowOrder(i)).CellDetails(Me._columnOrder(col)).Caption) < pivot)
                    i = (i + 1)
                End While
                While (UCase(Me._rows(Me._rowOrder(j)).CellDetails(Me._columnOrder(col)).Caption) > pivot)
                    j = (j - 1)
                End While
                If (i <= j) Then
                    Me.SwapColumns(Me._rowOrder(i), Me._rowOrder(j))
                    i = (i + 1)
                    j = (j - 1)
                End If
            Loop

        Else
            Do While (i <= j)
                ' Descending order again only flips the comparisons; equal upper-cased captions
                ' stop both scans.
                While (UCase(Me._rows(Me._rowOrder(i)).CellDetails(Me._columnOrder(col)).Caption) > pivot)
                    i = (i + 1)
                End While
                While (UCase(Me._rows(Me._rowOrder(j)).CellDetails(Me._columnOrder(col)).Caption) < pivot)
                    j = (j - 1)
                End While
                If (i <= j) Then
                    Me.SwapColumns(Me._rowOrder(i), Me._rowOrder(j))
                    i = (i + 1)
                    j = (j - 1)
                End If
            Loop

        End If
        ' Recursive calls, to sort the subarrays
        If (j <= ((lowerbound + upperbound) _
                        \ 2)) Then
            ' Ranges are split and recursed in the same way as in the other two sorts.
            Me.QuickSortTextIgnoreCase(lowerbound, j, col, direction)
            Me.QuickSortTextIgnoreCase(i, upperbound, col, direction)

        Else
            Me.QuickSortTextIgnoreCase(i, upperbound, col, direction)
            Me.QuickSortTextIgnoreCase(lowerbound, j, col, direction)

        End If
    End Sub
    'QuickSortTextIgnoreCase


#End Region

End Class
