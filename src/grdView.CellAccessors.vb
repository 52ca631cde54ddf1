' Exposes per-cell read and write properties of the grid, each indexed by a logical row and column
' that go through _rowOrder and _columnOrder to the stored row in _rows and the cell slot in its
' CellDetails. Cell text takes one of three routes: fixed cells, and unselected columns outside
' virtual mode, keep a Caption string; selected columns go through GetCellValue and SetCellValue;
' the remaining cells are served by the CellValueNeeded and CellValuePushed events. Style getters
' read the _cellFormats entry named by the cell's FormatIndex, while style setters hand the new
' value to SetCellProperty with a CellProperty selector. Every getter calls ThrowIfInvalidCell
' before indexing, whereas every setter returns quietly when IsValidCell is false. When
' _autoRedraw is set, each write that gets through (in Items, only one that changed something)
' flags the cell, or its whole merged range, as IsVisible and then calls RedrawGrid(False) once.
Partial Public Class grdView
    Inherits Control

#Region "Events"
    '/// <summary> Error Info Event.</summary>

    '/// <summary> Cell Event </summary>
    Event CellValueChanged As CellEventHandler

    '/// <summary> CellValue Event </summary>

    '/// <summary> CellValuePushed Event </summary>
    Event CellValuePushed As CellValueEventHandler
#End Region


    '///<summary> Fixed column count.</summary>

    '///<summary> Fixed row count.</summary>

    '/// <summary>When true, changed cells are redrawn at once.</summary>

    '///<summary> Last Error ID </summary>

    '***********************************************************
    '* Method:    Last Error Message
    '// <summary>Last Error Message.</summary>
    '***********************************************************

    '///<summary> Columns.</summary>
    '///<summary> Rows State.</summary>
    '///<summary> Index of physical column; this value is an index into the column and cell arrays.</summary>
    '///<summary> Index of physical row; this value is an index into _rows.</summary>
    '*********************************************************
    '* Method: Cell Formats
    '// <summary>Cell Formats.</summary>
    '*********************************************************
    '*********************************************************
    '* Method: Merged Ranges
    '// <summary>Merged Ranges.</summary>
    '*********************************************************
    '*************************************************************
    '* Method: Physical Row Counts
    '// <summary>Physical Count of Rows (Only Store Once Value).</summary>
    '*************************************************************

    Friend Property Items(ByVal row As Integer, ByVal col As Integer) As Object
        Get
            ' The getter checks the cell with ThrowIfInvalidCell, while the setter below uses
            ' IsValidCell and simply returns on a bad cell.
            Call ThrowIfInvalidCell(row, col)

            ' AndAlso binds tighter than OrElse, so this reads as fixed row, or fixed column, or
            ' (column not selected and not in virtual mode); a fixed cell takes this branch even
            ' in virtual mode or in a selected column.
            If row < _firstRow OrElse col < _firstColumn _
            OrElse Not _columns(_columnOrder(col)).IsSelected AndAlso Not IsVirtualMode Then

                ' Returns the stored Caption string, so a value written through this property
                ' comes back as text, e.g. the number 12 set here reads back as "12".
                Return _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption

            ElseIf _columns(_columnOrder(col)).IsSelected Then

                ' Reached only for a non-fixed cell in a selected column; GetCellValue gets the
                ' logical row and col, not the mapped indices.
                Return GetCellValue(row, col)

            Else

                ' Last case: a non-fixed cell in an unselected column while IsVirtualMode is true,
                ' so no value is kept in the grid and the handler of CellValueNeeded is asked to
                ' fill args.Value, which is returned as it comes back.
                Dim args As New CellValueEventArgs(row, col)
                RaiseEvent CellValueNeeded(Me, args)

                Return args.Value

            End If

        End Get
        Set(ByVal Value As Object)
            ' Unlike the getter, an invalid cell is ignored without an exception and no event is
            ' raised.
            If Not IsValidCell(row, col) Then
                Return
            End If

            ' Data columns of the last row are write-protected while HasNewRow is true; e.g. with
            ' _rowCount 10, a write to row 9 at col >= _firstColumn is dropped, but the fixed
            ' columns of row 9 are still written.
            If Me.HasNewRow AndAlso _
               row = (_rowCount - 1) AndAlso col >= _firstColumn Then
                Return
            End If

            Dim text As String
            Dim changed As Boolean

            ' Same three-way test as the getter, so a value written here is read back through the
            ' matching branch.
            If row < _firstRow OrElse col < _firstColumn _
            OrElse Not _columns(_columnOrder(col)).IsSelected AndAlso Not IsVirtualMode Then

                ' Nothing is stored as an empty string and anything else as its ToString text.
                text = String.Empty
                If Not Value Is Nothing Then
                    text = Value.ToString()
                End If

                ' String.Equals compares ordinally, so writing the same text again leaves changed
                ' False, raises no CellValueChanged and causes no redraw.
                If Not String.Equals(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption, text) Then
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption = text
                    changed = True
                End If

            ElseIf _columns(_columnOrder(col)).IsSelected Then

                ' changed follows the Boolean result of SetCellValue, so that method decides
                ' whether the event and the redraw below happen.
                If SetCellValue(row, col, Value) Then
                    changed = True
                End If

            Else

                ' Virtual mode: the value is handed to the CellValuePushed handlers and is always
                ' counted as a change, with no comparison against an earlier value.
                Dim args As New CellValueEventArgs(row, col)
                args.Value = Value
                RaiseEvent CellValuePushed(Me, args)
                changed = True

            End If

            If changed Then
                ' CellValueChanged is raised with the logical row and col, before any redraw flag
                ' is set.
                RaiseEvent CellValueChanged(Me, New CellEventArgs(row, col))
                ' With _autoRedraw off, neither the IsVisible flags nor RedrawGrid are touched
                ' here, though CellValueChanged has already been raised.
                If _autoRedraw Then
                    ' MergeIndex is an index into _mergedRanges, and -1 means the cell is in no merged
                    ' range. For a merged cell, every cell of its range is marked, so the range is
                    ' redrawn as a whole. For example, rows 2 to 3 and columns 1 to 2 mark four
                    ' cells. The range bounds go through _rowOrder and _columnOrder just like row
                    ' and col.
                    If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex <> -1 Then
                        For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                            For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                                _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                            Next
                        Next
                    Else
                        _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                    End If

                    ' A single RedrawGrid(False) call follows all the flags, however many cells of
                    ' a merged range were marked.
                    Call RedrawGrid(False)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the cell's own ImageIndex field on its CellDetails entry, not a
    ''' _cellFormats entry through SetCellProperty as the style properties below do, so there is no
    ''' error event and no CellValueChanged on this path.
    ''' </summary>
    Friend Property IndentLevel(ByVal row As Integer, ByVal col As Integer) As Integer
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ImageIndex

        End Get
        Set(ByVal Value As Integer)

            If Not IsValidCell(row, col) Then
                Return
            End If

            ' ImageIndex has no range check. Every accepted write marks the cell for redraw, even if
            ' the value is the same, and no CellValueChanged is raised.
            _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ImageIndex = Value

            If _autoRedraw Then
                ' Merged cells are detected by MergeIndex > -1 here, so only a MergeIndex of 0 or
                ' more spreads the flag to a range; anything else flags this cell alone.
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Text alignment of the cell's format entry: the getter reads TextAlign and the setter passes
    ''' the value to SetCellProperty with the CellProperty.Open selector.
    ''' </summary>
    Friend Property TextBoxAlignment(ByVal row As Integer, ByVal col As Integer) As TextAlignment
        Get
            Call ThrowIfInvalidCell(row, col)

            ' The cell's FormatIndex value is the index into _cellFormats, where all its style entries
            ' are read from.
            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).TextAlign

        End Get
        Set(ByVal Value As TextAlignment)

            If Not IsValidCell(row, col) Then
                Return
            End If

            ' Only TextAlignment values 0 through 8 pass; e.g. 9 or -1 sets _errorCode to 600,
            ' fills _errorMessage from GetErrorMessage, raises ErrorInfo and returns with the cell
            ' and its redraw flags untouched.
            If Value < 0 OrElse Value > 8 Then
                _errorCode = 600
                _errorMessage = GetErrorMessage(_errorCode)
                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
                Return
            End If

            ' Reached only for a valid cell and an in-range value, so SetCellProperty never sees a
            ' rejected alignment.
            Call SetCellProperty(row, col, CellProperty.Open, Value)

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Picture alignment, built like TextBoxAlignment but reading PictureAlign and writing through
    ''' the CellProperty.Save2 selector.
    ''' </summary>
    Friend Property PictureBoxAlignment(ByVal row As Integer, ByVal col As Integer) As PictureAlignment
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).PictureAlign

        End Get
        Set(ByVal Value As PictureAlignment)

            If Not IsValidCell(row, col) Then
                Return
            End If

            ' Values 0 through 9 pass, one more than TextBoxAlignment allows; 10 or any negative
            ' value raises ErrorInfo with error code 600 and leaves the cell alone.
            If Value < 0 OrElse Value > 9 Then
                _errorCode = 600
                _errorMessage = GetErrorMessage(_errorCode)
                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
                Return
            End If

            Call SetCellProperty(row, col, CellProperty.Save2, Value)

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Back color of the cell's format entry; the setter hands the Color to SetCellProperty with
    ''' the CellProperty.Print selector and has no range or emptiness check, so any Color,
    ''' Color.Empty included, is passed on.
    ''' </summary>
    Friend Property TextBoxBackColor(ByVal row As Integer, ByVal col As Integer) As Color
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor

        End Get
        Set(ByVal Value As Color)

            If Not IsValidCell(row, col) Then
                Return
            End If

            Call SetCellProperty(row, col, CellProperty.Print, Value)

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Fore color counterpart of TextBoxBackColor, reading ForeColor and writing through the
    ''' CellProperty.Preview selector with no value check.
    ''' </summary>
    Friend Property TextBoxForeColor(ByVal row As Integer, ByVal col As Integer) As Color
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor

        End Get
        Set(ByVal Value As Color)

            If Not IsValidCell(row, col) Then
                Return
            End If

            Call SetCellProperty(row, col, CellProperty.Preview, Value)

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Whole-font access; the family, size and four style-flag properties below all read this same
    ''' CellFont of the format entry and write a new Font through the same CellProperty.Close
    ''' selector.
    ''' </summary>
    Friend Property TextBoxFont(ByVal row As Integer, ByVal col As Integer) As Font
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont

        End Get
        Set(ByVal Value As Font)

            If Not IsValidCell(row, col) Then
                Return
            End If

            ' The setter passes Value.Clone() rather than Value, so the caller's own Font object
            ' is not the one handed on; a Nothing value fails here with a NullReferenceException
            ' before anything changes.
            Call SetCellProperty(row, col, CellProperty.Close, Value.Clone())

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Family name of the cell font; the getter returns CellFont.Name of the format entry.
    ''' </summary>
    Friend Property TextBoxFontFamily(ByVal row As Integer, ByVal col As Integer) As String
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Name

        End Get
        Set(ByVal Value As String)

            If Not IsValidCell(row, col) Then
                Return
            End If

            ' Builds a new Font with the given family name but the current SizeInPoints and Style,
            ' so only the family changes; this constructor takes its size in points, matching
            ' SizeInPoints, e.g. a 10-point bold cell given another family stays 10-point bold.
            Call SetCellProperty(row, col, CellProperty.Close, New Font(Value, _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.SizeInPoints, _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Style))

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Font size of the cell, always reported in points through SizeInPoints, whatever unit the
    ''' stored font was made with.
    ''' </summary>
    Friend Property TextBoxFontSize(ByVal row As Integer, ByVal col As Integer) As Single
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.SizeInPoints

        End Get
        Set(ByVal Value As Single)

            If Not IsValidCell(row, col) Then
                Return
            End If

            ' Keeps the current family name and Style and replaces only the size, read as points;
            ' a size of zero or less, or one that is not a finite number, makes the Font
            ' constructor throw an ArgumentException before SetCellProperty is reached.
            Call SetCellProperty(row, col, CellProperty.Close, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Name, Value, _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Style))

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Bold flag of the cell font; the setter changes only this bit and carries over the other
    ''' three style flags.
    ''' </summary>
    Friend Property TextBoxFontBold(ByVal row As Integer, ByVal col As Integer) As Boolean
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Bold

        End Get
        Set(ByVal Value As Boolean)

            If Not IsValidCell(row, col) Then
                Return
            End If


            ' The style is rebuilt from scratch: start at Bold (or Regular when clearing) and OR
            ' back each of Italic, Underline and Strikeout that the current font has, e.g. an
            ' Italic Underline font set to True becomes Bold Or Italic Or Underline.
            If Value Then
                Dim style As FontStyle = FontStyle.Bold

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Italic Then
                    style = style Or FontStyle.Italic
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Underline Then
                    style = style Or FontStyle.Underline
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Strikeout Then
                    style = style Or FontStyle.Strikeout
                End If

                ' New Font(prototype, style) keeps the family and size of the current font and
                ' swaps only its style.
                Call SetCellProperty(row, col, CellProperty.Close, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont, style))
            Else
                ' Clearing starts from Regular, which is zero, so the Bold bit is dropped just by
                ' not adding it back; e.g. a Bold Italic font set to False ends up Italic alone.
                Dim style As FontStyle = FontStyle.Regular

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Italic Then
                    style = style Or FontStyle.Italic
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Underline Then
                    style = style Or FontStyle.Underline
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Strikeout Then
                    style = style Or FontStyle.Strikeout
                End If

                Call SetCellProperty(row, col, CellProperty.Close, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont, style))
            End If

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Italic flag, set by the same style rebuild as TextBoxFontBold with Italic as the toggled bit
    ''' and Bold, Underline and Strikeout carried over from the current font.
    ''' </summary>
    Friend Property TextBoxFontItalic(ByVal row As Integer, ByVal col As Integer) As Boolean
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Italic

        End Get
        Set(ByVal Value As Boolean)

            If Not IsValidCell(row, col) Then
                Return
            End If

            If Value Then
                ' E.g. a Bold Underline font set to True becomes Italic Or Bold Or Underline, with
                ' family and size unchanged.
                Dim style As FontStyle = FontStyle.Italic

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Bold Then
                    style = style Or FontStyle.Bold
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Underline Then
                    style = style Or FontStyle.Underline
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Strikeout Then
                    style = style Or FontStyle.Strikeout
                End If

                Call SetCellProperty(row, col, CellProperty.Close, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont, style))
            Else
                ' Regular plus the kept bits, so only Italic is removed; e.g. Bold Italic set to
                ' False gives Bold alone.
                Dim style As FontStyle = FontStyle.Regular

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Bold Then
                    style = style Or FontStyle.Bold
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Underline Then
                    style = style Or FontStyle.Underline
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Strikeout Then
                    style = style Or FontStyle.Strikeout
                End If

                Call SetCellProperty(row, col, CellProperty.Close, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont, style))
            End If

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Underline flag, written by the same style rebuild with Underline as the toggled bit and
    ''' Bold, Italic and Strikeout carried over.
    ''' </summary>
    Friend Property TextBoxFontUnderSingleline(ByVal row As Integer, ByVal col As Integer) As Boolean
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Underline

        End Get
        Set(ByVal Value As Boolean)

            If Not IsValidCell(row, col) Then
                Return
            End If

            ' E.g. a Bold font set to True becomes Underline Or Bold; setting True on a font
            ' already underlined yields the same style again but still builds a new Font and flags
            ' the cell.
            If Value Then
                Dim style As FontStyle = FontStyle.Underline

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Bold Then
                    style = style Or FontStyle.Bold
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Italic Then
                    style = style Or FontStyle.Italic
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Strikeout Then
                    style = style Or FontStyle.Strikeout
                End If

                Call SetCellProperty(row, col, CellProperty.Close, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont, style))
            Else
                ' Starting from Regular drops the Underline bit; a plain font set to False stays
                ' Regular but is still rebuilt and redrawn.
                Dim style As FontStyle = FontStyle.Regular

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Bold Then
                    style = style Or FontStyle.Bold
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Italic Then
                    style = style Or FontStyle.Italic
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Strikeout Then
                    style = style Or FontStyle.Strikeout
                End If

                Call SetCellProperty(row, col, CellProperty.Close, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont, style))
            End If

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Strikeout flag, written by the same style rebuild with Strikeout as the toggled bit and
    ''' Bold, Italic and Underline carried over.
    ''' </summary>
    Friend Property TextBoxFontStrikeOut(ByVal row As Integer, ByVal col As Integer) As Boolean
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Strikeout

        End Get
        Set(ByVal Value As Boolean)

            If Not IsValidCell(row, col) Then
                Return
            End If
            ' E.g. an Italic font set to True becomes Strikeout Or Italic, keeping the current
            ' family and size.
            If Value Then
                Dim style As FontStyle = FontStyle.Strikeout

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Bold Then
                    style = style Or FontStyle.Bold
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Italic Then
                    style = style Or FontStyle.Italic
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Underline Then
                    style = style Or FontStyle.Underline
                End If

                Call SetCellProperty(row, col, CellProperty.Close, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont, style))
            Else
                ' Regular plus the kept bits, so only Strikeout is removed; e.g. Bold Strikeout
                ' set to False gives Bold alone.
                Dim style As FontStyle = FontStyle.Regular

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Bold Then
                    style = style Or FontStyle.Bold
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Italic Then
                    style = style Or FontStyle.Italic
                End If

                If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Underline Then
                    style = style Or FontStyle.Underline
                End If

                Call SetCellProperty(row, col, CellProperty.Close, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont, style))
            End If

            If _autoRedraw Then
                If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex > -1 Then
                    For r As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                        For c As Integer = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                            _rows(_rowOrder(r)).CellDetails(_columnOrder(c)).IsVisible = True
                        Next
                    Next
                Else
                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                End If
                Call RedrawGrid(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only: returns the Kind of the cell's format entry, and this property gives no way to
    ''' change it.
    ''' </summary>
    Friend ReadOnly Property TextBoxType(ByVal row As Integer, ByVal col As Integer) As CellType
        Get
            Call ThrowIfInvalidCell(row, col)

            Return _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Kind

        End Get
    End Property

End Class
