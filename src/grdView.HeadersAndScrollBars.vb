' Paints the grid's header cells and lays out its scroll bars. Each header painter fills and
' outlines whatever rectangle is in _headerBounds, using colors chosen by the HeaderState passed
' in, so the caller must set _headerBounds before each call. UpdateScrollBars first decides which
' bars are needed from the grid's size. It then builds tables that turn a scroll bar value into a
' row or column index, sets each bar's range and step sizes, and records the scroll origin in the
' _last fields. Finally it positions the bar panels and the corner panel. When a bar that was
' showing goes away, it resets that axis's scroll origin and may redraw and raise Scroll.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles

Partial Public Class grdView
    Inherits Control

#Region "Declarations"
    Private _rowCount As Integer
    Private _columnCount As Integer
    ''' <summary>
    ''' The first scrollable row is always _firstRow + _fixedRowCount, and the first scrollable
    ''' column is _firstColumn + _fixedColumnCount. UpdateScrollBars never puts rows or columns
    ''' before these indexes into a scroll table.
    ''' </summary>
    Private _firstRow As Integer
    Private _firstColumn As Integer
    Private _fixedRowCount As Integer
    Private _fixedColumnCount As Integer
    ''' <summary>
    ''' Limits which bars UpdateScrollBars may turn on. None forces both off, Horizontal and
    ''' Vertical each allow only their own bar, and Both allows either bar or both.
    ''' </summary>
    Private _scrollBars As RenteTia.ScrollBars
    ''' <summary>
    ''' When True, UpdateScrollBars calls RedrawGrid(True) after it resets the scroll origin for a
    ''' bar that has just been turned off.
    ''' </summary>
    Private _autoRedraw As Boolean
    ''' <summary>
    ''' Recomputed on every UpdateScrollBars call. That method copies the previous value first so it
    ''' can tell when a bar goes from shown to hidden.
    ''' </summary>
    Private HorizontalScrollEnabled As Boolean
    Private VerticalScrollEnabled As Boolean
    ''' <summary>
    ''' Colors for the Automatic state: the flat style fills with _fillColor and outlines with
    ''' _borderColor, and DrawHeaderCell uses the two as the ends of its gradient.
    ''' </summary>
    Private _fillColor As Color
    Private _borderColor As Color
    ''' <summary>
    ''' Index of the row shown at the top of the scrolling area; UpdateScrollBars reads it from
    ''' _scrollRowMap at the vertical bar's current value.
    ''' </summary>
    Private _scrollTopRow As Integer
    Private _scrollLeftColumn As Integer
    ''' <summary>
    ''' The rectangle that every header painter fills and outlines; nothing in these methods changes
    ''' it.
    ''' </summary>
    Private _headerBounds As RectangleF
    ''' <summary>
    ''' Copies of the scroll origin and of the last visible row and column, taken at the end of
    ''' UpdateScrollBars once both axes are settled.
    ''' </summary>
    Private _lastScrollTopRow As Integer
    Private _lastScrollLeftColumn As Integer
    Private _lastBottomRow As Integer
    Private _lastRightColumn As Integer
    ''' <summary>
    ''' The whole area for cells and bars. ClientBounds is this rectangle minus the width or height
    ''' of any bar that is shown.
    ''' </summary>
    Private _gridBounds As Rectangle
    Private ClientBounds As Rectangle
    ''' <summary>
    ''' Placed along the right edge, at full client height, when vertical scrolling is on; hidden
    ''' and disabled otherwise.
    ''' </summary>
    Private _topPanel As Panel
    Private _verticalScrollBar As ScrollBarControl
    ''' <summary>
    ''' Placed along the bottom edge when horizontal scrolling is on; hidden and disabled otherwise.
    ''' </summary>
    Private _horizontalScrollPanel As Panel
    Private _horizontalScrollBar As ScrollBarControl
    ''' <summary>
    ''' Fills the square where the two bars meet. It is moved to (Width, Height), outside the
    ''' visible area, whenever fewer than two bars are shown.
    ''' </summary>
    Private _cornerPanel As Panel
    Private _rows() As GridRow
    Private _columns() As ColumnInfo
    ''' <summary>
    ''' Display order: position i shows _rows(_rowOrder(i)) or _columns(_columnOrder(i)), so every
    ''' hidden-flag check and size sum in UpdateScrollBars goes through this indirection.
    ''' </summary>
    Private _rowOrder() As Integer
    Private _columnOrder() As Integer
    ''' <summary>
    ''' Maps a horizontal bar value to a column index: entry k is the display index shown leftmost
    ''' when the bar's value is k. Hidden columns get no entry.
    ''' </summary>
    Private _columnMaximums() As Integer
    ''' <summary>
    ''' Maps a vertical bar value to a row index the same way; entry k is the top row when the bar's
    ''' value is k, and hidden rows get no entry.
    ''' </summary>
    Private _scrollRowMap() As Integer

    ''' <summary>
    ''' Raised by UpdateScrollBars only when a bar is turned off and the reset origin differs from
    ''' the one the old table gave for the bar's value.
    ''' </summary>
    Public Event Scroll As ScrollEventHandler

#End Region

#Region "drawing"

    ''' <summary>
    ''' Flat style: a solid fill with one-pixel lines along the bottom and right edges. The lines
    ''' are drawn at Bottom - 1 and Right - 1 so they land inside the rectangle. The Using blocks
    ''' dispose each brush and pen, and FitWidth draws its lines in white instead of _borderColor.
    ''' </summary>
    Private Sub DrawFlatHeader(ByRef g As Graphics, ByRef tTag As HeaderState)
        Select Case tTag
            Case HeaderState.Automatic
                Using br As New SolidBrush(_fillColor), pn As New Pen(_borderColor)
                    g.FillRectangle(br, _headerBounds)
                    g.DrawLine(pn, _headerBounds.Left, _headerBounds.Bottom - 1,
                               _headerBounds.Right, _headerBounds.Bottom - 1)
                    g.DrawLine(pn, _headerBounds.Right - 1, _headerBounds.Top,
                               _headerBounds.Right - 1, _headerBounds.Bottom)
                End Using
            Case HeaderState.Manual
                ' Manual and FitHeight ignore _fillColor and use fixed fills, but they keep the
                ' _borderColor outline.
                Using br As New SolidBrush(Color.FromArgb(187, 196, 209)), pn As New Pen(_borderColor)
                    g.FillRectangle(br, _headerBounds)

                    g.DrawLine(pn, _headerBounds.Right - 1, _headerBounds.Top,
                               _headerBounds.Right - 1, _headerBounds.Bottom)
                    g.DrawLine(pn, _headerBounds.Left, _headerBounds.Bottom - 1,
                               _headerBounds.Right, _headerBounds.Bottom - 1)
                End Using

            Case HeaderState.FitHeight
                Using br As New SolidBrush(Color.FromArgb(255, 213, 141)), pn As New Pen(_borderColor)
                    g.FillRectangle(br, _headerBounds)
                    g.DrawLine(pn, _headerBounds.Left, _headerBounds.Bottom - 1,
                               _headerBounds.Right, _headerBounds.Bottom - 1)
                    g.DrawLine(pn, _headerBounds.Right - 1, _headerBounds.Top,
                               _headerBounds.Right - 1, _headerBounds.Bottom)
                End Using

            Case HeaderState.FitWidth
                Using br As New SolidBrush(Color.FromArgb(157, 193, 228)), pn As New Pen(Color.White)
                    g.FillRectangle(br, _headerBounds)
                    g.DrawLine(pn, _headerBounds.Left, _headerBounds.Bottom - 1,
                               _headerBounds.Right, _headerBounds.Bottom - 1)
                    g.DrawLine(pn, _headerBounds.Right - 1, _headerBounds.Top,
                               _headerBounds.Right - 1, _headerBounds.Bottom)
                End Using
        End Select
    End Sub

    ''' <summary>
    ''' Classic raised style: white lines along the top and left edges and ControlDark lines along
    ''' the bottom and right edges, the latter one pixel inside. Automatic fills with the system
    ''' Control color, so it follows the Windows color scheme. FitWidth drops the top and left lines
    ''' and draws only white bottom and right edges.
    ''' </summary>
    Private Sub DrawClassicHeader(ByRef g As Graphics, ByRef tTag As HeaderState)

        Select Case tTag
            Case HeaderState.Automatic
                g.FillRectangle(New SolidBrush(SystemColors.Control), _headerBounds)
                g.DrawLine(New Pen(System.Drawing.Color.White), _headerBounds.Left, _headerBounds.Top,
                           _headerBounds.Right, _headerBounds.Top)
                g.DrawLine(New Pen(System.Drawing.Color.White), _headerBounds.Left, _headerBounds.Top,
                           _headerBounds.Left, _headerBounds.Bottom)
                g.DrawLine(New Pen(SystemColors.ControlDark), _headerBounds.Left, _headerBounds.Bottom - 1,
                           _headerBounds.Right, _headerBounds.Bottom - 1)
                g.DrawLine(New Pen(SystemColors.ControlDark), _headerBounds.Right - 1, _headerBounds.Top,
                           _headerBounds.Right - 1, _headerBounds.Bottom)
            Case HeaderState.Manual
                g.FillRectangle(New SolidBrush(Color.FromArgb(187, 196, 209)), _headerBounds)
                g.DrawLine(New Pen(System.Drawing.Color.White), _headerBounds.Left, _headerBounds.Top,
                           _headerBounds.Right, _headerBounds.Top)
                g.DrawLine(New Pen(System.Drawing.Color.White), _headerBounds.Left, _headerBounds.Top,
                           _headerBounds.Left, _headerBounds.Bottom)
                g.DrawLine(New Pen(SystemColors.ControlDark), _headerBounds.Left, _headerBounds.Bottom - 1,
                           _headerBounds.Right, _headerBounds.Bottom - 1)
                g.DrawLine(New Pen(SystemColors.ControlDark), _headerBounds.Right - 1, _headerBounds.Top,
                           _headerBounds.Right - 1, _headerBounds.Bottom)
            Case HeaderState.FitHeight
                g.FillRectangle(New SolidBrush(Color.FromArgb(255, 213, 141)), _headerBounds)
                g.DrawLine(New Pen(System.Drawing.Color.White), _headerBounds.Left, _headerBounds.Top,
                           _headerBounds.Right, _headerBounds.Top)
                g.DrawLine(New Pen(System.Drawing.Color.White), _headerBounds.Left, _headerBounds.Top,
                           _headerBounds.Left, _headerBounds.Bottom)
                g.DrawLine(New Pen(SystemColors.ControlDark), _headerBounds.Left, _headerBounds.Bottom - 1,
                           _headerBounds.Right, _headerBounds.Bottom - 1)
                g.DrawLine(New Pen(SystemColors.ControlDark), _headerBounds.Right - 1, _headerBounds.Top,
                           _headerBounds.Right - 1, _headerBounds.Bottom)
            Case HeaderState.FitWidth
                g.FillRectangle(New SolidBrush(Color.FromArgb(157, 193, 228)), _headerBounds)
                g.DrawLine(New Pen(System.Drawing.Color.White), _headerBounds.Left,
                           _headerBounds.Bottom - 1, _headerBounds.Right, _headerBounds.Bottom - 1)
                g.DrawLine(New Pen(System.Drawing.Color.White), _headerBounds.Right - 1, _headerBounds.Top,
                           _headerBounds.Right - 1, _headerBounds.Bottom)
        End Select
    End Sub

    ''' <summary>
    ''' Three paths. Without visual styles, every state is drawn by hand with fixed colors.
    ''' FitHeight is always drawn by hand. Every other state uses the Windows header renderer.
    ''' isHorizontal decides whether the edge detail runs along the bottom or along the right side.
    ''' </summary>
    Private Sub DrawThemedHeader(ByRef g As Graphics, ByRef tTag As HeaderState, ByRef isHorizontal As Boolean)
        ' Every branch of this fallback ends at the Exit Sub below, so the renderer code further
        ' down runs only when visual styles are supported.
        If Not VisualStyleRenderer.IsSupported Then
            Select Case tTag
                ' Automatic and FitHeight share the same outline and differ only in their fill
                ' color.
                Case HeaderState.Automatic, HeaderState.FitHeight
                    If tTag = HeaderState.Automatic Then
                        g.FillRectangle(New SolidBrush(ColorTranslator.FromOle(14412523)), _headerBounds)
                    Else
                        g.FillRectangle(New SolidBrush(ColorTranslator.FromOle(9295359)), _headerBounds)
                    End If
                    ' Horizontal: three stacked lines at Bottom - 1, Bottom - 2 and Bottom - 3
                    ' form a band along the bottom. A two-pixel separator at Right - 2 and Right -
                    ' 1 stops at Bottom - 4, so it does not cross that band.
                    If isHorizontal Then
                        g.DrawLine(New Pen(ColorTranslator.FromOle(12109771)), _headerBounds.Left,
                                   _headerBounds.Bottom - 1, _headerBounds.Right, _headerBounds.Bottom - 1)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(12767958)), _headerBounds.Left,
                                   _headerBounds.Bottom - 2, _headerBounds.Right, _headerBounds.Bottom - 2)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(13491938)), _headerBounds.Left,
                                   _headerBounds.Bottom - 3, _headerBounds.Right, _headerBounds.Bottom - 3)

                        g.DrawLine(New Pen(ColorTranslator.FromOle(11716039)), _headerBounds.Right - 2,
                                   _headerBounds.Top + 1, _headerBounds.Right - 2, _headerBounds.Bottom - 4)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(16777215)), _headerBounds.Right - 1,
                                   _headerBounds.Top + 1, _headerBounds.Right - 1, _headerBounds.Bottom - 4)
                    Else
                        ' Vertical: the same three-line band turned to the right edge, with the
                        ' two-pixel separator run along the bottom and stopping at Right - 4.
                        g.DrawLine(New Pen(ColorTranslator.FromOle(12109771)), _headerBounds.Right - 1,
                                   _headerBounds.Top, _headerBounds.Right - 1, _headerBounds.Bottom)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(12767958)), _headerBounds.Right - 2,
                                   _headerBounds.Top, _headerBounds.Right - 2, _headerBounds.Bottom)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(13491938)), _headerBounds.Right - 3,
                                   _headerBounds.Top, _headerBounds.Right - 3, _headerBounds.Bottom)

                        g.DrawLine(New Pen(ColorTranslator.FromOle(11716039)), _headerBounds.Left + 1,
                                   _headerBounds.Bottom - 2, _headerBounds.Right - 4, _headerBounds.Bottom - 2)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(16777215)), _headerBounds.Left + 1,
                                   _headerBounds.Bottom - 1, _headerBounds.Right - 4, _headerBounds.Bottom - 1)
                    End If
                ' Manual: the three band lines taper. The outermost line spans Left + 2 to Right -
                ' 3, the middle one Left + 1 to Right - 2, and the innermost one Left to Right -
                ' 1.
                Case HeaderState.Manual
                    g.FillRectangle(New SolidBrush(ColorTranslator.FromOle(15988986)), _headerBounds)
                    If isHorizontal Then
                        g.DrawLine(New Pen(ColorTranslator.FromOle(2077688)), _headerBounds.Left + 2,
                                   _headerBounds.Bottom - 1, _headerBounds.Right - 3, _headerBounds.Bottom - 1)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(5686518)), _headerBounds.Left + 1,
                                   _headerBounds.Bottom - 2, _headerBounds.Right - 2, _headerBounds.Bottom - 2)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(43512)), _headerBounds.Left,
                                   _headerBounds.Bottom - 3, _headerBounds.Right - 1, _headerBounds.Bottom - 3)
                    Else
                        g.DrawLine(New Pen(ColorTranslator.FromOle(2077688)), _headerBounds.Right - 1,
                                   _headerBounds.Top + 2, _headerBounds.Right - 1, _headerBounds.Bottom - 3)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(5686518)), _headerBounds.Right - 2,
                                   _headerBounds.Top + 1, _headerBounds.Right - 2, _headerBounds.Bottom - 2)
                        g.DrawLine(New Pen(ColorTranslator.FromOle(43512)), _headerBounds.Right - 3,
                                   _headerBounds.Top, _headerBounds.Right - 3, _headerBounds.Bottom - 1)
                    End If
                ' FitWidth is drawn the same for both orientations: a three-line inset along the
                ' left and top edges, each line one pixel further in, then a single line on the
                ' right and bottom edges.
                Case HeaderState.FitWidth
                    g.FillRectangle(New SolidBrush(ColorTranslator.FromOle(14213086)), _headerBounds)

                    '// Left /Top Top Corner
                    g.DrawLine(New Pen(ColorTranslator.FromOle(9938341)), _headerBounds.Left, _headerBounds.Top,
                               _headerBounds.Left, _headerBounds.Bottom)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(12108481)), _headerBounds.Left + 1,
                               _headerBounds.Top + 1, _headerBounds.Left + 1, _headerBounds.Bottom)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13226448)), _headerBounds.Left + 2,
                               _headerBounds.Top + 2, _headerBounds.Left + 2, _headerBounds.Bottom)

                    g.DrawLine(New Pen(ColorTranslator.FromOle(9938341)), _headerBounds.Left, _headerBounds.Top,
                               _headerBounds.Right, _headerBounds.Top)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(12108481)), _headerBounds.Left + 1,
                               _headerBounds.Top + 1, _headerBounds.Right, _headerBounds.Top + 1)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13226448)), _headerBounds.Left + 2,
                               _headerBounds.Top + 2, _headerBounds.Right, _headerBounds.Top + 2)

                    g.DrawLine(New Pen(ColorTranslator.FromOle(9938341)), _headerBounds.Right - 1,
                               _headerBounds.Top, _headerBounds.Right - 1, _headerBounds.Bottom)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(9938341)), _headerBounds.Left,
                               _headerBounds.Bottom - 1, _headerBounds.Right, _headerBounds.Bottom - 1)
            End Select
            Exit Sub
        End If

        ' FitHeight skips the renderer. Horizontal headers get a FillGradientRect between two
        ' fixed colors and vertical headers a solid fill, both with the same right and bottom
        ' outline.
        If tTag = HeaderState.FitHeight Then
            If isHorizontal Then
                FillGradientRect(g, _headerBounds, Color.FromArgb(249, 217, 159), Color.FromArgb(241, 193, 95), isHorizontal)
                g.DrawLine(New Pen(ColorTranslator.FromOle(3577330)), _headerBounds.Right - 1, _headerBounds.Top,
                           _headerBounds.Right - 1, _headerBounds.Bottom)
                g.DrawLine(New Pen(ColorTranslator.FromOle(3577330)), _headerBounds.Left,
                           _headerBounds.Bottom - 1, _headerBounds.Right, _headerBounds.Bottom - 1)
            Else
                g.FillRectangle(New SolidBrush(Color.FromArgb(255, 213, 141)), _headerBounds)
                g.DrawLine(New Pen(ColorTranslator.FromOle(3577330)), _headerBounds.Right - 1, _headerBounds.Top,
                           _headerBounds.Right - 1, _headerBounds.Bottom)
                g.DrawLine(New Pen(ColorTranslator.FromOle(3577330)), _headerBounds.Left,
                           _headerBounds.Bottom - 1, _headerBounds.Right, _headerBounds.Bottom - 1)
            End If
            Exit Sub
        End If

        ' Automatic maps to Normal, Manual to Hot, and anything else to Pressed. FitHeight has
        ' already returned, so only FitWidth reaches Case Else here.
        Dim headerRenderer As VisualStyleRenderer
        Select Case tTag
            Case HeaderState.Automatic
                headerRenderer = New VisualStyleRenderer(VisualStyleElement.Header.Item.Normal)
            Case HeaderState.Manual
                headerRenderer = New VisualStyleRenderer(VisualStyleElement.Header.Item.Hot)
            Case Else
                headerRenderer = New VisualStyleRenderer(VisualStyleElement.Header.Item.Pressed)
        End Select

        ' The height is one pixel taller than the bounds so the renderer's image also covers the
        ' last row. CInt rounds fractional RectangleF values rather than truncating them.
        If isHorizontal Then
            headerRenderer.DrawBackground(g,
                                            New Rectangle(CInt(_headerBounds.X), CInt(_headerBounds.Y),
                                                          CInt(_headerBounds.Width),
                                                          CInt(_headerBounds.Height + 1)))
        Else
            '// vertival
            Dim rec As New Rectangle(0, 0, CInt(_headerBounds.Height), CInt(_headerBounds.Width))
            ' The renderer draws a horizontal header, so a vertical header is drawn into a bitmap
            ' with width and height swapped and then rotated. For example, bounds 30 wide and 18
            ' tall give an 18-by-30 bitmap; Rotate90FlipX turns it into 30 by 18, which is drawn
            ' one pixel wider than the bounds.
            Using bmpVertical = New Bitmap(rec.Width, rec.Height)
                Using grp = Graphics.FromImage(bmpVertical)
                    headerRenderer.DrawBackground(grp, rec)
                    ' The rotation must come after DrawBackground, because it turns the pixels
                    ' already in the bitmap.
                    bmpVertical.RotateFlip(RotateFlipType.Rotate90FlipX)
                    g.DrawImage(bmpVertical,
                                New RectangleF(_headerBounds.X, _headerBounds.Y, _headerBounds.Width + 1,
                                               _headerBounds.Height))
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Gradient style: horizontal headers get a FillGradientRect fill and vertical ones a solid
    ''' fill, each with one-pixel right and bottom edges. In the Automatic state, both fills are
    ''' derived from _fillColor and _borderColor; the other states use fixed colors.
    ''' </summary>
    Private Sub DrawHeaderCell(ByRef g As Graphics, ByRef tTag As HeaderState, ByRef isHorizontal As Boolean)
        Dim rc As modWin32API.Rect
        ' Whole-pixel copy of the _headerBounds edges; every border line below takes its
        ' coordinates from rc rather than from the float rectangle.
        modWin32API.SetRect(rc, CInt(_headerBounds.Left), CInt(_headerBounds.Top), CInt(_headerBounds.Right),
                            CInt(_headerBounds.Bottom))
        Dim xR, xG, xB As Byte
        Select Case tTag
            Case HeaderState.Automatic
                If isHorizontal Then
                    FillGradientRect(g, _headerBounds, _fillColor, _borderColor, isHorizontal)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13547166)), rc.Right - 1,
                               rc.Top, rc.Right - 1, rc.Bottom)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13547166)), rc.Left,
                               rc.Bottom - 1, rc.Right, rc.Bottom - 1)
                Else
                    ' Per-channel average of the two Automatic colors. For example, 200 and 101
                    ' give 100 + 50.5 = 150.5, which CByte rounds half to even, to 150. Each half
                    ' is at most 127.5, so the sum never passes 255 and CByte cannot overflow.
                    xR = CByte((_fillColor.R / 2) + (_borderColor.R / 2))
                    xG = CByte((_fillColor.G / 2) + (_borderColor.G / 2))
                    xB = CByte((_fillColor.B / 2) + (_borderColor.B / 2))
                    g.FillRectangle(New SolidBrush(Color.FromArgb(xR, xG, xB)), _headerBounds)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13547166)), rc.Right - 1,
                               rc.Top, rc.Right - 1, rc.Bottom)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13547166)), rc.Left,
                               rc.Bottom - 1, rc.Right, rc.Bottom - 1)
                End If


            Case HeaderState.Manual
                If isHorizontal Then
                    FillGradientRect(g, _headerBounds, Color.FromArgb(223, 226, 228), Color.FromArgb(189, 197, 210), isHorizontal)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13547166)), rc.Right - 1, rc.Top,
                               rc.Right - 1, rc.Bottom)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13547166)), rc.Left,
                               rc.Bottom - 1, rc.Right, rc.Bottom - 1)
                Else
                    g.FillRectangle(New SolidBrush(Color.FromArgb(187, 196, 209)), _headerBounds)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13547166)), rc.Right - 1, rc.Top,
                               rc.Right - 1, rc.Bottom)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(13547166)), rc.Left,
                               rc.Bottom - 1, rc.Right, rc.Bottom - 1)
                End If
            Case HeaderState.FitHeight
                If isHorizontal Then
                    FillGradientRect(g, _headerBounds, Color.FromArgb(249, 217, 159), Color.FromArgb(241, 193, 95), isHorizontal)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(3577330)), rc.Right - 1, rc.Top,
                               rc.Right - 1, rc.Bottom)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(3577330)), rc.Left,
                               rc.Bottom - 1, rc.Right, rc.Bottom - 1)
                Else
                    g.FillRectangle(New SolidBrush(Color.FromArgb(255, 213, 141)), _headerBounds)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(3577330)), rc.Right - 1, rc.Top,
                               rc.Right - 1, rc.Bottom)
                    g.DrawLine(New Pen(ColorTranslator.FromOle(3577330)), rc.Left,
                               rc.Bottom - 1, rc.Right, rc.Bottom - 1)
                End If
            ' FitWidth ignores isHorizontal: the same solid fill with white right and bottom
            ' edges.
            Case HeaderState.FitWidth
                g.FillRectangle(New SolidBrush(Color.FromArgb(157, 193, 228)), _headerBounds)

                g.DrawLine(New Pen(ColorTranslator.FromOle(16777215)), rc.Right - 1, rc.Top,
                           rc.Right - 1, rc.Bottom)
                g.DrawLine(New Pen(ColorTranslator.FromOle(16777215)), rc.Left,
                           rc.Bottom - 1, rc.Right, rc.Bottom - 1)
        End Select
    End Sub

    ''' <summary>
    ''' Runs in fixed order: decide which bars are needed, size ClientBounds, build each axis's
    ''' value-to-index table and step sizes (or reset the origin when a bar has just gone away),
    ''' record the snapshots, then place the panels. The table building and the panel layout both
    ''' read the flags set first.
    ''' </summary>
    Private Sub UpdateScrollBars()
        Dim i As Integer, j As Integer, rTemp As Integer, h As Integer
        ' The old flags are kept so the branches below can tell a bar that was showing and is now
        ' off from one that was never shown.
        Dim origShowHScroll As Boolean = HorizontalScrollEnabled
        Dim origShowVScroll As Boolean = VerticalScrollEnabled

        '// Update the horizontal and vertical scroll flags
        If _scrollBars = RenteTia.ScrollBars.None Then
            HorizontalScrollEnabled = False
            VerticalScrollEnabled = False
        ElseIf _scrollBars = RenteTia.ScrollBars.Horizontal Then
            ' A bar is turned on only when the content is wider than _gridBounds and the first
            ' scrollable column starts inside the area; if that column already starts past the
            ' edge, no bar is turned on.
            If GetGridWidth() > _gridBounds.Width Then
                If GetColumnLeft(_firstColumn + _fixedColumnCount) < _gridBounds.Width Then
                    HorizontalScrollEnabled = True
                Else
                    HorizontalScrollEnabled = False
                End If
            Else
                HorizontalScrollEnabled = False
            End If
            VerticalScrollEnabled = False
        ElseIf _scrollBars = RenteTia.ScrollBars.Vertical Then
            If GetGridHeight() > _gridBounds.Height Then
                If GetRowTop(_firstRow + _fixedRowCount) < _gridBounds.Height Then
                    VerticalScrollEnabled = True
                Else
                    VerticalScrollEnabled = False
                End If
            Else
                VerticalScrollEnabled = False
            End If
            HorizontalScrollEnabled = False
        ElseIf _scrollBars = RenteTia.ScrollBars.Both Then
            '// check the Horizontal scroll
            If GetGridWidth() > _gridBounds.Width Then
                If GetColumnLeft(_firstColumn + _fixedColumnCount) < _gridBounds.Width Then
                    HorizontalScrollEnabled = True
                Else
                    HorizontalScrollEnabled = False
                End If
            Else
                HorizontalScrollEnabled = False
            End If

            '// check the vertical scroll
            If GetGridHeight() > _gridBounds.Height Then
                If GetRowTop(_firstRow + _fixedRowCount) < _gridBounds.Height Then
                    VerticalScrollEnabled = True
                Else
                    VerticalScrollEnabled = False
                End If
            Else
                VerticalScrollEnabled = False
            End If

            ' Second pass: a horizontal bar takes height from the grid, so the vertical check is
            ' repeated against the reduced height. For example, a 300-pixel area with 290 pixels
            ' of content and a 17-pixel bar needs no vertical bar at first, but 290 > 283 turns
            ' one on.
            If HorizontalScrollEnabled Then
                If VerticalScrollEnabled = False Then
                    If GetGridHeight() > _gridBounds.Height - _horizontalScrollBar.Height Then
                        If GetRowTop(_firstRow + _fixedRowCount) < _gridBounds.Height - _horizontalScrollBar.Height Then
                            VerticalScrollEnabled = True
                        End If
                    End If
                End If
            End If

            ' The mirror check, since a vertical bar takes width. Only one of the two rechecks can
            ' change anything, because the first one sets the vertical flag only when the
            ' horizontal flag is already on.
            If HorizontalScrollEnabled = False Then
                If VerticalScrollEnabled Then
                    If GetGridWidth() > _gridBounds.Width - _verticalScrollBar.Width Then
                        If GetColumnLeft(_firstColumn + _fixedColumnCount) < _gridBounds.Width - _verticalScrollBar.Width _
                            Then HorizontalScrollEnabled = True
                    End If
                End If
            End If
        End If

        ClientBounds.X = _gridBounds.X
        ClientBounds.Y = _gridBounds.Y
        ' From here on, ClientBounds excludes any visible bar; the LargeChange measurements below
        ' compare against it.
        ClientBounds.Width = CInt(IIf(VerticalScrollEnabled, _gridBounds.Width - _verticalScrollBar.Width, _gridBounds.Width))
        ClientBounds.Height = CInt(IIf(HorizontalScrollEnabled, _gridBounds.Height - _horizontalScrollBar.Height, _gridBounds.Height))

        '// Now find out which column will be show in scrollable area
        If HorizontalScrollEnabled Then
            ' Scans back from the last column until ShowCol returns False. If the scan stops on
            ' the last column, j is that column; otherwise j is one past the stopping index. If
            ' the scan never stops, i ends one below the first scrollable index, so j becomes the
            ' first scrollable column.
            rTemp = _columnCount - 1
            For i = rTemp To _firstColumn + _fixedColumnCount Step -1
                If ShowCol(i) = False Then
                    Exit For
                End If
            Next i
            j = CInt(IIf(i = _columnCount - 1, i, i + 1))

            ' Counts the hidden columns from the first scrollable column up to j - 1. The table's
            ' upper bound is j - start - hidden, which gives one entry per visible column from
            ' start through j.
            h = 0
            For i = _firstColumn + _fixedColumnCount To j - 1
                If _columns(_columnOrder(i)).IsHidden Then h = h + 1
            Next i
            ReDim _columnMaximums(j - (_firstColumn + _fixedColumnCount) - h)

            ' Each slot takes the next non-hidden display index. For example, with start 1, j 7
            ' and column 3 hidden, the upper bound is 5 and the entries are 1, 2, 4, 5, 6 and 7.
            h = _firstColumn + _fixedColumnCount
            For i = 0 To UBound(_columnMaximums)
                '// we need to hide some
                Do While h < _columnCount
                    If _columns(_columnOrder(h)).IsHidden Then
                        h = h + 1
                    Else
                        Exit Do
                    End If
                Loop
                _columnMaximums(i) = h
                h = h + 1
            Next i

            ' The bar's value is a position in _columnMaximums, from 0 to its upper bound, not a
            ' column index.
            _horizontalScrollBar.Mininum = 0
            _horizontalScrollBar.Maxinum = UBound(_columnMaximums)
            _horizontalScrollBar.SmallChange = 1

            ' Adds up each column's Height value in display order, starting at column 0, until the
            ' total passes ClientBounds.Width. The loop leaves i at the overflowing index, or at
            ' _columnCount if the total never passes.
            h = 0
            For i = 0 To _columnCount - 1
                h = h + _columns(_columnOrder(i)).Height
                If h > ClientBounds.Width Then Exit For
            Next i

            ' LargeChange is the number of scrollable columns that fit, minus one, when that is
            ' below Maxinum; otherwise it is half of Maxinum. For example, start 1 and overflow at
            ' 5 give 3. Maxinum 5 gives CInt(2.5) = 2 in the else branch.
            If i - (_firstColumn + _fixedColumnCount) < _horizontalScrollBar.Maxinum Then
                _horizontalScrollBar.LargeChange = i - (_firstColumn + _fixedColumnCount) - 1
            Else
                _horizontalScrollBar.LargeChange = CInt(_horizontalScrollBar.Maxinum / 2)
            End If
            ' Turns the bar's current value back into a column index, which requires Value to lie
            ' within 0 to Maxinum of the table just built.
            _scrollLeftColumn = _columnMaximums(_horizontalScrollBar.Value)
        ElseIf origShowHScroll = True Then
            ' The bar was shown and is now off. The origin goes back to the first scrollable
            ' column that is not hidden, or to the first scrollable column itself if every later
            ' column is hidden.
            _horizontalScrollPanel.Visible = False
            _horizontalScrollPanel.Enabled = False
            If _columnCount > _firstColumn + _fixedColumnCount Then

                If _columns(_columnOrder(_firstColumn + _fixedColumnCount)).IsHidden Then
                    For i = _firstColumn + _fixedColumnCount To _columnCount - 1
                        If Not _columns(_columnOrder(i)).IsHidden Then Exit For
                    Next i

                    If i > _columnCount - 1 Then
                        _scrollLeftColumn = _firstColumn + _fixedColumnCount
                    Else
                        _scrollLeftColumn = i
                    End If
                Else
                    _scrollLeftColumn = _firstColumn + _fixedColumnCount
                End If

                ' The redraw happens before Scroll is raised, so handlers run after the grid has
                ' been redrawn at the reset origin.
                If _autoRedraw Then RedrawGrid(True)

                ' Compares against the old table's entry at the bar's value, so this must run
                ' before the ReDim below shrinks the table. The horizontal event passes -1 first
                ' and the column second; the vertical one passes the row first and -1 second.
                If _scrollLeftColumn <> _columnMaximums(_horizontalScrollBar.Value) Then RaiseEvent Scroll(Me, New ScrollEventArgs(-1, _scrollLeftColumn))

                ' Leaves a one-element table, so later reads at value 0 stay in range.
                ReDim _columnMaximums(0)
            End If
        Else
            ' Not shown before and not needed now, so the panel only stays hidden and disabled.
            _horizontalScrollPanel.Visible = False
            _horizontalScrollPanel.Enabled = False
        End If

        If VerticalScrollEnabled Then
            ' Same scan as for columns, using ShowRow: j is the last row index that goes into the
            ' row table.
            rTemp = _rowCount - 1
            For i = rTemp To _firstRow + _fixedRowCount Step -1
                If ShowRow(i) = False Then
                    Exit For
                End If
            Next i
            j = CInt(IIf(i = _rowCount - 1, i, i + 1))

            h = 0
            For i = _firstRow + _fixedRowCount To j - 1
                If _rows(_rowOrder(i)).IsHidden Then h = h + 1
            Next i
            ' One entry per visible row from the first scrollable row through j, with the hidden
            ' rows among them left out.
            ReDim _scrollRowMap(j - (_firstRow + _fixedRowCount) - h)

            h = _firstRow + _fixedRowCount
            For i = 0 To UBound(_scrollRowMap)
                Do While h < _rowCount
                    If _rows(_rowOrder(h)).IsHidden Then
                        h = h + 1
                    Else
                        Exit Do
                    End If
                Loop
                _scrollRowMap(i) = h
                h = h + 1
            Next i

            _verticalScrollBar.Mininum = 0
            _verticalScrollBar.Maxinum = UBound(_scrollRowMap)
            _verticalScrollBar.SmallChange = 1
            j = 0

            ' Adds up each row's Width value in display order until the total passes
            ' ClientBounds.Height; i ends at the overflowing row, or at _rowCount if the total
            ' never passes.
            For i = 0 To _rowCount - 1
                j = j + _rows(_rowOrder(i)).Width
                If j > ClientBounds.Height Then Exit For
            Next i

            ' Same LargeChange rule as for columns, measured in rows.
            If i - (_firstRow + _fixedRowCount) < _verticalScrollBar.Maxinum Then
                _verticalScrollBar.LargeChange = i - (_firstRow + _fixedRowCount) - 1
            Else
                _verticalScrollBar.LargeChange = CInt(_verticalScrollBar.Maxinum / 2)
            End If
            _scrollTopRow = _scrollRowMap(_verticalScrollBar.Value)
        ElseIf origShowVScroll Then
            ' The vertical bar was turned off: reset the top row the same way as the left column
            ' above, redraw if needed, then raise Scroll.
            _topPanel.Visible = False
            _topPanel.Enabled = False
            If _rowCount > _firstRow + _fixedRowCount Then
                If _rows(_rowOrder(_firstRow + _fixedRowCount)).IsHidden Then
                    For i = _firstRow + _fixedRowCount To _rowCount - 1
                        If Not _rows(_rowOrder(i)).IsHidden Then Exit For
                    Next i
                    If i > _rowCount - 1 Then
                        _scrollTopRow = _firstRow + _fixedRowCount
                    Else
                        _scrollTopRow = i
                    End If
                Else
                    _scrollTopRow = _firstRow + _fixedRowCount
                End If


                If _autoRedraw Then RedrawGrid(True)

                ' Must read the old _scrollRowMap before the ReDim below replaces it.
                If _scrollTopRow <> _scrollRowMap(_verticalScrollBar.Value) Then RaiseEvent Scroll(Me, New ScrollEventArgs(_scrollTopRow, -1))

                ReDim _scrollRowMap(0)
            End If
        Else
            _topPanel.Visible = False
            _topPanel.Enabled = False
        End If

        ' Taken only after both origins are final, so the snapshots match what the layout below
        ' shows.
        _lastScrollTopRow = _scrollTopRow
        _lastScrollLeftColumn = _scrollLeftColumn

        _lastBottomRow = GetLastVisibleRow()
        _lastRightColumn = GetLastVisibleColumn()

        ' Layout is suspended on both panels and on the control while their bounds change, and
        ' resumed in the same order at the end.
        _topPanel.SuspendLayout()
        _horizontalScrollPanel.SuspendLayout()
        SuspendLayout()

        If HorizontalScrollEnabled = False And VerticalScrollEnabled = False Then
            ' No bars: the corner panel is parked at (Width, Height), outside the visible area.
            _cornerPanel.Left = Width
            _cornerPanel.Top = Height
        ElseIf HorizontalScrollEnabled And VerticalScrollEnabled = False Then
            ' Horizontal only: the panel spans the full width along the bottom, and the bar is as
            ' wide as _gridBounds.
            _horizontalScrollPanel.Left = 0
            _horizontalScrollPanel.Top = ClientRectangle.Height - _horizontalScrollPanel.Height
            _horizontalScrollPanel.Width = ClientRectangle.Width
            _horizontalScrollBar.Width = _gridBounds.Width
            _horizontalScrollPanel.Enabled = True
            _horizontalScrollPanel.Visible = True

            _cornerPanel.Left = Width
            _cornerPanel.Top = Height
        ElseIf HorizontalScrollEnabled = False And VerticalScrollEnabled Then
            ' Vertical only: the panel spans the full height along the right edge, and the bar is
            ' as tall as _gridBounds.
            _topPanel.Top = 0
            _topPanel.Left = ClientRectangle.Width - _topPanel.Width
            _topPanel.Height = ClientRectangle.Height
            _verticalScrollBar.Height = _gridBounds.Height

            _topPanel.Enabled = True
            _topPanel.Visible = True

            _cornerPanel.Left = Width
            _cornerPanel.Top = Height
        Else
            _horizontalScrollPanel.Left = 0
            _horizontalScrollPanel.Top = ClientRectangle.Height - _horizontalScrollPanel.Height
            ' Both bars: the horizontal panel and bar shrink by the vertical side's width, but
            ' only when the grid is wider than the vertical bar; otherwise the previous widths are
            ' kept. The height check below does the same for the vertical side.
            If _gridBounds.Width > _verticalScrollBar.Width Then
                _horizontalScrollPanel.Width = ClientRectangle.Width - _topPanel.Width
                _horizontalScrollBar.Width = _gridBounds.Width - _verticalScrollBar.Width
            End If
            _horizontalScrollPanel.Enabled = True
            _horizontalScrollPanel.Visible = True

            _topPanel.Top = 0
            _topPanel.Left = ClientRectangle.Width - _topPanel.Width
            If _gridBounds.Height > _horizontalScrollBar.Height Then
                _topPanel.Height = ClientRectangle.Height - _horizontalScrollPanel.Height
                _verticalScrollBar.Height = _gridBounds.Height - _horizontalScrollBar.Height
            End If
            _topPanel.Enabled = True
            _topPanel.Visible = True

            ' The corner panel sits where the two panels meet: at the vertical panel's left edge
            ' and the horizontal panel's top edge.
            _cornerPanel.Left = _topPanel.Left
            _cornerPanel.Top = _horizontalScrollPanel.Top
        End If

        _topPanel.ResumeLayout()
        _horizontalScrollPanel.ResumeLayout()
        ResumeLayout()

    End Sub

#End Region
End Class
