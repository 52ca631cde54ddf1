' Holds the grid's selection-wide formatting setters and its print and page options. Each
' Default... setter walks every range in _selectedRanges and pushes one value through a Range...
' property. While it does so, _autoRedraw is off; afterwards the flag is restored and the grid is
' redrawn once. The border setters and IsSingleMergedArea first screen the selection for ranges
' with a negative first row or column. The page options are fields behind Friend properties, some
' of them validated: zoom is clamped, the first page number is floored at 0, the printer name is
' checked against installed printers, and title row and column counts are checked against the grid
' size and merged ranges. Each read of PageSetup builds a new PageSetup attached to this control.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports RTF = System.Windows.Forms.RichTextBox

Partial Public Class grdView
    Inherits System.Windows.Forms.Control

    Private _blackAndWhite As Boolean

    ''' <summary>
    ''' Backing field for ZoomPercent; the setter keeps any stored value between 10 and 400.
    ''' </summary>
    Private _printScale As Integer

    Private _firstPageNumber As Integer

    Private _centerHorizontally As Boolean

    Private _centerVertically As Boolean

    Private _printFixedRow As Boolean

    Private _printFixedColumn As Boolean

    Private _printGridLines As Boolean

    ''' <summary>
    ''' Count of rows, starting at _firstRow, accepted by PrintTitleRows. It stays unchanged
    ''' whenever a proposed value fails the size or merge checks.
    ''' </summary>
    Private _printTitleRows As Integer

    ''' <summary>
    ''' Count of columns, starting at _firstColumn, accepted by PrintTitleColumns, under the same
    ''' rules as _printTitleRows.
    ''' </summary>
    Private _printTitleColumns As Integer

    Private _fitPaper As Boolean

    ''' <summary>
    ''' Reports the last column of the range stored at index Count, the same indexing from 1 that
    ''' IsSingleMergedArea uses with index 1. With no ranges it returns -1, so callers must handle
    ''' -1 before using the value as a column.
    ''' </summary>
    Friend ReadOnly Property SelectionLastCol() As Integer
        Get
            If _selectedRanges.Count > 0 Then
                Return CInt(_selectedRanges(_selectedRanges.Count).LastCol)
            End If
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Applies one alignment to every selected range in turn. Setting it with an empty selection
    ''' changes nothing, but the grid still redraws when auto redraw is on.
    ''' </summary>
    Friend WriteOnly Property DefaultTextAlignment() As TextAlignment
        Set(ByVal value As TextAlignment)
            Dim area As New RenteTia.CellRange
            ' Saves the caller's redraw flag and switches it off, so each per-range assignment
            ' below does not repaint on its own. Without this, a selection of many ranges would
            ' redraw once per range instead of once at the end.
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeTextAlignment(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            ' Restores the saved flag before deciding whether to redraw. If auto redraw was off on
            ' entry, the grid stays unpainted and the caller must redraw it later.
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultPictureAlignment() As PictureAlignment
        Set(ByVal value As PictureAlignment)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangePictureAlignment(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend Shadows WriteOnly Property DefaultForeColor() As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            Dim area As New RenteTia.CellRange
            ' Uses the same save, disable, apply, restore and redraw sequence as
            ' DefaultTextAlignment. Any change to that sequence should be made in every Default...
            ' setter alike.
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeBackColor(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend Shadows WriteOnly Property DefaultBackColor() As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeForeColor(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend Shadows WriteOnly Property DefaultFont() As System.Drawing.Font
        Set(ByVal value As System.Drawing.Font)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeFont(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultNumberFormat() As String
        Set(ByVal value As String)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeFontName(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultLineSpacing() As Single
        Set(ByVal value As Single)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeFontSize(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultWordWrap() As Boolean
        Set(ByVal value As Boolean)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeFontBold(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultLocked() As Boolean
        Set(ByVal value As Boolean)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeFontItalic(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultVisible() As Boolean
        Set(ByVal value As Boolean)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeFontUnderline(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultShrinkToFit() As Boolean
        Set(ByVal value As Boolean)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeFontStrikethrough(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultFormatText() As String
        Set(ByVal value As String)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeFormatString(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultUnderline() As Boolean
        Set(ByVal value As Boolean)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeWrapText(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend WriteOnly Property DefaultStrikeout() As Boolean
        Set(ByVal value As Boolean)
            Dim area As New RenteTia.CellRange
            Dim redraw As Boolean = _autoRedraw
            _autoRedraw = False
            For Each area In _selectedRanges
                RangeLocked(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol) = value
            Next
            _autoRedraw = redraw
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the line style of the chosen borders on every selected range. The first loop screens
    ''' all ranges before any is changed, so one range with a negative first row or column leaves
    ''' the whole selection untouched rather than partly styled.
    ''' </summary>
    Friend WriteOnly Property SelectionBorderStyle(ByVal borders As CellBorders) As LineStyle
        Set(ByVal Value As LineStyle)
            Dim area As New RenteTia.CellRange
            For Each area In _selectedRanges
                If area.FirstRow < 0 OrElse area.FirstCol < 0 Then
                    Return
                End If
            Next
            ' Unlike the Default... setters, this loop leaves _autoRedraw as it is. A single
            ' RedrawGrid follows only when the flag is on.
            For Each area In _selectedRanges
                RangeBorderStyle(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol, borders) = Value
            Next
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works like SelectionBorderStyle, but with the border color. It has the same all-or-nothing
    ''' screen for negative first rows or columns and the same single redraw at the end.
    ''' </summary>
    Friend WriteOnly Property SelectionBorderColor(ByVal borders As CellBorders) As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            Dim area As New RenteTia.CellRange
            For Each area In _selectedRanges
                If area.FirstRow < 0 OrElse area.FirstCol < 0 Then
                    Return
                End If
            Next
            For Each area In _selectedRanges
                RangeBorderColor(area.FirstRow, area.FirstCol, area.LastRow, area.LastCol, borders) = Value
            Next
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End Set
    End Property

    Friend ReadOnly Property IsSingleMergedArea() As Boolean
        Get
            Dim area As New RenteTia.CellRange
            ' Any range whose first row or column is negative makes the answer False straight
            ' away, before the merged-range test below runs.
            For Each area In _selectedRanges
                If area.FirstRow < 0 OrElse area.FirstCol < 0 Then
                    Return False
                End If
            Next
            ' The selection is one merged area only when there is exactly one range and both its
            ' corner cells carry the same merged-range MergeIndex other than -1. Display positions go
            ' through _rowOrder and _columnOrder before indexing _rows, so a reordered grid is
            ' still tested on the cells the user sees. For example, corners at (2,3) and (4,5)
            ' that both have MergeIndex 7 give True, and an empty selection gives False.
            If _selectedRanges.Count = 1 AndAlso _rows(_rowOrder(CInt(_selectedRanges(1).FirstRow))).CellDetails(_columnOrder(CInt(_selectedRanges(1).FirstCol))).MergeIndex > -1 AndAlso _rows(_rowOrder(CInt(_selectedRanges(1).LastRow))).CellDetails(_columnOrder(CInt(_selectedRanges(1).LastCol))).MergeIndex > -1 AndAlso _rows(_rowOrder(CInt(_selectedRanges(1).FirstRow))).CellDetails(_columnOrder(CInt(_selectedRanges(1).FirstCol))).MergeIndex = _rows(_rowOrder(CInt(_selectedRanges(1).LastRow))).CellDetails(_columnOrder(CInt(_selectedRanges(1).LastCol))).MergeIndex Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the designer's property browser. Each read creates and attaches a new PageSetup,
    ''' so two reads give two separate objects bound to the same grid.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property PageSetup() As PageSetup
        Get
            Dim setup As New PageSetup
            With setup
                .Attach(Me)
            End With
            Return setup
        End Get
    End Property

    Friend Property BlackAndWhite() As Boolean
        Get
            Return _blackAndWhite
        End Get
        Set(ByVal value As Boolean)
            _blackAndWhite = value
        End Set
    End Property

    Friend Property Landscape() As Boolean
        Get
            Return _landscape
        End Get
        Set(ByVal value As Boolean)
            _landscape = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as _printScale. Out-of-range input is clamped rather than rejected: 5 is stored as 10
    ''' and 500 as 400, while 100 is kept.
    ''' </summary>
    Friend Property ZoomPercent() As Integer
        Get
            Return _printScale
        End Get
        Set(ByVal value As Integer)
            If value < 10 Then
                value = 10
            ElseIf value > 400 Then
                value = 400
            End If
            _printScale = value
        End Set
    End Property

    Friend Property FitPaper() As Boolean
        Get
            Return _fitPaper
        End Get
        Set(ByVal value As Boolean)
            _fitPaper = value
        End Set
    End Property

    Friend Property DocumentName() As String
        Get
            Return _documentName
        End Get
        Set(ByVal value As String)
            _documentName = value
        End Set
    End Property

    Friend Property FirstPageNumber() As Integer
        Get
            Return _firstPageNumber
        End Get
        Set(ByVal value As Integer)
            ' A negative number is stored as 0, so _firstPageNumber is never negative.
            If value < 0 Then
                value = 0
            End If
            _firstPageNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Only a name that PrinterSettings reports as valid replaces _printerName. Any other input
    ''' leaves the previous printer in place, without an error.
    ''' </summary>
    Friend Property PrinterName() As String
        Get
            Return _printerName
        End Get
        Set(ByVal value As String)
            ' Blank or whitespace-only names are ignored. Trim of Nothing gives an empty string in
            ' Visual Basic, so Nothing is ignored too.
            If Len(Trim(value)) = 0 Then
                Return
            End If
            ' A throwaway PrinterSettings is used to test the name; IsValid is true only when the
            ' name matches a printer installed on this machine.
            Dim settings As New System.Drawing.Printing.PrinterSettings
            settings.PrinterName = value
            If settings.IsValid Then
                _printerName = value
            End If
        End Set
    End Property

    Friend Property CenterHorizontally() As Boolean
        Get
            Return _centerHorizontally
        End Get
        Set(ByVal value As Boolean)
            _centerHorizontally = value
        End Set
    End Property

    Friend Property CenterVertically() As Boolean
        Get
            Return _centerVertically
        End Get
        Set(ByVal value As Boolean)
            _centerVertically = value
        End Set
    End Property

    Friend Property PaperSize() As System.Drawing.Printing.PaperSize
        Get
            Return _paperSize
        End Get
        Set(ByVal value As System.Drawing.Printing.PaperSize)
            _paperSize = value
        End Set
    End Property

    Friend Property PrintFixedRow() As Boolean
        Get
            Return _printFixedRow
        End Get
        Set(ByVal value As Boolean)
            _printFixedRow = value
        End Set
    End Property

    Friend Property PrintFixedColumn() As Boolean
        Get
            Return _printFixedColumn
        End Get
        Set(ByVal value As Boolean)
            _printFixedColumn = value
        End Set
    End Property

    Friend Property PrintGridlines() As Boolean
        Get
            Return _printGridLines
        End Get
        Set(ByVal value As Boolean)
            _printGridLines = value
        End Set
    End Property

    ''' <summary>
    ''' Sets how many rows, counted from _firstRow, are treated as print title rows. Negative values
    ''' are ignored, and 0 skips the merge check and clears the title rows.
    ''' </summary>
    Friend Property PrintTitleRows() As Integer
        Get
            Return _printTitleRows
        End Get
        Set(ByVal value As Integer)
            If value >= 0 Then
                ' The upper limit is the number of rows from _firstRow to the end, minus one when
                ' HasNewRow is true. For example, with _rowCount 10, _firstRow 1 and a new row, at
                ' most 8 title rows are accepted, and 9 is ignored.
                If value > IIf(HasNewRow, _rowCount - 1 - _firstRow, _rowCount - _firstRow) Then
                    Return
                End If
                ' The block must not cut through a merged range. Every cell in the last title row
                ' is checked, and any cell whose merged range ends at or below the first row after
                ' the block rejects the value. For example, with _firstRow 1 and value 2, a merge
                ' on row 2 that ends at row 3 rejects the value.
                If value > 0 Then
                    For col As Integer = 0 To _columnCount - 1
                        ' Positions go through _rowOrder and _columnOrder, so the check runs on
                        ' the cells as displayed, and cells with MergeIndex -1 are skipped. Only
                        ' the merged range's EndRow is compared; its start is not.
                        If _rows(_rowOrder(_firstRow + value - 1)).CellDetails(_columnOrder(col)).MergeIndex <> -1 AndAlso _mergedRanges(_rows(_rowOrder(_firstRow + value - 1)).CellDetails(_columnOrder(col)).MergeIndex).range.EndRow >= _firstRow + value Then
                            Return
                        End If
                    Next
                End If
                ' Reached only when the size and merge checks pass. A rejected value returns early
                ' and keeps the old count.
                _printTitleRows = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirrors PrintTitleRows for columns. The count starts at _firstColumn, negative values are
    ''' ignored, and 0 clears the title columns without a merge check.
    ''' </summary>
    Friend Property PrintTitleColumns() As Integer
        Get
            Return _printTitleColumns
        End Get
        Set(ByVal value As Integer)
            If value >= 0 Then
                ' The upper limit is the number of columns from _firstColumn to the end, with no
                ' new-row style adjustment. For example, with _columnCount 6 and _firstColumn 1,
                ' at most 5 title columns are accepted.
                If value > _columnCount - _firstColumn Then
                    Return
                End If
                If value > 0 Then
                    ' Every row from 0 to _rowCount - 1 is checked in the last title column. A
                    ' cell whose merged range ends at or beyond the first column after the block
                    ' rejects the value, so the title columns never split a merged area.
                    For row As Integer = 0 To _rowCount - 1
                        If _rows(_rowOrder(row)).CellDetails(_columnOrder(_firstColumn + value - 1)).MergeIndex > -1 AndAlso _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(_firstColumn + value - 1)).MergeIndex).range.EndColumn >= _firstColumn + value Then
                            Return
                        End If
                    Next
                End If
                _printTitleColumns = value
            End If
        End Set
    End Property

End Class
