Option Strict Off
Option Explicit On

Partial Public Class grdView
    Inherits System.Windows.Forms.Control

#Region "Methods"

    ''' <summary>
    ''' Paints one grid cell onto g for printing and print preview. It picks colors, text and format
    ''' settings, then fills the cell and lets an owner-draw handler take over the content. If no
    ''' handler does, it draws a checkbox, or an image and text, and then draws the borders. It only
    ''' reads _headerBounds, _cellClip and _textClip and never sets them, so the caller must load
    ''' them with this cell's rectangle and clip areas first. _textBounds is rewritten here each
    ''' time text is drawn. Left and top edges are drawn only when sides carries the PrintPreview or
    ''' Print flag.
    ''' </summary>
    Private Sub PaintCell(ByRef g As Graphics, ByRef row As Integer, ByRef col As Integer, ByRef zoomFactor As Single, ByRef area As Integer, ByRef pageIndex As Integer, ByRef sides As BorderSides)
        Dim bottomLineSize As Single
        Dim cellBackColor As Color
        Dim cellKind As CellType
        Dim nextRow, nextCol, colIndex As Integer
        Dim thickWidth As Single
        Dim rowIndex, lastCol, imageIndex, lastRow As Integer
        Dim colGap, rowGap As Single
        Dim prevCol, prevRow As Integer
        Dim formatString As String
        Dim cellText As Object
        Dim bottomStyle, rightStyle As LineStyle
        Dim wordWrapOn As Boolean
        Dim paintArgs As CellPaintingEventArgs
        Dim cellForeColor, gridPenColor As Color
        ' The grid pen is black in black-and-white mode, and also while the grid line color is
        ' still its default. Only a changed color reaches the printed grid lines.
        If _blackAndWhite OrElse _gridLineColor.Equals(_defaultGridLineColor) Then
            gridPenColor = Color.Black
        Else
            gridPenColor = _gridLineColor
        End If
        Dim bottomLineColor, diagDownColor, diagUpColor, edgeColor, rightLineColor, topLineColor As Color
        Dim picAlign As PictureAlignment
        Dim textAlign As TextAlignment
        Dim posX, posY As Single
        Dim valueArgs As CellValueEventArgs
        Dim cellFont As Font
        Dim textSize As SizeF
        Dim textFormat As StringFormat

        ' Cells before _firstRow or _firstColumn are fixed cells. They take theme colors and
        ' HeaderText and never set cellKind. That is why the checkbox test further down also
        ' checks that the cell lies outside the fixed range.
        If row < _firstRow OrElse col < _firstColumn Then
            If _blackAndWhite Then
                cellBackColor = Color.White
                cellForeColor = Color.Black
            Else
                ' Each theme takes the fixed-cell background from a different source. A theme
                ' value that matches none of these cases leaves cellBackColor at its default Color
                ' value.
                Select Case _themeStyleValue
                    Case RenteTia.ThemeStyle.Flat
                        cellBackColor = _fillColor
                    Case RenteTia.ThemeStyle.Light3D
                        cellBackColor = SystemColors.Control
                    Case RenteTia.ThemeStyle.Windows
                        cellBackColor = ColorTranslator.FromOle(14412523)
                    Case RenteTia.ThemeStyle.Office
                        cellBackColor = _borderColor
                End Select
                cellForeColor = HeaderForeColor(row, col)
            End If
            cellText = HeaderText(row, col)
            ' Header text alignment always comes from the column's Alignment. Picture alignment,
            ' format, wrapping and image come from the cell's format entry when _currencyManager
            ' is Nothing, and from the column otherwise.
            textAlign = _columns(_columnOrder(col)).Alignment
            If _currencyManager Is Nothing Then
                picAlign = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).PictureAlign
                formatString = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Format
                wordWrapOn = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).WordWrap
                imageIndex = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ImageIndex
            Else
                picAlign = _columns(_columnOrder(col)).PictureAlign
                formatString = _columns(_columnOrder(col)).Format
                wordWrapOn = _columns(_columnOrder(col)).WordWrap
                ' With a currency manager and _autoGenerateColumns set, the column's Indent value
                ' is used as the image index. Without _autoGenerateColumns, the cell's own
                ' ImageIndex is read.
                If _autoGenerateColumns Then
                    imageIndex = _columns(_columnOrder(col)).Indent
                Else
                    imageIndex = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ImageIndex
                End If
            End If
        Else
            ' Data cell colors are chosen in this order: black-and-white mode forces a white
            ' background and black text; then alternate-row shading; then per-cell formats when
            ' _currencyManager is Nothing; then per-column colors.
            If _blackAndWhite Then
                cellBackColor = Color.White
                cellForeColor = Color.Black
            ElseIf _alternateRows Then
                ' Parity is counted from the first data row, so _firstRow itself gets
                ' _cellBackColor. For example, with _firstRow = 1, rows 1 and 3 use _cellBackColor
                ' and row 2 uses _cellBackColorAlt.
                If (row - _firstRow) Mod 2 = 0 Then
                    cellBackColor = _cellBackColor
                Else
                    cellBackColor = _cellBackColorAlt
                End If
                If _currencyManager Is Nothing Then
                    ' A cell counts as a print title cell if its row is among the first
                    ' _printTitleRows data rows or its column is among the first
                    ' _printTitleColumns data columns. Under alternate shading this only switches
                    ' the text to _frozenForeColor.
                    If row < _firstRow + _printTitleRows OrElse col < _firstColumn + _printTitleColumns Then
                        cellForeColor = _frozenForeColor
                    Else
                        cellForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                    End If
                Else
                    cellForeColor = _columns(_columnOrder(col)).ForeColor
                End If
            ElseIf _currencyManager Is Nothing Then
                ' For print title cells, _frozenBackColor and _frozenForeColor override the cell
                ' format only once changed from their defaults; left at the default, the cell's
                ' own format colors show. Example: with _firstRow = 1 and _printTitleRows = 2,
                ' rows 1 and 2 are title rows.
                If row < _firstRow + _printTitleRows OrElse col < _firstColumn + _printTitleColumns Then
                    If _frozenBackColor = _defaultFrozenBackColor Then
                        cellBackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                    Else
                        cellBackColor = _frozenBackColor
                    End If
                    If _frozenForeColor = _defaultFrozenForeColor Then
                        cellForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                    Else
                        cellForeColor = _frozenForeColor
                    End If
                Else
                    cellBackColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).BackColor
                    cellForeColor = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor
                End If
            Else
                cellBackColor = _columns(_columnOrder(col)).BackColor
                cellForeColor = _columns(_columnOrder(col)).ForeColor
            End If
            ' The text source is chosen in order. A column flagged IsSelected reads through
            ' GetCellValue. Virtual mode asks CellValueNeeded handlers for the value. Otherwise
            ' the stored Caption is used.
            If _columns(_columnOrder(col)).IsSelected Then
                cellText = GetCellValue(row, col)
            ElseIf IsVirtualMode Then
                valueArgs = New CellValueEventArgs(row, col)
                RaiseEvent CellValueNeeded(Me, valueArgs)
                cellText = valueArgs.Value
            Else
                cellText = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
            End If
            ' Alignment, picture alignment, format string, wrapping, image and cell kind all come
            ' from one place. That is the cell's format entry, found through its FormatIndex, when
            ' _currencyManager is Nothing, or else the column. In the column case, the column's
            ' Indent again serves as the image index.
            If _currencyManager Is Nothing Then
                textAlign = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).TextAlign
                picAlign = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).PictureAlign
                formatString = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Format
                wordWrapOn = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).WordWrap
                imageIndex = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).ImageIndex
                cellKind = _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Kind
            Else
                textAlign = _columns(_columnOrder(col)).TextAlign
                picAlign = _columns(_columnOrder(col)).PictureAlign
                formatString = _columns(_columnOrder(col)).Format
                wordWrapOn = _columns(_columnOrder(col)).WordWrap
                imageIndex = _columns(_columnOrder(col)).Indent
                cellKind = _columns(_columnOrder(col)).Kind
            End If
        End If

        ' The background fill is clipped to _cellClip. The whole _headerBounds rectangle is filled
        ' with the chosen back color before any text, image or border is drawn over it.
        g.SetClip(_cellClip)
        g.FillRectangle(New SolidBrush(cellBackColor), _headerBounds)

        ' With no format string, only Calendar cells whose value passes IsDate are rewritten.
        ' Every other value is painted as it stands.
        If String.IsNullOrEmpty(formatString) Then
            If cellKind = CellType.Calendar AndAlso IsDate(cellText) Then
                ' The column's DateStyle picks date only, time only, or date and time, and
                ' _defaultDateFormat picks the order of the date parts. A backslash goes before
                ' the separator so that Format treats it as a literal character. With "/" and YMD
                ' the pattern is yyyy\/MM\/dd, which keeps "/" rather than the culture's
                ' separator. Any DateFormat other than YMD and MDY falls back to day-month-year.
                Select Case _columns(_columnOrder(col)).DateStyle
                    Case DateStyle.flexDate
                        Select Case _defaultDateFormat
                            Case RenteTia.DateFormat.YMD
                                cellText = Format(CDate(cellText), "yyyy\" & _dateSeparatorText & "MM\" & _dateSeparatorText & "dd")
                            Case RenteTia.DateFormat.MDY
                                cellText = Format(CDate(cellText), "MM\" & _dateSeparatorText & "dd\" & _dateSeparatorText & "yyyy")
                            Case Else
                                cellText = Format(CDate(cellText), "dd\" & _dateSeparatorText & "MM\" & _dateSeparatorText & "yyyy")
                        End Select
                    ' Time only uses a fixed 24-hour pattern. Any DateStyle other than flexDate
                    ' and flexTime gets the date followed by that same time pattern.
                    Case DateStyle.flexTime
                        cellText = Format(CDate(cellText), "HH:mm:ss")
                    Case Else
                        Select Case _defaultDateFormat
                            Case RenteTia.DateFormat.YMD
                                cellText = Format(CDate(cellText), "yyyy\" & _dateSeparatorText & "MM\" & _dateSeparatorText & "dd HH:mm:ss")
                            Case RenteTia.DateFormat.MDY
                                cellText = Format(CDate(cellText), "MM\" & _dateSeparatorText & "dd\" & _dateSeparatorText & "yyyy HH:mm:ss")
                            Case Else
                                cellText = Format(CDate(cellText), "dd\" & _dateSeparatorText & "MM\" & _dateSeparatorText & "yyyy HH:mm:ss")
                        End Select
                End Select
            End If
        Else
            ' A format string is tried as a number first: the value is turned to text and parsed
            ' as a Double with _formatProvider, allowing thousands separators, signs and
            ' exponents. Only a value that fails that parse is tried as a date, so text that reads
            ' as both is formatted as a number. Values that are neither keep their text. Example:
            ' "1234.5" with "0.00" becomes "1234.50" under a provider that uses "." for decimals.
            Dim dbNum As Double
            If Double.TryParse(Convert.ToString(cellText, _formatProvider), Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, _formatProvider, dbNum) Then
                cellText = dbNum.ToString(formatString, _formatProvider)
            ElseIf IsDate(cellText) Then
                Dim daDate As DateTime = DateTime.Parse(CStr(cellText), _formatProvider)
                cellText = daDate.ToString(formatString, _formatProvider)
            End If
        End If

        ' The event args carry the text after formatting, so a CellPainting handler sees what
        ' would be printed. The event is raised only while _ownerDrawEnabled is set. A handler
        ' that sets Handled skips the checkbox, image and text, but every border after that block
        ' is still drawn.
        paintArgs = New CellPaintingEventArgs(row, col, g, _headerBounds, cellText)

        If _ownerDrawEnabled Then
            RaiseEvent CellPainting(Me, paintArgs)
        End If

        If Not paintArgs.Handled Then
            ' Checkbox cells draw an icon instead of text. The value counts as checked when its
            ' text is "True" in any letter case or exactly "1". Anything else, including Nothing,
            ' draws the unchecked icon.
            If cellKind = CellType.CheckBox AndAlso row >= _firstRow AndAlso col >= _firstColumn Then
                ' The icon is centered in the cell minus the grid line, then moved one unit right
                ' and down. Example: width 20, _gridLineWidth 1, _checkBoxSize 13 and zoomFactor 1
                ' give Left + (20 - 1 - 13) / 2 + 1 = Left + 4.
                posX = _headerBounds.Left + (_headerBounds.Width - _gridLineWidth - _checkBoxSize * zoomFactor) / 2 + 1
                posY = _headerBounds.Top + (_headerBounds.Height - _gridLineWidth - _checkBoxSize * zoomFactor) / 2 + 1

                ' Black-and-white mode passes the icon bitmap through ConvertToGrayscale. The
                ' icons are loaded as resources of this control's type each time a checkbox cell
                ' is painted.
                If _blackAndWhite Then
                    If Not cellText Is Nothing AndAlso (String.Equals(cellText.ToString, "True", StringComparison.OrdinalIgnoreCase) OrElse cellText.ToString = "1") Then
                        g.DrawImage(ConvertToGrayscale(New Bitmap(Me.GetType, "Check.ico")), New RectangleF(posX, posY, _checkBoxSize * zoomFactor, _checkBoxSize * zoomFactor))
                    Else
                        g.DrawImage(ConvertToGrayscale(New Bitmap(Me.GetType, "UnCheck.ico")), New RectangleF(posX, posY, _checkBoxSize * zoomFactor, _checkBoxSize * zoomFactor))
                    End If
                Else
                    If Not cellText Is Nothing AndAlso (String.Equals(cellText.ToString, "True", StringComparison.OrdinalIgnoreCase) OrElse cellText.ToString = "1") Then
                        g.DrawImage(New Bitmap(Me.GetType, "Check.ico"), New RectangleF(posX, posY, _checkBoxSize * zoomFactor, _checkBoxSize * zoomFactor))
                    Else
                        g.DrawImage(New Bitmap(Me.GetType, "UnCheck.ico"), New RectangleF(posX, posY, _checkBoxSize * zoomFactor, _checkBoxSize * zoomFactor))
                    End If
                End If

            Else
                _textBounds = RectangleF.FromLTRB(_headerBounds.Left + _cellMargin * zoomFactor, _headerBounds.Top + _cellMargin * zoomFactor, _headerBounds.Right - _gridLineWidth - _cellMargin * zoomFactor, _headerBounds.Bottom - _gridLineWidth - _cellMargin * zoomFactor)

                ' An image is drawn only when an image list exists and the index lies from 0 to
                ' Images.Count - 1, so a negative index means no image. It is drawn before the
                ' text, so text paints over it.
                If Not _imageList Is Nothing AndAlso imageIndex >= 0 AndAlso imageIndex < _imageList.Images.Count Then
                    DrawCellImage(g, row, col, _headerBounds, imageIndex, picAlign, zoomFactor)
                End If

                ' Text is drawn only when there is some and the text clip has a positive width and
                ' height. Otherwise no font is created and nothing is drawn.
                If Not cellText Is Nothing AndAlso cellText.ToString.Length > 0 AndAlso _textClip.Width > 0 AndAlso _textClip.Height > 0 Then
                    ' The font is rebuilt at print scale, using the source font's name and style
                    ' with SizeInPoints multiplied by zoomFactor. The source is the cell format
                    ' when _currencyManager is Nothing and the column otherwise. This font and the
                    ' StringFormat are disposed after drawing.
                    cellFont = CType(IIf(_currencyManager Is Nothing, New Font(_cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Name, _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.SizeInPoints * zoomFactor, _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).CellFont.Style), New Font(_columns(_columnOrder(col)).CellFont.Name, _columns(_columnOrder(col)).CellFont.SizeInPoints * zoomFactor, _columns(_columnOrder(col)).CellFont.Style)), Font)
                    textFormat = New StringFormat
                    ' With wrapping on, the text is measured at the inset width with unlimited
                    ' height. For center and bottom alignments, _textBounds is then cut to the
                    ' measured height and placed inside the inset box. Top alignments keep the
                    ' full box, and LeftTop keeps the StringFormat defaults.
                    If wordWrapOn Then
                        Select Case textAlign
                            Case TextAlignment.LeftCenter
                                textFormat.LineAlignment = StringAlignment.Center
                                textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(_textBounds.Width, Single.MaxValue), textFormat)
                                ' Centered text is placed at the midpoint of the box. With Top 10,
                                ' Height 30 and a measured height of 18, Y becomes 10 + (30 - 18)
                                ' / 2 = 16 and the height becomes 18. Text taller than the box
                                ' gets a negative offset and spreads above and below, and the text
                                ' clip trims it.
                                _textBounds.Y = _textBounds.Top + (_textBounds.Height - textSize.Height) / 2
                                _textBounds.Height = textSize.Height
                            Case TextAlignment.CenterCenter
                                textFormat.Alignment = StringAlignment.Center
                                textFormat.LineAlignment = StringAlignment.Center
                                textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(_textBounds.Width, Single.MaxValue), textFormat)
                                _textBounds.Y = _textBounds.Top + (_textBounds.Height - textSize.Height) / 2
                                _textBounds.Height = textSize.Height
                            Case TextAlignment.RightCenter
                                textFormat.Alignment = StringAlignment.Far
                                textFormat.LineAlignment = StringAlignment.Center
                                textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(_textBounds.Width, Single.MaxValue), textFormat)
                                _textBounds.Y = _textBounds.Top + (_textBounds.Height - textSize.Height) / 2
                                _textBounds.Height = textSize.Height
                            Case TextAlignment.LeftTop
                            Case TextAlignment.CenterTop
                                textFormat.Alignment = StringAlignment.Center
                            Case TextAlignment.RightTop
                                textFormat.Alignment = StringAlignment.Far
                            Case TextAlignment.LeftBottom
                                textFormat.LineAlignment = StringAlignment.Far
                                textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(_textBounds.Width, Single.MaxValue), textFormat)
                                ' Bottom alignment puts the text's measured bottom on the box's
                                ' bottom. With Top 10, Height 30 and text 18 high, Y becomes 40 -
                                ' 18 = 22.
                                _textBounds.Y = _textBounds.Bottom - textSize.Height
                                _textBounds.Height = textSize.Height
                            Case TextAlignment.CenterBottom
                                textFormat.Alignment = StringAlignment.Center
                                textFormat.LineAlignment = StringAlignment.Far
                                textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(_textBounds.Width, Single.MaxValue), textFormat)
                                _textBounds.Y = _textBounds.Bottom - textSize.Height
                                _textBounds.Height = textSize.Height
                            Case TextAlignment.RightBottom
                                textFormat.Alignment = StringAlignment.Far
                                textFormat.LineAlignment = StringAlignment.Far
                                textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(_textBounds.Width, Single.MaxValue), textFormat)
                                _textBounds.Y = _textBounds.Bottom - textSize.Height
                                _textBounds.Height = textSize.Height
                        End Select

                        ' Text is clipped to _textClip instead of the cell clip. The cell clip is
                        ' set again before the borders are drawn.
                        g.SetClip(_textClip)
                        g.DrawString(cellText.ToString, cellFont, New SolidBrush(cellForeColor), _textBounds, textFormat)
                    Else
                        ' With no wrapping and _ellipsis set, the text stays on one line inside
                        ' the inset box. Overflow is cut at a character and an ellipsis is added.
                        If _ellipsis Then
                            Select Case textAlign
                                Case TextAlignment.LeftTop
                                Case TextAlignment.LeftCenter
                                    textFormat.LineAlignment = StringAlignment.Center
                                Case TextAlignment.LeftBottom
                                    textFormat.LineAlignment = StringAlignment.Far
                                Case TextAlignment.CenterTop
                                    textFormat.Alignment = StringAlignment.Center
                                Case TextAlignment.CenterCenter
                                    textFormat.Alignment = StringAlignment.Center
                                    textFormat.LineAlignment = StringAlignment.Center
                                Case TextAlignment.CenterBottom
                                    textFormat.Alignment = StringAlignment.Center
                                    textFormat.LineAlignment = StringAlignment.Far
                                Case TextAlignment.RightTop
                                    textFormat.Alignment = StringAlignment.Far
                                Case TextAlignment.RightCenter
                                    textFormat.Alignment = StringAlignment.Far
                                    textFormat.LineAlignment = StringAlignment.Center
                                Case TextAlignment.RightBottom
                                    textFormat.Alignment = StringAlignment.Far
                                    textFormat.LineAlignment = StringAlignment.Far
                            End Select

                            textFormat.FormatFlags = StringFormatFlags.NoWrap
                            textFormat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            ' With neither wrapping nor ellipsis, text stays on one line and is
                            ' never trimmed. For centered and right-aligned text the box is
                            ' widened to the measured width, so overflow spills out on both sides
                            ' or to the left and is cut only by _textClip. Left alignments keep
                            ' the box, so their overflow runs off to the right.
                            Select Case textAlign
                                Case TextAlignment.LeftTop
                                    textFormat.Trimming = StringTrimming.None
                                    textFormat.FormatFlags = StringFormatFlags.NoWrap
                                Case TextAlignment.LeftCenter
                                    textFormat.LineAlignment = StringAlignment.Center
                                    textFormat.Trimming = StringTrimming.None
                                    textFormat.FormatFlags = StringFormatFlags.NoWrap
                                Case TextAlignment.LeftBottom
                                    textFormat.LineAlignment = StringAlignment.Far
                                    textFormat.Trimming = StringTrimming.None
                                    textFormat.FormatFlags = StringFormatFlags.NoWrap
                                Case TextAlignment.CenterTop
                                    textFormat.Alignment = StringAlignment.Center
                                    textFormat.Trimming = StringTrimming.None
                                    textFormat.FormatFlags = StringFormatFlags.NoWrap
                                    textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(Single.MaxValue, Single.MaxValue), textFormat)
                                    ' Centering widens the box evenly around its old center. With
                                    ' X 5, Width 40 and text 60 wide, X becomes 5 + (40 - 60) / 2
                                    ' = -5 and Width becomes 60.
                                    _textBounds.X = _textBounds.Left + (_textBounds.Width - textSize.Width) / 2
                                    _textBounds.Width = textSize.Width
                                Case TextAlignment.CenterCenter
                                    textFormat.Alignment = StringAlignment.Center
                                    textFormat.LineAlignment = StringAlignment.Center
                                    textFormat.Trimming = StringTrimming.None
                                    textFormat.FormatFlags = StringFormatFlags.NoWrap
                                    textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(Single.MaxValue, Single.MaxValue), textFormat)
                                    _textBounds.X = _textBounds.Left + (_textBounds.Width - textSize.Width) / 2
                                    _textBounds.Width = textSize.Width
                                Case TextAlignment.CenterBottom
                                    textFormat.Alignment = StringAlignment.Center
                                    textFormat.LineAlignment = StringAlignment.Far
                                    textFormat.Trimming = StringTrimming.None
                                    textFormat.FormatFlags = StringFormatFlags.NoWrap
                                    textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(Single.MaxValue, Single.MaxValue), textFormat)
                                    _textBounds.X = _textBounds.Left + (_textBounds.Width - textSize.Width) / 2
                                    _textBounds.Width = textSize.Width
                                Case TextAlignment.RightTop
                                    textFormat.Alignment = StringAlignment.Far
                                    textFormat.Trimming = StringTrimming.None
                                    textFormat.FormatFlags = StringFormatFlags.NoWrap
                                    textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(Single.MaxValue, Single.MaxValue), textFormat)
                                    ' Right alignment keeps the right edge fixed. With a right
                                    ' edge of 45 and text 60 wide, X becomes 45 - 60 = -15 and
                                    ' Width becomes 60.
                                    _textBounds.X = _textBounds.Right - textSize.Width
                                    _textBounds.Width = textSize.Width
                                Case TextAlignment.RightCenter
                                    textFormat.Alignment = StringAlignment.Far
                                    textFormat.LineAlignment = StringAlignment.Center
                                    textFormat.Trimming = StringTrimming.None
                                    textFormat.FormatFlags = StringFormatFlags.NoWrap
                                    textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(Single.MaxValue, Single.MaxValue), textFormat)
                                    _textBounds.X = _textBounds.Right - textSize.Width
                                    _textBounds.Width = textSize.Width
                                Case TextAlignment.RightBottom
                                    textFormat.Alignment = StringAlignment.Far
                                    textFormat.LineAlignment = StringAlignment.Far
                                    textFormat.Trimming = StringTrimming.None
                                    textFormat.FormatFlags = StringFormatFlags.NoWrap
                                    textSize = g.MeasureString(CStr(cellText), cellFont, New SizeF(Single.MaxValue, Single.MaxValue), textFormat)
                                    _textBounds.X = _textBounds.Right - textSize.Width
                                    _textBounds.Width = textSize.Width
                            End Select
                        End If

                        g.SetClip(_textClip)
                        g.DrawString(cellText.ToString, cellFont, New SolidBrush(cellForeColor), _textBounds, textFormat)
                    End If

                    cellFont.Dispose()
                    textFormat.Dispose()
                End If
            End If
        End If

        ' The cell clip is set again because the text branch may have narrowed it to _textClip,
        ' and every border below is drawn under the cell clip.
        g.SetClip(_cellClip)
        ' Thick lines use four times the zoom factor, held between 2 and 4. Zoom 0.4 gives 2, zoom
        ' 0.75 gives 3 and zoom 1.5 gives 4.
        If 4 * zoomFactor <= 2 Then
            thickWidth = 2
        ElseIf 4 * zoomFactor >= 4 Then
            thickWidth = 4
        Else
            thickWidth = 4 * zoomFactor
        End If

        ' A MergeIndex of -1 marks a cell in no merged range. Such a cell draws its bottom and
        ' right borders along its own edges. Merged cells take the Else branch, which draws along
        ' the edges of the whole merged range.
        If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1 Then
            ' With area 2 or 3, the next visible row is searched only inside the page's row range.
            ' Reaching the first row after the print title rows jumps to the page's Top, so the
            ' last title row borders the page's first body row. Example: _firstRow 1,
            ' _printTitleRows 2, page rows 20 to 40. From row 2 the search starts at 3, jumps to
            ' 20 and stops at the first unhidden row from there.
            If area = 3 OrElse area = 2 Then
                For nextRow = row + 1 To _pageBounds(pageIndex).Bottom
                    If nextRow = _firstRow + _printTitleRows Then
                        nextRow = _pageBounds(pageIndex).Top
                        If nextRow > _pageBounds(pageIndex).Bottom Then Exit For
                    End If
                    ' Hidden rows are skipped, so the border is shared with the next row that is
                    ' actually printed, not simply the next index.
                    If Not _rows(_rowOrder(nextRow)).IsHidden Then Exit For
                Next nextRow
                ' If the loop runs out without finding an unhidden row, its counter ends one past
                ' the limit. This test turns that into -1, meaning no row below on this page.
                If nextRow > _pageBounds(pageIndex).Bottom Then nextRow = -1
            Else
                ' Outside area 2 and 3 the search covers the whole grid. The last row is left out
                ' while HasNewRow is set, and finding no unhidden row again gives -1.
                For nextRow = row + 1 To CInt(IIf(HasNewRow, _rowCount - 2, _rowCount - 1))
                    If Not _rows(_rowOrder(nextRow)).IsHidden Then Exit For
                Next nextRow
                If nextRow >= IIf(HasNewRow, _rowCount - 1, _rowCount) Then nextRow = -1
            End If
            ' Columns follow the same rules as rows. Area 1 or 3 keeps the search inside the
            ' page's column range, jumping from the first column after the print title columns to
            ' the page's Left.
            If area = 3 OrElse area = 1 Then
                For nextCol = col + 1 To _pageBounds(pageIndex).Right
                    If nextCol = _firstColumn + _printTitleColumns Then
                        nextCol = _pageBounds(pageIndex).Left
                        If nextCol > _pageBounds(pageIndex).Right Then Exit For
                    End If
                    If Not _columns(_columnOrder(nextCol)).IsHidden Then Exit For
                Next nextCol
                If nextCol > _pageBounds(pageIndex).Right Then nextCol = -1
            Else
                For nextCol = col + 1 To _columnCount - 1
                    If Not _columns(_columnOrder(nextCol)).IsHidden Then Exit For
                Next nextCol
                If nextCol >= _columnCount Then nextCol = -1
            End If

            ' The bottom border comes from this cell's RightStyle and RightColor when set, and
            ' otherwise from the next visible row's BottomStyle and BottomColor. With neither, a
            ' horizontal grid line is drawn if grid line printing is on. In black-and-white mode
            ' the line stays black.
            bottomStyle = LineStyle.None
            bottomLineColor = Color.Black
            bottomLineSize = 0
            If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).RightStyle <> LineStyle.None Then
                bottomStyle = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).RightStyle
                If Not _blackAndWhite Then bottomLineColor = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).RightColor
            ElseIf nextRow <> -1 AndAlso CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).BottomStyle <> LineStyle.None Then
                bottomStyle = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).BottomStyle
                If Not _blackAndWhite Then bottomLineColor = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).BottomColor
            End If

            ' bottomLineSize keeps half the drawn line width: 1 for Thin and Dot, thickWidth / 2
            ' for Thick. The vertical grid line below uses it to stop short of a styled bottom
            ' line instead of crossing it. Dotted lines are drawn one unit inside the edge.
            Select Case bottomStyle
                Case LineStyle.Thin
                    bottomLineSize = 1
                    g.DrawLine(New Pen(bottomLineColor, 2), _headerBounds.Left, _headerBounds.Bottom, _headerBounds.Right, _headerBounds.Bottom)
                Case LineStyle.Thick
                    bottomLineSize = thickWidth / 2
                    g.DrawLine(New Pen(bottomLineColor, thickWidth), _headerBounds.Left, _headerBounds.Bottom, _headerBounds.Right, _headerBounds.Bottom)
                Case LineStyle.Dot
                    bottomLineSize = 1
                    DrawDashedLine(g, _headerBounds.Left, _headerBounds.Bottom - 1, _headerBounds.Right, _headerBounds.Bottom - 1, bottomLineColor)
                Case LineStyle.None
                    If _printGridLines Then
                        If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then g.DrawLine(New Pen(gridPenColor, 2), _headerBounds.Left, _headerBounds.Bottom, _headerBounds.Right, _headerBounds.Bottom)
                    End If
            End Select

            ' The right border follows the same pattern. It uses this cell's LeftStyle and
            ' LeftColor first, then the next visible column's TopStyle and TopColor. Failing both,
            ' it draws a vertical grid line shortened by bottomLineSize.
            rightStyle = LineStyle.None
            rightLineColor = Color.Black
            If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).LeftStyle <> LineStyle.None Then
                rightStyle = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).LeftStyle
                If Not _blackAndWhite Then rightLineColor = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).LeftColor
            ElseIf nextCol <> -1 AndAlso CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle <> LineStyle.None Then
                rightStyle = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle
                If Not _blackAndWhite Then rightLineColor = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopColor
            End If

            Select Case rightStyle
                Case LineStyle.Thin
                    g.DrawLine(New Pen(rightLineColor, 2), _headerBounds.Right, _headerBounds.Top, _headerBounds.Right, _headerBounds.Bottom)
                Case LineStyle.Thick
                    g.DrawLine(New Pen(rightLineColor, thickWidth), _headerBounds.Right, _headerBounds.Top, _headerBounds.Right, _headerBounds.Bottom)
                Case LineStyle.Dot
                    DrawDashedLine(g, _headerBounds.Right - 1, _headerBounds.Top, _headerBounds.Right - 1, _headerBounds.Bottom, rightLineColor)
                Case LineStyle.None
                    If _printGridLines Then
                        If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then g.DrawLine(New Pen(gridPenColor, 2), _headerBounds.Right, _headerBounds.Top, _headerBounds.Right, _headerBounds.Bottom - bottomLineSize)
                    End If
            End Select

            ' When cells exist both below and to the right, the corner where their borders meet is
            ' filled with a small rectangle. Its height comes from the diagonal cell's
            ' BottomStyle, else from the right cell's RightStyle. Its width comes from the
            ' diagonal cell's TopStyle, else from the lower cell's LeftStyle. Thick gives
            ' thickWidth / 2 and other styles give 1. The fill is drawn only when both sizes are
            ' nonzero, so two thick borders with thickWidth 4 give a 2 by 2 square ending at the
            ' bottom right corner.
            If nextRow <> -1 AndAlso nextCol <> -1 Then
                posX = 0
                posY = 0
                If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).BottomStyle <> LineStyle.None Then
                    If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).BottomStyle = LineStyle.Thick Then
                        posY = thickWidth / 2
                    Else
                        posY = 1
                    End If
                ElseIf CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).RightStyle <> LineStyle.None Then
                    If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(nextCol)).BorderIndex).RightStyle = LineStyle.Thick Then
                        posY = thickWidth / 2
                    Else
                        posY = 1
                    End If
                End If

                edgeColor = Color.Black
                If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle <> LineStyle.None Then
                    If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle = LineStyle.Thick Then
                        posX = thickWidth / 2
                    Else
                        posX = 1
                    End If
                    ' The corner color comes from TopColor or LeftColor, whichever border supplied
                    ' the width. It stays black in black-and-white mode.
                    If Not _blackAndWhite Then edgeColor = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopColor
                ElseIf CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).LeftStyle <> LineStyle.None Then
                    If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).LeftStyle = LineStyle.Thick Then
                        posX = thickWidth / 2
                    Else
                        posX = 1
                    End If
                    If Not _blackAndWhite Then edgeColor = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(col)).BorderIndex).LeftColor
                End If
                If posX > 0 AndAlso posY > 0 Then g.FillRectangle(New SolidBrush(edgeColor), New RectangleF(_headerBounds.Right - posX, _headerBounds.Bottom - posY, posX, posY))
            End If
        Else
            ' For a merged cell, the neighbor search starts just past the range's EndRow and
            ' EndColumn. The same page and title rules apply as for single cells.
            If area = 3 OrElse area = 2 Then
                For nextRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow + 1 To _pageBounds(pageIndex).Bottom
                    If nextRow = _firstRow + _printTitleRows Then
                        nextRow = _pageBounds(pageIndex).Top
                        If nextRow > _pageBounds(pageIndex).Bottom Then Exit For
                    End If
                    If Not _rows(_rowOrder(nextRow)).IsHidden Then Exit For
                Next nextRow
                If nextRow > _pageBounds(pageIndex).Bottom Then nextRow = -1
            Else
                For nextRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow + 1 To CInt(IIf(HasNewRow, _rowCount - 2, _rowCount - 1))
                    If Not _rows(_rowOrder(nextRow)).IsHidden Then Exit For
                Next nextRow
                If nextRow >= IIf(HasNewRow, _rowCount - 1, _rowCount) Then nextRow = -1
            End If
            If area = 3 OrElse area = 1 Then
                For nextCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn + 1 To _pageBounds(pageIndex).Right
                    If nextCol = _firstColumn + _printTitleColumns Then
                        nextCol = _pageBounds(pageIndex).Left
                        If nextCol > _pageBounds(pageIndex).Right Then Exit For
                    End If
                    If Not _columns(_columnOrder(nextCol)).IsHidden Then Exit For
                Next nextCol
                If nextCol > _pageBounds(pageIndex).Right Then nextCol = -1
            Else
                For nextCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn + 1 To _columnCount - 1
                    If Not _columns(_columnOrder(nextCol)).IsHidden Then Exit For
                Next nextCol
                If nextCol >= _columnCount Then nextCol = -1
            End If

            ' With a row below, the merged bottom edge is drawn as one segment per visible column
            ' of the range. Each segment is that column's Height times zoomFactor wide, and posX
            ' walks across them. In area 1 or 3, columns past the page's Right are left out.
            ' Hidden columns and columns with Height 0 add no segment.
            If nextRow <> -1 Then
                posX = _headerBounds.Left
                prevCol = -1
                lastCol = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                If area = 3 OrElse area = 1 Then
                    If lastCol > _pageBounds(pageIndex).Right Then lastCol = _pageBounds(pageIndex).Right
                End If
                For colIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To lastCol
                    If Not _columns(_columnOrder(colIndex)).IsHidden AndAlso _columns(_columnOrder(colIndex)).Height <> 0 Then
                        colGap = 0
                        ' From the second segment on, colGap stretches the segment left by half
                        ' the width of the vertical border in the row below, between this column
                        ' and the previous one. This makes adjacent segments meet. Example: a
                        ' thick border with thickWidth 4 starts the segment 2 units further left.
                        If prevCol >= 0 Then
                            If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(colIndex)).BorderIndex).TopStyle <> LineStyle.None Then
                                If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(colIndex)).BorderIndex).TopStyle = LineStyle.Thick Then
                                    colGap = thickWidth / 2
                                Else
                                    colGap = 1
                                End If
                            ElseIf CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(prevCol)).BorderIndex).LeftStyle <> LineStyle.None Then
                                If CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(prevCol)).BorderIndex).LeftStyle = LineStyle.Thick Then
                                    colGap = thickWidth / 2
                                Else
                                    colGap = 1
                                End If
                            End If
                        End If
                        prevCol = colIndex

                        bottomStyle = LineStyle.None
                        bottomLineColor = Color.Black
                        bottomLineSize = 0

                        ' The merged range's last unhidden row is found by walking up from EndRow.
                        ' Its border styles are read before those of the row below.
                        For rowIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow Step -1
                            If Not _rows(_rowOrder(rowIndex)).IsHidden Then Exit For
                        Next rowIndex

                        ' For each column, the segment takes its style from the last visible row's
                        ' RightStyle first and the next row's BottomStyle second. This is the same
                        ' order as for single cells.
                        If CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).RightStyle <> LineStyle.None Then
                            bottomStyle = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).RightStyle
                            If Not _blackAndWhite Then bottomLineColor = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).RightColor
                        ElseIf CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(colIndex)).BorderIndex).BottomStyle <> LineStyle.None Then
                            bottomStyle = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(colIndex)).BorderIndex).BottomStyle
                            If Not _blackAndWhite Then bottomLineColor = CellStyles(_rows(_rowOrder(nextRow)).CellDetails(_columnOrder(colIndex)).BorderIndex).BottomColor
                        End If

                        Select Case bottomStyle
                            Case LineStyle.Thin
                                bottomLineSize = 1
                                ' A styled segment spans from posX - colGap to posX plus the
                                ' column's Height times zoomFactor. A grid line segment starts at
                                ' posX without the gap.
                                g.DrawLine(New Pen(bottomLineColor, 2), posX - colGap, _headerBounds.Bottom, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Bottom)
                            Case LineStyle.Thick
                                bottomLineSize = thickWidth / 2
                                g.DrawLine(New Pen(bottomLineColor, thickWidth), posX - colGap, _headerBounds.Bottom, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Bottom)
                            Case LineStyle.Dot
                                bottomLineSize = 1
                                DrawDashedLine(g, posX - colGap, _headerBounds.Bottom - 1, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Bottom - 1, bottomLineColor)
                            Case LineStyle.None
                                If _printGridLines Then
                                    If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then g.DrawLine(New Pen(gridPenColor, 2), posX, _headerBounds.Bottom, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Bottom)
                                End If
                        End Select
                        posX += _columns(_columnOrder(colIndex)).Height * zoomFactor
                    End If
                Next colIndex
            Else
                ' With no row below, only the merged cells' own RightStyle decides each bottom
                ' segment, and otherwise a grid line is drawn. This pass does not limit the
                ' columns to the page's Right.
                For rowIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow Step -1
                    If Not _rows(_rowOrder(rowIndex)).IsHidden Then Exit For
                Next rowIndex
                posX = _headerBounds.Left
                For colIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                    If Not _columns(_columnOrder(colIndex)).IsHidden And Not (_columns(_columnOrder(colIndex)).Height = 0) Then
                        If CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).RightStyle <> LineStyle.None Then
                            If _blackAndWhite Then
                                bottomLineColor = Color.Black
                            Else
                                bottomLineColor = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).RightColor
                            End If
                            Select Case CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).RightStyle
                                Case LineStyle.Thin
                                    bottomLineSize = 1
                                    g.DrawLine(New Pen(bottomLineColor, 2), posX, _headerBounds.Bottom, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Bottom)
                                Case LineStyle.Thick
                                    bottomLineSize = thickWidth / 2
                                    g.DrawLine(New Pen(bottomLineColor, thickWidth), posX, _headerBounds.Bottom, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Bottom)
                                Case LineStyle.Dot
                                    bottomLineSize = 1
                                    DrawDashedLine(g, posX, _headerBounds.Bottom - 1, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Bottom - 1, bottomLineColor)
                            End Select
                        Else
                            If _printGridLines Then
                                If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then g.DrawLine(New Pen(gridPenColor, 2), posX, _headerBounds.Bottom, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Bottom)
                            End If
                        End If
                        posX += _columns(_columnOrder(colIndex)).Height * zoomFactor
                    End If
                Next colIndex
            End If

            ' The merged right edge mirrors the bottom edge. It is drawn as one segment per
            ' visible row of the range, each as tall as that row's Width times zoomFactor. In area
            ' 2 or 3, rows past the page's Bottom are left out. rowGap stretches each later
            ' segment upward by half the horizontal border between it and the previous row.
            If nextCol <> -1 Then
                posY = _headerBounds.Top
                prevRow = -1
                lastRow = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                If area = 3 OrElse area = 2 Then
                    If lastRow > _pageBounds(pageIndex).Bottom Then lastRow = _pageBounds(pageIndex).Bottom
                End If
                For rowIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To lastRow
                    If Not _rows(_rowOrder(rowIndex)).IsHidden AndAlso _rows(_rowOrder(rowIndex)).Width <> 0 Then
                        rowGap = 0
                        If prevRow >= 0 Then
                            If CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(nextCol)).BorderIndex).BottomStyle <> LineStyle.None Then
                                If CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(nextCol)).BorderIndex).BottomStyle = LineStyle.Thick Then
                                    rowGap = thickWidth / 2
                                Else
                                    rowGap = 1
                                End If
                            ElseIf CellStyles(_rows(_rowOrder(prevRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).RightStyle <> LineStyle.None Then
                                If CellStyles(_rows(_rowOrder(prevRow)).CellDetails(_columnOrder(nextCol)).BorderIndex).RightStyle = LineStyle.Thick Then
                                    rowGap = thickWidth / 2
                                Else
                                    rowGap = 1
                                End If
                            End If
                        End If
                        prevRow = rowIndex

                        rightStyle = LineStyle.None
                        rightLineColor = Color.Black

                        ' The merged range's last unhidden column is found by walking left from
                        ' EndColumn. Its styles are read before those of the next column.
                        For colIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn Step -1
                            If Not _columns(_columnOrder(colIndex)).IsHidden Then Exit For
                        Next colIndex

                        If CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).LeftStyle <> LineStyle.None Then
                            rightStyle = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).LeftStyle
                            If Not _blackAndWhite Then rightLineColor = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).LeftColor
                        ElseIf CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle <> LineStyle.None Then
                            rightStyle = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopStyle
                            If Not _blackAndWhite Then rightLineColor = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(nextCol)).BorderIndex).TopColor
                        End If

                        Select Case rightStyle
                            Case LineStyle.Thin
                                ' A styled segment runs from posY - rowGap down to posY plus the
                                ' row's Width times zoomFactor.
                                g.DrawLine(New Pen(rightLineColor, 2), _headerBounds.Right, posY - rowGap, _headerBounds.Right, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor)
                            Case LineStyle.Thick
                                g.DrawLine(New Pen(rightLineColor, thickWidth), _headerBounds.Right, posY - rowGap, _headerBounds.Right, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor)
                            Case LineStyle.Dot
                                DrawDashedLine(g, _headerBounds.Right - 1, posY - rowGap, _headerBounds.Right - 1, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor, rightLineColor)
                            Case LineStyle.None
                                If _printGridLines Then
                                    If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then
                                        ' Only the grid line segment on the range's EndRow is
                                        ' shortened by bottomLineSize, using the value left by the
                                        ' bottom-edge pass, so it stops at the bottom border.
                                        If rowIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow Then
                                            g.DrawLine(New Pen(gridPenColor, 2), _headerBounds.Right, posY, _headerBounds.Right, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor - bottomLineSize)
                                        Else
                                            g.DrawLine(New Pen(gridPenColor, 2), _headerBounds.Right, posY, _headerBounds.Right, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor)
                                        End If
                                    End If
                                End If
                        End Select
                        posY += _rows(_rowOrder(rowIndex)).Width * zoomFactor
                    End If
                Next rowIndex
            Else
                ' With no column to the right, only the merged cells' own LeftStyle decides each
                ' right segment, and otherwise a vertical grid line is drawn. Rows are not limited
                ' to the page here.
                For colIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn Step -1
                    If Not _columns(_columnOrder(colIndex)).IsHidden Then Exit For
                Next colIndex
                posY = _headerBounds.Top
                For rowIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                    If Not _rows(_rowOrder(rowIndex)).IsHidden And Not (_rows(_rowOrder(rowIndex)).Width = 0) Then
                        If CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).LeftStyle <> LineStyle.None Then
                            If _blackAndWhite Then
                                rightLineColor = Color.Black
                            Else
                                rightLineColor = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).LeftColor
                            End If
                            Select Case CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).LeftStyle
                                Case LineStyle.Thin
                                    g.DrawLine(New Pen(rightLineColor, 2), _headerBounds.Right, posY, _headerBounds.Right, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor)
                                Case LineStyle.Thick
                                    g.DrawLine(New Pen(rightLineColor, thickWidth), _headerBounds.Right, posY, _headerBounds.Right, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor)
                                Case LineStyle.Dot
                                    DrawDashedLine(g, _headerBounds.Right - 1, posY, _headerBounds.Right - 1, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor, rightLineColor)
                            End Select
                        Else
                            If _printGridLines Then
                                If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then g.DrawLine(New Pen(gridPenColor, 2), _headerBounds.Right, posY, _headerBounds.Right, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor)
                            End If
                        End If
                        posY += _rows(_rowOrder(rowIndex)).Width * zoomFactor
                    End If
                Next rowIndex
            End If
        End If

        ' InnerHorizontalStyle draws a diagonal from the bottom left to the top right corner in
        ' HorizontalColor. InnerVerticalStyle draws one from the top left to the bottom right in
        ' VerticalColor. Thin uses a 1-unit pen and Thick uses thickWidth / 2. The ends are pulled
        ' in from the right and bottom edges by 1 or 2 units.
        If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).InnerHorizontalStyle <> LineStyle.None Then
            If _blackAndWhite Then
                diagUpColor = Color.Black
            Else
                diagUpColor = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).HorizontalColor
            End If
            Select Case CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).InnerHorizontalStyle
                Case LineStyle.Thin
                    g.DrawLine(New Pen(diagUpColor, 1), _headerBounds.Left, _headerBounds.Bottom - 1, _headerBounds.Right - 1, _headerBounds.Top)
                Case LineStyle.Thick
                    g.DrawLine(New Pen(diagUpColor, thickWidth / 2), _headerBounds.Left, _headerBounds.Bottom - 2, _headerBounds.Right - 2, _headerBounds.Top)
                Case LineStyle.Dot
                    DrawDashedLine(g, _headerBounds.Left, _headerBounds.Bottom - 1, _headerBounds.Right - 1, _headerBounds.Top, diagUpColor)
            End Select
        End If
        If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).InnerVerticalStyle <> LineStyle.None Then
            If _blackAndWhite Then
                diagDownColor = Color.Black
            Else
                diagDownColor = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).VerticalColor
            End If
            Select Case CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).InnerVerticalStyle
                Case LineStyle.Thin
                    g.DrawLine(New Pen(diagDownColor, 1), _headerBounds.Left, _headerBounds.Top, _headerBounds.Right - 1, _headerBounds.Bottom - 1)
                Case LineStyle.Thick
                    g.DrawLine(New Pen(diagDownColor, thickWidth / 2), _headerBounds.Left - 1, _headerBounds.Top - 1, _headerBounds.Right - 2, _headerBounds.Bottom - 2)
                Case LineStyle.Dot
                    DrawDashedLine(g, _headerBounds.Left, _headerBounds.Top, _headerBounds.Right - 1, _headerBounds.Bottom - 1, diagDownColor)
            End Select
        End If

        ' With the PrintPreview flag in sides, the left edge is drawn from TopStyle and TopColor,
        ' or as a vertical grid line. For a merged cell it is drawn as one segment per visible row
        ' of the range, with styles read from the range's StartColumn. Hidden rows and rows with
        ' Width 0 are skipped.
        If (sides And BorderSides.PrintPreview) = BorderSides.PrintPreview Then
            If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1 Then
                If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).TopStyle <> LineStyle.None Then
                    If _blackAndWhite Then
                        edgeColor = Color.Black
                    Else
                        edgeColor = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).TopColor
                    End If
                    Select Case CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).TopStyle
                        Case LineStyle.Thin
                            g.DrawLine(New Pen(edgeColor, 2), _headerBounds.Left, _headerBounds.Top, _headerBounds.Left, _headerBounds.Bottom)
                        Case LineStyle.Thick
                            g.DrawLine(New Pen(edgeColor, thickWidth), _headerBounds.Left, _headerBounds.Top, _headerBounds.Left, _headerBounds.Bottom)
                        Case LineStyle.Dot
                            DrawDashedLine(g, _headerBounds.Left, _headerBounds.Top, _headerBounds.Left, _headerBounds.Bottom, edgeColor)
                    End Select
                Else
                    If _printGridLines Then
                        If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then g.DrawLine(New Pen(gridPenColor, 2), _headerBounds.Left, _headerBounds.Top, _headerBounds.Left, _headerBounds.Bottom)
                    End If
                End If
            Else
                colIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn
                posY = _headerBounds.Top
                For rowIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndRow
                    If Not _rows(_rowOrder(rowIndex)).IsHidden And Not (_rows(_rowOrder(rowIndex)).Width = 0) Then
                        If CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).TopStyle <> LineStyle.None Then
                            If _blackAndWhite Then
                                edgeColor = Color.Black
                            Else
                                edgeColor = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).TopColor
                            End If
                            Select Case CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).TopStyle
                                Case LineStyle.Thin
                                    g.DrawLine(New Pen(edgeColor, 2), _headerBounds.Left, posY, _headerBounds.Left, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor)
                                Case LineStyle.Thick
                                    g.DrawLine(New Pen(edgeColor, thickWidth), _headerBounds.Left, posY, _headerBounds.Left, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor)
                                Case LineStyle.Dot
                                    DrawDashedLine(g, _headerBounds.Left, posY, _headerBounds.Left, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor, edgeColor)
                            End Select
                        Else
                            If _printGridLines Then
                                If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Vertical Then g.DrawLine(New Pen(gridPenColor, 2), _headerBounds.Left, posY, _headerBounds.Left, posY + _rows(_rowOrder(rowIndex)).Width * zoomFactor)
                            End If
                        End If
                        posY += _rows(_rowOrder(rowIndex)).Width * zoomFactor
                    End If
                Next rowIndex
            End If
        End If

        ' With the Print flag in sides, the top edge is drawn from BottomStyle and BottomColor, or
        ' as a horizontal grid line. For a merged cell the segments run across the range's visible
        ' columns, with styles read from its StartRow. posX advances by each column's Height times
        ' zoomFactor.
        If (sides And BorderSides.Print) = BorderSides.Print Then
            If _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1 Then
                If CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).BottomStyle <> LineStyle.None Then
                    If _blackAndWhite Then
                        topLineColor = Color.Black
                    Else
                        topLineColor = CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).BottomColor
                    End If
                    Select Case CellStyles(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).BorderIndex).BottomStyle
                        Case LineStyle.Thin
                            g.DrawLine(New Pen(topLineColor, 2), _headerBounds.Left, _headerBounds.Top, _headerBounds.Right, _headerBounds.Top)
                        Case LineStyle.Thick
                            g.DrawLine(New Pen(topLineColor, thickWidth), _headerBounds.Left, _headerBounds.Top, _headerBounds.Right, _headerBounds.Top)
                        Case LineStyle.Dot
                            DrawDashedLine(g, _headerBounds.Left, _headerBounds.Top, _headerBounds.Right, _headerBounds.Top, topLineColor)
                    End Select
                Else
                    If _printGridLines Then
                        If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then g.DrawLine(New Pen(gridPenColor, 2), _headerBounds.Left, _headerBounds.Top, _headerBounds.Right, _headerBounds.Top)
                    End If
                End If
            Else
                rowIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartRow
                posX = _headerBounds.Left
                For colIndex = _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.StartColumn To _mergedRanges(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex).Range.EndColumn
                    If Not _columns(_columnOrder(colIndex)).IsHidden And Not (_columns(_columnOrder(colIndex)).Height = 0) Then
                        If CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).BottomStyle <> LineStyle.None Then
                            If _blackAndWhite Then
                                topLineColor = Color.Black
                            Else
                                topLineColor = CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).BottomColor
                            End If
                            Select Case CellStyles(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).BorderIndex).BottomStyle
                                Case LineStyle.Thin
                                    g.DrawLine(New Pen(topLineColor, 2), posX, _headerBounds.Top, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Top)
                                Case LineStyle.Thick
                                    g.DrawLine(New Pen(topLineColor, thickWidth), posX, _headerBounds.Top, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Top)
                                Case LineStyle.Dot
                                    DrawDashedLine(g, posX, _headerBounds.Top, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Top, topLineColor)
                            End Select
                        Else
                            If _printGridLines Then
                                If _gridLines = RenteTia.GridLines.Both OrElse _gridLines = RenteTia.GridLines.Horizontal Then g.DrawLine(New Pen(gridPenColor, 2), posX, _headerBounds.Top, posX + _columns(_columnOrder(colIndex)).Height * zoomFactor, _headerBounds.Top)
                            End If
                        End If
                        posX += _columns(_columnOrder(colIndex)).Height * zoomFactor
                    End If
                Next colIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Text of a fixed (header) cell: its caption, or the row number and column letter where
    ''' HeaderAutoText asks for them. The screen and the print path both paint it.
    ''' </summary>
    Private Function HeaderText(ByVal row As Integer, ByVal col As Integer) As Object
        ' The automatic texts use the literal index 0 as the header row and column, not _firstRow
        ' or _firstColumn. Cell 0,0 and every other cell keep the stored Caption.
        Select Case _headerAutoText
            Case HeaderAutoText.None
                HeaderText = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
            Case HeaderAutoText.Both
                ' With Both, column 0 shows the row number itself as an Integer, so row 3 shows 3.
                ' Row 0 shows ColumnNameFromIndex for its column.
                If col = 0 And row > 0 Then
                    HeaderText = row
                ElseIf row = 0 And col > 0 Then
                    HeaderText = ColumnNameFromIndex(col)
                Else
                    HeaderText = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                End If
            Case HeaderAutoText.RowHeader
                If col = 0 And row > 0 Then
                    HeaderText = row
                Else
                    HeaderText = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                End If
            ' Any value other than None, Both and RowHeader gives column names on row 0 only. Row
            ' numbers are left as the stored Caption.
            Case Else
                If row = 0 And col > 0 Then
                    HeaderText = ColumnNameFromIndex(col)
                Else
                    HeaderText = _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption
                End If
        End Select
    End Function

    ''' <summary>Text color of a fixed (header) cell: FixedForeColor, or the cell's own while it is the default.</summary>
    Private Function HeaderForeColor(ByVal row As Integer, ByVal col As Integer) As Color
        ' While _fixedForeColor is left at its default, header text uses the cell format's
        ' ForeColor when _currencyManager is Nothing, and the column's ForeColor otherwise. A
        ' changed _fixedForeColor overrides both.
        If _fixedForeColor = _defaultFixedForeColor Then
            Return CType(IIf(_currencyManager Is Nothing, _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).ForeColor, _columns(_columnOrder(col)).ForeColor), Color)
        Else
            Return _fixedForeColor
        End If
    End Function

#End Region

End Class
