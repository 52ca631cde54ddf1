' Handles events from the grid's child controls: the in-cell text, mask, check, date, combo and
' button editors, the two scroll bars with their border panels, and the corner panel. Editor key
' handlers first raise the grid's own key event. While _isEditing, they then wrap the key in
' edit-event args for the current cell and copy back the subscriber's Handled and KeyChar.
' Value-changing handlers commit a pending new row and mark the edit pending once before raising
' CellValueChanging. For scrolling, a Sync method tries to commit an open edit and, if that fails,
' saves a bar position in _pendingScrollValue; the matching Apply method then restores that
' position instead of scrolling until mouse-up clears it to -1. Paint handlers draw panel borders
' by _borderStyle, and ShowHelperTooltip renders hover text into a bitmap on a floating
' PictureBox.
Imports System.Windows.Forms.ControlPaint
Partial Public Class grdView
    Inherits Control

#Region "Fields Declarations"
    ''' <summary>
    ''' Chooses the branch in the three Paint handlers: Fixed3D draws sunken 3D edges, FixedSingle
    ''' draws one-pixel black lines, and any other value leaves only the cleared background.
    ''' </summary>
    Private _borderStyle As GridBorderStyle
    ''' <summary>
    ''' Holds the combo editor's latest SelectedValue and is overwritten on every selection change.
    ''' </summary>
    Private _editValue As Object
    ''' <summary>
    ''' Set True when a combo drops down or an editor gains focus, and set False when the list
    ''' closes or the editor loses focus.
    ''' </summary>
    Private _comboDropped2 As Boolean
    ''' <summary>
    ''' _hoverCell counts as empty when both parts equal _emptyIndex. _pendingScrollValue is -1 when
    ''' no bar position is being held back by a failed commit.
    ''' </summary>
    Private _hoverCell As CellPosition, _pendingScrollValue As Integer, LastHoverKind As HeaderKind, LastHoverCell As CellPosition
    ''' <summary>
    ''' Text drawn into the tooltip bitmap. The resize kinds rebuild it, while the "Helper" kind
    ''' draws whatever was set before.
    ''' </summary>
    Private HoverText As String
    ''' <summary>
    ''' PictureBox that shows the tooltip bitmap. ShowHelperTooltip sizes, places and fills it, and
    ''' the mouse-move resets hide it.
    ''' </summary>
    Private CommentIcon As PictureBox
    ''' <summary>
    ''' Id of the 50 ms timer started when scrolling begins; mouse-up over either bar stops it.
    ''' </summary>
    Private _hoverIndex As Integer
    ''' <summary>
    ''' Stopped together with ToolTipTimerId whenever the mouse moves over a scroll bar with no
    ''' button held.
    ''' </summary>
    Private HoverTimerId As Integer
    Private ToolTipTimerId As Integer
    ''' <summary>
    ''' Separate from the _currentCell that the editors use; the mouse-move resets set both of its
    ''' parts to -1.
    ''' </summary>
    Private CurrentCell As CellPosition
#End Region

#Region "ResetEditState Method"
    ''' <summary>
    ''' Returns the shared edit-state flags to their defaults: every flag becomes False except
    ''' IsSorted, which becomes True, and Level becomes 0.
    ''' </summary>
    Private Sub ResetEditState()
        _editState.IsLocked = False
        _editState.IsHidden = False
        _editState.IsBold = False
        _editState.IsItalic = False
        _editState.IsUnderlined = False
        _editState.IsWrapped = False
        _editState.IsMerged = False
        _editState.IsEditable = False
        _editState.IsSelected = False
        _editState.IsSorted = True
        _editState.IsVisible = False
        _editState.IsEnabled = False
        _editState.Level = 0
        _editState.IsFixed = False
        _editState.IsDirty = False
    End Sub
#End Region

#Region "OnTextEditorKeyDown Event"
    Private Sub OnTextEditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' The grid's own KeyDown is raised with the editor's args before any filtering, so grid
        ' subscribers see every key, including Left and Right.
        MyBase.OnKeyDown(e)
        ' Set on every key, before the arrow exits below.
        _comboDropped = True
        ' Left and Right return here, so KeyDownEdit subscribers never see them and e.Handled
        ' keeps whatever the base call left.
        If e.KeyCode = Keys.Left Then Exit Sub
        If e.KeyCode = Keys.Right Then Exit Sub
        If _isEditing Then
            ' The current cell's Width and Height pair identifies the cell for subscribers. Their
            ' Handled decision is copied back, which lets them stop the editor from acting on the
            ' key.
            Dim ent As New KeyEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyData)
            RaiseEvent KeyDownEdit(Me, ent)
            e.Handled = ent.Handled
        End If
    End Sub
#End Region
#Region "OnTextEditorKeyPress Event"
    Private Sub OnTextEditorKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If _isEditing Then
            Dim ent As New KeyPressEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyChar)
            RaiseEvent KeyPressEdit(Me, ent)
            ' A KeyPressEdit subscriber may replace the character, and the replacement reaches the
            ' editor through e.KeyChar.
            e.KeyChar = ent.KeyChar
            e.Handled = ent.Handled
        End If
        ' Enter (13) and Escape (27) are marked handled after the subscribers run. This happens
        ' even when no edit is open and even if a subscriber left them unhandled, so the editor
        ' never acts on them itself.
        If Asc(e.KeyChar) = 13 Or Asc(e.KeyChar) = 27 Then e.Handled = True
    End Sub
#End Region
#Region "OnTextEditorValueChanging Event"
    Private Sub OnTextEditorValueChanging(ByVal sender As Object, ByVal e As EventArgs)
        If _isEditing Then
            ' Runs on every change while editing, before the pending check.
            CommitNewRow()
            ' _editPending guards the one-time work. Only the first change of an edit marks the
            ' row and redraws; later changes go straight to the event until _editPending is
            ' cleared.
            If _editPending = False Then
                _editPending = True
                If _autoRedraw Then
                    ' Marks the cell in the current row's first displayed column. _rowOrder and
                    ' _columnOrder map display positions to stored indexes; for example, display
                    ' row 2 with _rowOrder(2) = 5 marks a cell in _rows(5).
                    _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(0)).IsVisible = True
                    RedrawGrid(False)
                End If
            End If
            ' Raised on every change while editing, not only on the first.
            RaiseEvent CellValueChanging(Me, New CellEventArgs(_currentCell.Width, _currentCell.Height))
        End If
    End Sub
#End Region
#Region "OnTextEditorKeyUp Event"
    Private Sub OnTextEditorKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        If _isEditing Then
            Dim ent As New KeyEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyData)
            RaiseEvent KeyUpEdit(Me, ent)
            e.Handled = ent.Handled
        End If
    End Sub
#End Region
#Region "OnMaskEditorKeyDown Event"
    ''' <summary>
    ''' Same forwarding as the text editor's KeyDown, including the Left/Right exit, for the combo
    ''' editors. Enter comes here only from a dropped combo list (ProcessCmdKey keeps it
    ''' otherwise), which has taken its choice by then, so the edit commits.
    ''' </summary>
    Private Sub OnMaskEditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        _comboDropped = True
        If e.KeyCode = Keys.Left Then Exit Sub
        If e.KeyCode = Keys.Right Then Exit Sub
        If _isEditing Then
            Dim ent As New KeyEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyData)
            RaiseEvent KeyDownEdit(Me, ent)
            e.Handled = ent.Handled
            ' The commit runs after KeyDownEdit subscribers have had the key, whether or not they
            ' marked it handled.
            If e.KeyCode = Keys.Enter Then CommitEdit(_currentCell.Width, _currentCell.Height, True)
        End If
    End Sub
#End Region
#Region "OnMaskEditorKeyPress Event"
    Private Sub OnMaskEditorKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If _isEditing Then
            Dim ent As New KeyPressEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyChar)
            RaiseEvent KeyPressEdit(Me, ent)
            e.KeyChar = ent.KeyChar
            e.Handled = ent.Handled
        End If
        ' Enter and Escape are swallowed here as in the text editor.
        If Asc(e.KeyChar) = 13 Or Asc(e.KeyChar) = 27 Then e.Handled = True
    End Sub
#End Region
#Region "OnMaskEditorValueChanging Event"
    ''' <summary>
    ''' Same first-change marking and per-change event as the text editor's value-changing handler.
    ''' </summary>
    Private Sub OnMaskEditorValueChanging(ByVal sender As Object, ByVal e As EventArgs)
        If _isEditing Then
            CommitNewRow()
            If _editPending = False Then
                _editPending = True
                If _autoRedraw Then
                    _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(0)).IsVisible = True
                    RedrawGrid(False)
                End If
            End If
            RaiseEvent CellValueChanging(Me, New CellEventArgs(_currentCell.Width, _currentCell.Height))
        End If
    End Sub
#End Region
#Region "OnMaskEditorKeyUp Event"
    Private Sub OnMaskEditorKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        If _isEditing Then
            Dim ent As New KeyEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyData)
            RaiseEvent KeyUpEdit(Me, ent)
            e.Handled = ent.Handled
        End If
    End Sub
#End Region
#Region "OnComboSelectedValueChanged Event"
    Private Sub OnComboSelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The cast expects the sender to be a DropDownComboBox. The value is only kept in
        ' _editValue; nothing is written to the cell here.
        _editValue = CType(sender, DropDownComboBox).SelectedValue
    End Sub
#End Region
#Region "OnComboSelectedIndexChanged Event"
    Private Sub OnComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Only announces the change; OnComboSelectedValueChanged captures the value itself.
        RaiseEvent ComboSelectedIndexChanged(Me, New CellEventArgs(_currentCell.Width, _currentCell.Height))
    End Sub
#End Region
#Region "OnComboDropDown Event"
    Private Sub OnComboDropDown(ByVal sender As Object, ByVal e As EventArgs)
        ' Both flags go up when the list opens. Closing the list clears only _comboDropped2, so
        ' _comboDropped stays True.
        _comboDropped = True
        _comboDropped2 = True
        RaiseEvent ComboDropDown(Me, New CellEventArgs(_currentCell.Width, _currentCell.Height))
    End Sub
#End Region
#Region "OnComboDropDownClosed Event"
    Private Sub OnComboDropDownClosed(ByVal sender As Object, ByVal e As EventArgs)
        _comboDropped2 = False
        RaiseEvent ComboDropDownClosed(Me, New CellEventArgs(_currentCell.Width, _currentCell.Height))
    End Sub
#End Region

#Region "OnCheckEditorKeyDown Event"
    ''' <summary>
    ''' Same forwarding and Left/Right exit as the text editor, without the Enter commit that the
    ''' combo editors add.
    ''' </summary>
    Private Sub OnCheckEditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        _comboDropped = True
        If e.KeyCode = Keys.Left Then Exit Sub
        If e.KeyCode = Keys.Right Then Exit Sub
        If _isEditing Then
            Dim ent As New KeyEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyData)
            RaiseEvent KeyDownEdit(Me, ent)
            e.Handled = ent.Handled
        End If
    End Sub
#End Region
#Region "OnCheckEditorKeyPress Event"
    Private Sub OnCheckEditorKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If _isEditing Then
            Dim ent As New KeyPressEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyChar)
            RaiseEvent KeyPressEdit(Me, ent)
            e.KeyChar = ent.KeyChar
            e.Handled = ent.Handled
        End If
        If Asc(e.KeyChar) = 13 Or Asc(e.KeyChar) = 27 Then e.Handled = True
    End Sub
#End Region
#Region "OnCheckEditorValueChanging Event"
    ''' <summary>
    ''' Same first-change marking and per-change event as the other editors.
    ''' </summary>
    Private Sub OnCheckEditorValueChanging(ByVal sender As Object, ByVal e As EventArgs)
        If _isEditing Then
            CommitNewRow()
            If _editPending = False Then
                _editPending = True
                If _autoRedraw Then
                    _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(0)).IsVisible = True
                    RedrawGrid(False)
                End If
            End If
            RaiseEvent CellValueChanging(Me, New CellEventArgs(_currentCell.Width, _currentCell.Height))
        End If
    End Sub
#End Region
#Region "OnCheckEditorKeyUp Event"
    Private Sub OnCheckEditorKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        If _isEditing Then
            Dim ent As New KeyEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyData)
            RaiseEvent KeyUpEdit(Me, ent)
            e.Handled = ent.Handled
        End If
    End Sub
#End Region
#Region "OnButtonEditorClick Event"
    Private Sub OnButtonEditorClick(ByVal sender As Object, ByVal e As EventArgs)
        ' A button click sets _comboDropped the same way a key press does, then raises
        ' CellButtonClick for the current cell.
        _comboDropped = True
        RaiseEvent CellButtonClick(Me, New CellEventArgs(_currentCell.Width, _currentCell.Height))
    End Sub
#End Region

#Region "OnDateEditorKeyDown Event"
    ''' <summary>
    ''' Same forwarding and Left/Right exit as the text editor.
    ''' </summary>
    Private Sub OnDateEditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        _comboDropped = True
        If e.KeyCode = Keys.Left Then Exit Sub
        If e.KeyCode = Keys.Right Then Exit Sub
        If _isEditing Then
            Dim ent As New KeyEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyData)
            RaiseEvent KeyDownEdit(Me, ent)
            e.Handled = ent.Handled
        End If
    End Sub
#End Region
#Region "OnDateEditorKeyPress Event"
    Private Sub OnDateEditorKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If _isEditing Then
            Dim ent As New KeyPressEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyChar)
            RaiseEvent KeyPressEdit(Me, ent)
            e.KeyChar = ent.KeyChar
            e.Handled = ent.Handled
        End If
        If Asc(e.KeyChar) = 13 Or Asc(e.KeyChar) = 27 Then e.Handled = True
    End Sub
#End Region
#Region "OnDateEditorValueChanging Event"
    ''' <summary>
    ''' Same first-change marking and per-change event as the other editors.
    ''' </summary>
    Private Sub OnDateEditorValueChanging(ByVal sender As Object, ByVal e As EventArgs)
        If _isEditing Then
            CommitNewRow()
            If _editPending = False Then
                _editPending = True
                If _autoRedraw Then
                    _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(0)).IsVisible = True
                    RedrawGrid(False)
                End If
            End If
            RaiseEvent CellValueChanging(Me, New CellEventArgs(_currentCell.Width, _currentCell.Height))
        End If
    End Sub
#End Region
#Region "OnDateEditorKeyUp Event"
    Private Sub OnDateEditorKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        If _isEditing Then
            Dim ent As New KeyEditEventArgs(_currentCell.Width, _currentCell.Height, e.KeyData)
            RaiseEvent KeyUpEdit(Me, ent)
            e.Handled = ent.Handled
        End If
    End Sub
#End Region
#Region "OnEditorFocusEnter Event"
    Private Sub OnEditorFocusEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' Entering an editor sets both flags; leaving it clears only _comboDropped2.
        _comboDropped = True
        _comboDropped2 = True
    End Sub
#End Region
#Region "OnEditorFocusLeave Event"
    Private Sub OnEditorFocusLeave(ByVal sender As Object, ByVal e As EventArgs)
        _comboDropped2 = False
    End Sub
#End Region
#Region "OnEditorInteraction Event"
    Private Sub OnEditorInteraction(ByVal Sender As Object, ByVal e As EventArgs)
        ' Sets _comboDropped only and leaves _comboDropped2 unchanged.
        _comboDropped = True
    End Sub
#End Region

#Region "ShowHelperTooltip Method"
    ''' <summary>
    ''' The resize kinds build HoverText from a pixel count in tipValue, while "Helper", the
    ''' default, keeps the current HoverText. The box is sized to the measured text plus 5 pixels
    ''' and is placed only if it was hidden. It gets a fresh bitmap on each call, so repeated calls
    ''' during a resize redraw the text without moving the box.
    ''' </summary>
    Private Sub ShowHelperTooltip(Optional ByVal tipKind As String = "Helper", Optional ByVal tipValue As Object = Nothing)
        ' Graphics for the grid, used for the DPI values and the text measuring. It is disposed
        ' once the layout is set.
        Dim screenGraphics As Graphics = CreateGraphics()
        Dim textSize As SizeF
        Select Case tipKind
            Case "ResizeColumn"
                ' Converts pixels to centimetres through inches as pixels / DPI * 2.54. With
                ' tipValue 96 and DpiX 96, this gives 96 / 96 * 2.54 = 2.54 and the text "Width:
                ' 96Pixel (2.54cm)". tipValue must be non-Nothing and convertible to Single here.
                HoverText = "Width: " & tipValue.ToString & "Pixel (" & Format(CType(tipValue, Single) / screenGraphics.DpiX * 2.54, "0.00") & "cm)"
            Case "ResizeRow"
                ' Same conversion for row heights, using the vertical DPI.
                HoverText = "Height: " & tipValue.ToString & "Pixel (" & Format(CType(tipValue, Single) / screenGraphics.DpiY * 2.54, "0.00") & "cm)"
        End Select

        ' These native calls run only while the box is hidden. They change its class and window
        ' settings and reparent it to handle 0, so the Location set below is given in screen
        ' coordinates.
        If Not CommentIcon.Visible Then
            SetClassLong(CommentIcon.Handle.ToInt32, -26, GetClassLong(CommentIcon.Handle.ToInt32, -26) Or 131072)
            SetWindowLong(CommentIcon.Handle.ToInt32, -20, 136)
            SetParent(CommentIcon.Handle.ToInt32, 0)
        End If

        Using measureFont As New Font("Tahoma", 8, FontStyle.Regular), measureFormat As New StringFormat(StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap)
            ' Measured with the same Tahoma 8 font used for drawing, with an unbounded size and no
            ' wrapping, so the box fits the text on one line.
            textSize = screenGraphics.MeasureString(HoverText, measureFont, New SizeF(Single.MaxValue, Single.MaxValue), measureFormat)
        End Using

        SuspendLayout()

        ' CType rounds to the nearest integer: text 57.3 pixels wide gives 62.3, which is stored
        ' as 62.
        CommentIcon.Width = CType(textSize.Width + 5, Int32)
        CommentIcon.Height = CType(textSize.Height + 5, Int32)

        If Not CommentIcon.Visible Then
            ' Resize tips sit 30 pixels above the cursor, clamped at the top of the screen. X is
            ' clamped so the box stays within the primary screen's width: with a screen 1920 wide,
            ' a box 80 wide and the cursor at X 1900, X = Min(1900, 1840) = 1840.
            If tipKind <> "Helper" Then  'ResizeColumn / ResizeRow
                CommentIcon.Location = New Point(Math.Min(Cursor.Position.X, Screen.PrimaryScreen.Bounds.Width - CommentIcon.Width), Math.Max(Cursor.Position.Y - 30, 0))
            Else 'Helper Tip
                ' Helper tips sit 10 pixels to the right of and below the cursor, clamped to the
                ' primary screen's right and bottom edges.
                CommentIcon.Location = New Point(Math.Min(Cursor.Position.X + 10, Screen.PrimaryScreen.Bounds.Width - CommentIcon.Width), Math.Min(Cursor.Position.Y + 10, Screen.PrimaryScreen.Bounds.Height - CommentIcon.Height))
            End If
            ' Position is set only when the box was hidden. Once it is visible it stays put, and
            ' only its size and image change.
            CommentIcon.Visible = True
        End If

        ResumeLayout()

        screenGraphics.Dispose()

        ' A new bitmap of the box's current size is painted on each call.
        Dim tipImage As New Bitmap(CommentIcon.Width, CommentIcon.Height)
        Dim tipGraphics As Graphics = Graphics.FromImage(tipImage)
        Using fillBrush As New SolidBrush(ColorTranslator.FromOle(14811135))
            tipGraphics.FillRectangle(fillBrush, CommentIcon.ClientRectangle)
        End Using
        Dim textRect As Rectangle

        If tipKind <> "Helper" Then  'ResizeColumn / ResizeRow
            ' Resize tips get a raised 3D border, and helper tips get a one-pixel black frame.
            ControlPaint.DrawBorder3D(tipGraphics, CommentIcon.ClientRectangle, Border3DStyle.Raised Or Border3DStyle.SunkenInner, Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom)
        Else
            ' Right and bottom are Width - 1 and Height - 1 because DrawRectangle covers one pixel
            ' past its right and bottom coordinates.
            tipGraphics.DrawRectangle(Pens.Black, Rectangle.FromLTRB(0, 0, CommentIcon.Width - 1, CommentIcon.Height - 1))
        End If

        ' Text is inset 2 pixels inside the border on every side.
        textRect = Rectangle.FromLTRB(2, 2, CommentIcon.Width - 2, CommentIcon.Height - 2)

        Using drawFont As New Font("Tahoma", 8, FontStyle.Regular), drawFormat As New StringFormat(StringFormatFlags.NoWrap)
            tipGraphics.DrawString(HoverText, drawFont, Brushes.Black, textRect, drawFormat)
        End Using
        ' The new image is assigned before the old one is disposed, so the PictureBox never holds
        ' a disposed image.
        Dim oldImage As Image = CommentIcon.Image
        CommentIcon.Image = tipImage
        If oldImage IsNot Nothing Then oldImage.Dispose()
        tipGraphics.Dispose()
    End Sub
#End Region

#Region "SyncVerticalScroll Method"
    Private Sub SyncVerticalScroll()
        ' Cleared first, so a successful commit, or no open edit at all, leaves no position held
        ' back.
        _pendingScrollValue = -1
        If Not _isEditing Then
            ' With no edit open, the grid takes focus.
            Focus()
        ElseIf Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
            ' If the edit cannot be committed, the horizontal bar's current value is saved. Until
            ' mouse-up or the next sync call resets it to -1, ApplyVerticalScroll sets the bar
            ' back to this value instead of scrolling, and OnVerticalScrollStart does nothing.
            _pendingScrollValue = _horizontalScrollBar.Value
        End If
    End Sub
#End Region
#Region "ResetHoverOnMouseMove Event"
    Private Sub ResetHoverOnMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Acts only when no mouse button is held, so a drag leaves the hover state and tooltip
        ' alone. ClearHoverCell runs in either case.
        If e.Button = Windows.Forms.MouseButtons.None Then
            ' The default cursor is restored unless the grid is showing the wait cursor.
            If Not UseWaitCursor Then Cursor = Cursors.Default
            ' A redraw happens only when a hover cell was actually set, so plain movement over the
            ' bar causes no repaint.
            If _hoverCell.Width <> _emptyIndex Or _hoverCell.Height <> _emptyIndex Then _hoverCell.Width = _emptyIndex : _hoverCell.Height = _emptyIndex : If _autoRedraw Then RedrawGrid(False)
            ' Stops both hover timers, hides the tooltip, and resets the last-hover kind and both
            ' cell records, using -1 rather than _emptyIndex.
            StopTimer(HoverTimerId) : StopTimer(ToolTipTimerId) : CommentIcon.Visible = False : LastHoverKind = HeaderKind.None : LastHoverCell.Width = -1 : LastHoverCell.Height = -1 : CurrentCell.Width = -1 : CurrentCell.Height = -1
        End If
        ClearHoverCell()
    End Sub
#End Region
#Region "OnVerticalBarMouseUp Event"
    Private Sub OnVerticalBarMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        _pendingScrollValue = -1
        ' Stops the repeating 50 ms timer that OnVerticalScrollStart started.
        If TimerRunningFlags(_hoverIndex) Then StopTimer(_hoverIndex)
    End Sub
#End Region
#Region "OnVerticalScrollStart Method"
    Private Sub OnVerticalScrollStart()
        If _pendingScrollValue = -1 Then
            ' Maps the bar position to a column through _columnMaximums; bar value 3 gives
            ' _scrollLeftColumn = _columnMaximums(3).
            _scrollLeftColumn = _columnMaximums(_horizontalScrollBar.Value)
            ' The timer is started only once, and later calls leave a running timer alone.
            If Not TimerRunningFlags(_hoverIndex) Then StartTimer(_hoverIndex, 50)
        End If
    End Sub
#End Region
#Region "ApplyVerticalScroll Method"
    Private Sub ApplyVerticalScroll()
        ' Does nothing when HorizontalScrollEnabled is False.
        If HorizontalScrollEnabled Then
            If _pendingScrollValue = -1 Then
                _scrollLeftColumn = _columnMaximums(_horizontalScrollBar.Value)
                RefreshScrolledArea()
                If _autoRedraw Then RedrawGrid(False)
                ' The -1 in the first argument marks the axis that did not change.
                RaiseEvent Scroll(Me, New ScrollEventArgs(-1, _scrollLeftColumn))
            Else
                ' Puts the bar back to the position saved by SyncVerticalScroll after a failed
                ' commit. _scrollLeftColumn is not recomputed in this branch, so the view stays
                ' where it was.
                _horizontalScrollBar.Value = _pendingScrollValue
            End If
        End If
    End Sub
#End Region
#Region "OnVerticalScrollEnter Event"
    Private Sub OnVerticalScrollEnter(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseEnter(e)
    End Sub
#End Region
#Region "OnVerticalScrollLeave Event"
    Private Sub OnVerticalScrollLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseLeave(e)
    End Sub
#End Region
#Region "PaintVerticalBorder Event"
    ''' <summary>
    ''' Draws the frame of _horizontalScrollPanel; nothing is drawn while HorizontalScrollEnabled is
    ''' False.
    ''' </summary>
    Private Sub PaintVerticalBorder(ByVal sender As Object, ByVal e As PaintEventArgs)
        If Not HorizontalScrollEnabled Then Exit Sub
        e.Graphics.Clear(Color.White)
        Select Case _borderStyle
            Case GridBorderStyle.Fixed3D
                ' When VerticalScrollEnabled is True, the right side is left undrawn; it is drawn
                ' only when VerticalScrollEnabled is False.
                If VerticalScrollEnabled Then
                    DrawBorder3D(e.Graphics, _horizontalScrollPanel.ClientRectangle, Border3DStyle.Sunken, Border3DSide.Left Or Border3DSide.Bottom)
                Else
                    DrawBorder3D(e.Graphics, _horizontalScrollPanel.ClientRectangle, Border3DStyle.Sunken, Border3DSide.Left Or Border3DSide.Right Or Border3DSide.Bottom)
                End If
            Case GridBorderStyle.FixedSingle
                If VerticalScrollEnabled Then
                    ' The FixedSingle lines use Bottom - 1 and Right - 1 because ClientRectangle's
                    ' Right and Bottom lie one pixel past the last visible pixel.
                    e.Graphics.DrawLine(Pens.Black, _horizontalScrollPanel.ClientRectangle.Left, _horizontalScrollPanel.ClientRectangle.Top, _horizontalScrollPanel.ClientRectangle.Left, _horizontalScrollPanel.ClientRectangle.Bottom)
                    e.Graphics.DrawLine(Pens.Black, _horizontalScrollPanel.ClientRectangle.Left, _horizontalScrollPanel.ClientRectangle.Bottom - 1, _horizontalScrollPanel.ClientRectangle.Right, _horizontalScrollPanel.ClientRectangle.Bottom - 1)
                Else
                    e.Graphics.DrawLine(Pens.Black, _horizontalScrollPanel.ClientRectangle.Left, _horizontalScrollPanel.ClientRectangle.Top, _horizontalScrollPanel.ClientRectangle.Left, _horizontalScrollPanel.ClientRectangle.Bottom)
                    e.Graphics.DrawLine(Pens.Black, _horizontalScrollPanel.ClientRectangle.Left, _horizontalScrollPanel.ClientRectangle.Bottom - 1, _horizontalScrollPanel.ClientRectangle.Right, _horizontalScrollPanel.ClientRectangle.Bottom - 1)
                    e.Graphics.DrawLine(Pens.Black, _horizontalScrollPanel.ClientRectangle.Right - 1, _horizontalScrollPanel.ClientRectangle.Top, _horizontalScrollPanel.ClientRectangle.Right - 1, _horizontalScrollPanel.ClientRectangle.Bottom)
                End If
        End Select
    End Sub
#End Region
#Region "OnVerticalBarMouseLeave Event"
    Private Sub OnVerticalBarMouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Leaving the bar clears the hover cell without the cursor and timer reset that mouse
        ' movement does.
        ClearHoverCell()
    End Sub
#End Region
#Region "OnVerticalBarEnter Event"
    Private Sub OnVerticalBarEnter(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseEnter(e)
    End Sub
#End Region
#Region "OnVerticalBarLeave Event"
    Private Sub OnVerticalBarLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseLeave(e)
    End Sub
#End Region

#Region "SyncHorizontalScroll Method"
    ''' <summary>
    ''' Mirror of SyncVerticalScroll: after a failed commit it saves the vertical bar's value for
    ''' ApplyHorizontalScroll to restore.
    ''' </summary>
    Private Sub SyncHorizontalScroll()
        _pendingScrollValue = -1
        If Not _isEditing Then
            Focus()
        ElseIf Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
            _pendingScrollValue = _verticalScrollBar.Value
        End If
    End Sub
#End Region
#Region "ResetHoverOnHorizontalMouseMove Event"
    ''' <summary>
    ''' Same reset as ResetHoverOnMouseMove, applied to movement over the other bar.
    ''' </summary>
    Private Sub ResetHoverOnHorizontalMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.None Then
            If Not UseWaitCursor Then Cursor = Cursors.Default
            If _hoverCell.Width <> _emptyIndex Or _hoverCell.Height <> _emptyIndex Then _hoverCell.Width = _emptyIndex : _hoverCell.Height = _emptyIndex : If _autoRedraw Then RedrawGrid(False)
            StopTimer(HoverTimerId) : StopTimer(ToolTipTimerId) : CommentIcon.Visible = False : LastHoverKind = HeaderKind.None : LastHoverCell.Width = -1 : LastHoverCell.Height = -1 : CurrentCell.Width = -1 : CurrentCell.Height = -1
        End If
        ClearHoverCell()
    End Sub
#End Region
#Region "OnHorizontalBarMouseUp Event"
    Private Sub OnHorizontalBarMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        _pendingScrollValue = -1
        ' Clears the held position so the next scroll start and apply act normally again.
        If TimerRunningFlags(_hoverIndex) Then StopTimer(_hoverIndex)
    End Sub
#End Region
#Region "OnHorizontalScrollStart Method"
    Private Sub OnHorizontalScrollStart()
        If _pendingScrollValue = -1 Then
            ' Maps the bar position to a row through _scrollRowMap; bar value 10 gives
            ' _scrollTopRow = _scrollRowMap(10).
            _scrollTopRow = _scrollRowMap(_verticalScrollBar.Value)
            If Not TimerRunningFlags(_hoverIndex) Then StartTimer(_hoverIndex, 50)
        End If
    End Sub
#End Region
#Region "ApplyHorizontalScroll Method"
    Private Sub ApplyHorizontalScroll()
        ' Does nothing when VerticalScrollEnabled is False.
        If VerticalScrollEnabled Then
            If _pendingScrollValue = -1 Then
                _scrollTopRow = _scrollRowMap(_verticalScrollBar.Value)
                RefreshScrolledArea()
                If _autoRedraw Then RedrawGrid(False)
                ' The row is reported, and -1 marks the column axis as unchanged.
                RaiseEvent Scroll(Me, New ScrollEventArgs(_scrollTopRow, -1))
            Else
                ' Restores the saved position without recomputing _scrollTopRow, so the rows shown
                ' stay the same.
                _verticalScrollBar.Value = _pendingScrollValue
            End If
        End If
    End Sub
#End Region
#Region "OnHorizontalScrollEnter Event"
    Private Sub OnHorizontalScrollEnter(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseEnter(e)
    End Sub
#End Region
#Region "OnHorizontalScrollLeave Event"
    Private Sub OnHorizontalScrollLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseLeave(e)
    End Sub
#End Region
#Region "PaintHorizontalBorder Event"
    ''' <summary>
    ''' Draws the frame of _topPanel and exits while VerticalScrollEnabled is False. The bottom edge
    ''' is added only when HorizontalScrollEnabled is False.
    ''' </summary>
    Private Sub PaintHorizontalBorder(ByVal sender As Object, ByVal e As PaintEventArgs)
        If Not VerticalScrollEnabled Then Exit Sub
        e.Graphics.Clear(Color.White)
        Select Case _borderStyle
            Case GridBorderStyle.Fixed3D
                If HorizontalScrollEnabled Then
                    DrawBorder3D(e.Graphics, _topPanel.ClientRectangle, Border3DStyle.Sunken, Border3DSide.Top Or Border3DSide.Right)
                Else
                    DrawBorder3D(e.Graphics, _topPanel.ClientRectangle, Border3DStyle.Sunken, Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom)
                End If
            Case GridBorderStyle.FixedSingle
                If HorizontalScrollEnabled Then
                    e.Graphics.DrawLine(Pens.Black, _topPanel.ClientRectangle.Left, _topPanel.ClientRectangle.Top, _topPanel.ClientRectangle.Right, _topPanel.ClientRectangle.Top)
                    e.Graphics.DrawLine(Pens.Black, _topPanel.ClientRectangle.Right - 1, _topPanel.ClientRectangle.Top, _topPanel.ClientRectangle.Right - 1, _topPanel.ClientRectangle.Bottom)
                Else
                    e.Graphics.DrawLine(Pens.Black, _topPanel.ClientRectangle.Left, _topPanel.ClientRectangle.Top, _topPanel.ClientRectangle.Right, _topPanel.ClientRectangle.Top)
                    e.Graphics.DrawLine(Pens.Black, _topPanel.ClientRectangle.Right - 1, _topPanel.ClientRectangle.Top, _topPanel.ClientRectangle.Right - 1, _topPanel.ClientRectangle.Bottom)
                    ' This bottom line is drawn only when HorizontalScrollEnabled is False,
                    ' matching the Fixed3D branch above.
                    e.Graphics.DrawLine(Pens.Black, _topPanel.ClientRectangle.Left, _topPanel.ClientRectangle.Bottom - 1, _topPanel.ClientRectangle.Right, _topPanel.ClientRectangle.Bottom - 1)
                End If
        End Select
    End Sub
#End Region
#Region "OnHorizontalBarMouseLeave Event"
    Private Sub OnHorizontalBarMouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        ClearHoverCell()
    End Sub
#End Region
#Region "OnHorizontalBarEnter Event"
    Private Sub OnHorizontalBarEnter(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseEnter(e)
    End Sub
#End Region
#Region "OnHorizontalBarLeave Event"
    Private Sub OnHorizontalBarLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseLeave(e)
    End Sub
#End Region

#Region "PaintCornerBorder Event"
    ''' <summary>
    ''' Unlike the scroll-bar panels, the corner is cleared to the system control colour rather than
    ''' white, and it is painted without an enabled check.
    ''' </summary>
    Private Sub PaintCornerBorder(ByVal sender As Object, ByVal e As PaintEventArgs)
        e.Graphics.Clear(Color.FromKnownColor(KnownColor.Control))
        Select Case _borderStyle
            Case GridBorderStyle.Fixed3D
                ' Edges are drawn only when both bars are enabled; otherwise the corner shows just
                ' its background.
                If VerticalScrollEnabled AndAlso HorizontalScrollEnabled Then DrawBorder3D(e.Graphics, _cornerPanel.ClientRectangle, Border3DStyle.Sunken, Border3DSide.Right Or Border3DSide.Bottom)
            Case GridBorderStyle.FixedSingle
                If VerticalScrollEnabled AndAlso HorizontalScrollEnabled Then
                    e.Graphics.DrawLine(Pens.Black, _cornerPanel.ClientRectangle.Right - 1, _cornerPanel.ClientRectangle.Top, _cornerPanel.ClientRectangle.Right - 1, _cornerPanel.ClientRectangle.Bottom)
                    e.Graphics.DrawLine(Pens.Black, _cornerPanel.ClientRectangle.Left, _cornerPanel.ClientRectangle.Bottom - 1, _cornerPanel.ClientRectangle.Right, _cornerPanel.ClientRectangle.Bottom - 1)
                End If
        End Select
    End Sub
#End Region

#Region "OnCornerMouseLeave Event"
    Private Sub OnCornerMouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Leaving the corner clears the hover cell the same way leaving either bar does.
        ClearHoverCell()
    End Sub
#End Region
#Region "OnCornerEnter Event"
    Private Sub OnCornerEnter(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseEnter(e)
    End Sub
#End Region
#Region "OnCornerLeave Event"
    Private Sub OnCornerLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseMouseLeave(e)
    End Sub
#End Region
End Class
