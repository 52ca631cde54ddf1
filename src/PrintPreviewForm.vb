''' <summary>
''' Shows one page of a grid's print output, zoomed and scrollable, for review before printing. The
''' grid draws the page into an off-screen buffer, and that buffer is copied onto a page control
''' placed inside a panel with a shadow behind it. ShowForGrid must run before any handler that
''' reads grid, because it is the only place grid is set. It sets captions and window size, resets
''' to page 1 at 100%, and calls RefreshPreview. RefreshPreview sizes the page from the grid's pixel
''' dimensions and zoomRate, reallocates the buffer, lays out the scrollbars and draws. Wheel, drag
''' and scrollbar input only change scrollbar values, whose ValueChanged handlers move the page
''' control.
''' </summary>
Friend Class PrintPreviewForm
    ' +------+
    ' |定数等|
    ' +------+
    Private grid As grdView
    ' +--------------------------+
    ' |印刷イメージ用バックバッファ|
    ' +--------------------------+
    Private bufferContext As BufferedGraphicsContext
    ''' <summary>
    ''' Always sized to the current PagePreview. RefreshPreview disposes and replaces it on every
    ''' zoom or page setup change. Page handlers draw into its Graphics with grid.DrawPrintPage, and
    ''' Render copies the result to the screen.
    ''' </summary>
    Private backBuffer As BufferedGraphics
    ' +-----------------------+
    ' |ドラッグ開始デバイス座標|
    ' +-----------------------+
    Private isDragging As Boolean
    ''' <summary>
    ''' Holds screen coordinates from Control.MousePosition, not PagePreview coordinates. After each
    ''' processed move it is reset to the current position, so each move scrolls by the distance
    ''' since the last processed move.
    ''' </summary>
    Private dragStartPoint As Point
    ' +----------------------------+
    ' |プレビュー中ページ番号／倍率|
    ' +----------------------------+
    Private currentPage As Integer
    ''' <summary>
    ''' A percentage: 100 is actual size. PagePreview is grid.PageWidthPixels by
    ''' grid.PageHeightPixels multiplied by zoomRate / 100.
    ''' </summary>
    Private zoomRate As Integer
    '---------------------------------------------------------------
    '機能      : インスタンスメソッド
    '---------------------------------------------------------------
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'バックバッファ生成！
        bufferContext = BufferedGraphicsManager.Current
        ' The shared context's MaximumBuffer is raised to one pixel more than the page in each
        ' direction before allocating, so the page-sized buffer fits within its limit.
        bufferContext.MaximumBuffer = New Size(PagePreview.Width + 1, PagePreview.Height + 1)
        ' At this point PagePreview still has its designer size. The first RefreshPreview replaces
        ' this buffer with one sized from the grid.
        backBuffer = bufferContext.Allocate(PagePreview.CreateGraphics(), New Rectangle(0, 0, PagePreview.Width, PagePreview.Height))

    End Sub
    '---------------------------------------------------------------
    '機能      : イベントハンドラ
    '---------------------------------------------------------------
    Private Sub PrintPreviewForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        ' Releases whichever buffer the constructor or the latest RefreshPreview allocated.
        backBuffer.Dispose()
        backBuffer = Nothing
    End Sub
    ''' <summary>
    ''' Lays out the scrollbars and panel around the toolbar, then repeats RefreshPreview's
    ''' centering rule. It neither reallocates nor redraws, and it keeps the current scroll values
    ''' instead of resetting them to 0.
    ''' </summary>
    Private Sub PrintPreviewForm_Resize(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.SuspendLayout()
        ' +--------------+
        ' |縦スクロール |
        ' +--------------+
        VerticalScrollBar.Top = ToolBar.Height
        VerticalScrollBar.Left = Me.ClientRectangle.Width - VerticalScrollBar.Width
        ' The height is only assigned when it would not be negative. A window shorter than the
        ' toolbar plus the scrollbar keeps the previous height.
        If Me.ClientRectangle.Height - ToolBar.Height - HorizontalScrollBar.Height >= 0 Then
            VerticalScrollBar.Height = Me.ClientRectangle.Height - ToolBar.Height - HorizontalScrollBar.Height
        End If
        ' +--------------+
        ' |横スクロール |
        ' +--------------+
        HorizontalScrollBar.Top = Me.ClientRectangle.Height - HorizontalScrollBar.Height
        HorizontalScrollBar.Left = 0
        If Me.ClientRectangle.Width - VerticalScrollBar.Width >= 0 Then
            HorizontalScrollBar.Width = Me.ClientRectangle.Width - VerticalScrollBar.Width
        End If
        ' +--------------------+
        ' |プレビュー描画領域 |
        ' +--------------------+
        PreviewPanel.Left = 0
        PreviewPanel.Top = ToolBar.Height
        ' The panel is 2 pixels wider and taller than the space between the bars, so it reaches
        ' slightly under the vertical and horizontal scrollbars.
        PreviewPanel.Width = HorizontalScrollBar.Width + 2
        PreviewPanel.Height = VerticalScrollBar.Height + 2
        ' +----------------------------+
        ' |印刷可能エリア表示の中央配置|
        ' +----------------------------+
        If PreviewPanel.ClientRectangle.Width - PagePreview.Width > 40 Then
            PagePreview.Left = (PreviewPanel.ClientRectangle.Width - PagePreview.Width) / 2
            HorizontalScrollBar.Enabled = False
            HorizontalScrollBar.Value = 0
        Else
            HorizontalScrollBar.Enabled = True
            HorizontalScrollBar.Mininum = 0
            HorizontalScrollBar.Maxinum = 40 + PagePreview.Width - PreviewPanel.ClientRectangle.Width
            HorizontalScrollBar.SmallChange = 4
            ' LargeChange is the visible width less one margin, but never more than Maxinum.
            ' Continuing the example, 780 >= 240, so LargeChange is 240.
            If (PreviewPanel.ClientRectangle.Width - 20) >= HorizontalScrollBar.Maxinum Then
                HorizontalScrollBar.LargeChange = HorizontalScrollBar.Maxinum
            Else
                HorizontalScrollBar.LargeChange = PreviewPanel.ClientRectangle.Width - 20
            End If
            ' Uses the existing scroll value, so a resize keeps the scrolled position instead of
            ' jumping back to the top-left margin.
            PagePreview.Left = 20 - HorizontalScrollBar.Value
        End If
        ' Same centering and scroll-range rule as the horizontal case, applied to heights and Top.
        If PreviewPanel.ClientRectangle.Height - PagePreview.Height > 40 Then
            PagePreview.Top = (PreviewPanel.ClientRectangle.Height - PagePreview.Height) / 2
            VerticalScrollBar.Enabled = False
            VerticalScrollBar.Value = 0
        Else
            VerticalScrollBar.Enabled = True
            VerticalScrollBar.Mininum = 0
            VerticalScrollBar.Maxinum = 40 + PagePreview.Height - PreviewPanel.ClientRectangle.Height
            VerticalScrollBar.SmallChange = 4
            If PreviewPanel.ClientRectangle.Height - 20 >= VerticalScrollBar.Maxinum Then
                VerticalScrollBar.LargeChange = VerticalScrollBar.Maxinum
            Else
                VerticalScrollBar.LargeChange = PreviewPanel.ClientRectangle.Height - 20
            End If
            PagePreview.Top = 20 - VerticalScrollBar.Value
        End If
        ' The shadow is the same size as the page, offset 3 pixels right and down, and follows
        ' every move of the page.
        ShadowPage.Left = PagePreview.Left + 3
        ShadowPage.Top = PagePreview.Top + 3
        Me.ResumeLayout()

    End Sub
    ''' <summary>
    ''' Only the vertical bar reacts to the wheel, by a fixed 10 per event whatever the size of
    ''' Delta. A positive Delta lowers Value, which shows the upper part of the page. Zero or
    ''' negative raises it. Both directions are clamped to Mininum and Maxinum, and nothing happens
    ''' while the bar is disabled.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseWheel(e)
        If e.Delta > 0 Then
            If VerticalScrollBar.Enabled Then
                If VerticalScrollBar.Value - 10 > VerticalScrollBar.Mininum Then
                    VerticalScrollBar.Value = VerticalScrollBar.Value - 10
                Else
                    VerticalScrollBar.Value = VerticalScrollBar.Mininum
                End If
            End If
        Else
            If VerticalScrollBar.Enabled Then
                If VerticalScrollBar.Value + 10 < VerticalScrollBar.Maxinum Then
                    VerticalScrollBar.Value = VerticalScrollBar.Value + 10
                Else
                    VerticalScrollBar.Value = VerticalScrollBar.Maxinum
                End If
            End If
        End If
    End Sub
    '---------------------------------------------------------------
    '機能      : インターフェイス
    '---------------------------------------------------------------
    Public Sub ShowForGrid(ByRef objGrid As grdView, _
                   ByVal bShowPrintButton As Boolean, _
                   ByVal bShowPageSetupButton As Boolean, _
                   ByVal intLeft As Integer, _
                   ByVal intTop As Integer, _
                   ByVal intWidth As Integer, _
                   ByVal intHeight As Integer)
        ' Stored for the lifetime of the form. All later handlers use this reference.
        grid = objGrid

        Me.SuspendLayout()
        ' Each caption comes from GetProfileString with the section "PrintPreviewDlg", a key, an
        ' English default and grid.LanguageConfig.
        Me.Text = GetProfileString("PrintPreviewDlg", "Caption", "Print Preview", grid.LanguageConfig)
        PrintButton.Text = GetProfileString("PrintPreviewDlg", "Print", "Print", grid.LanguageConfig)
        PageSetupButton.Text = GetProfileString("PrintPreviewDlg", "PageSetup", "PageSetup", grid.LanguageConfig)
        ZoomActualItem.Text = GetProfileString("PrintPreviewDlg", "ActualSize", "Actual Size", grid.LanguageConfig)
        ZoomFitItem.Text = GetProfileString("PrintPreviewDlg", "FitWindow", "Fit Window", grid.LanguageConfig)
        CloseButton.Text = GetProfileString("PrintPreviewDlg", "Close", "Close", grid.LanguageConfig)
        ' These branches only hide buttons. With both flags True nothing is changed, so both
        ' buttons keep their designer visibility.
        If Not bShowPrintButton And Not bShowPageSetupButton Then
            PrintButton.Visible = False
            PageSetupButton.Visible = False
        ElseIf Not bShowPrintButton And bShowPageSetupButton Then
            PrintButton.Visible = False
        ElseIf bShowPrintButton And Not bShowPageSetupButton Then
            PageSetupButton.Visible = False
        End If
        ' Shown next to the page box, for example "/5" for a five-page grid.
        PageCountBox.Text = "/" & grid.PageCount
        ' A zero or negative width or height maximizes the window, and intLeft and intTop are then
        ' ignored.
        If intWidth <= 0 Or intHeight <= 0 Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.Left = intLeft
            Me.Top = intTop
            Me.Width = intWidth
            Me.Height = intHeight
        End If
        ' zoomRate and currentPage must be set before RefreshPreview, which reads both to size and
        ' draw the page.
        ZoomDropDown.Text = "100%"
        PageNumberBox.Text = 1
        zoomRate = 100
        currentPage = 1
        RefreshPreview()

        ' Rule for the navigation buttons: both are off when grid.PageCount is 1 or less; Previous is off
        ' on page 1; Next is off on page grid.PageCount. The same block appears in three handlers and
        ' must be kept in sync.
        If grid.PageCount <= 1 Then
            PreviousPageButton.Enabled = False
            NextPageButton.Enabled = False
        ElseIf currentPage = 1 Then
            PreviousPageButton.Enabled = False
            NextPageButton.Enabled = True
        ElseIf currentPage = grid.PageCount Then
            PreviousPageButton.Enabled = True
            NextPageButton.Enabled = False
        Else
            PreviousPageButton.Enabled = True
            NextPageButton.Enabled = True
        End If

        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Returns the 1-based page that was last drawn, as changed by the navigation buttons, page
    ''' entry and page setup.
    ''' </summary>
    Public Function getCurrentPage() As Integer
        Return currentPage
    End Function
    ''' <summary>
    ''' Moves the page only while the bar is enabled. When the page is centered, the layout code
    ''' disables the bar before setting Value to 0, so this handler leaves the centered Left alone.
    ''' </summary>
    Private Sub HorizontalScrollBar_ValueChanged() Handles HorizontalScrollBar.ValueChanged
        If HorizontalScrollBar.Enabled Then
            PagePreview.Left = 20 - HorizontalScrollBar.Value
            ShadowPage.Left = PagePreview.Left + 3
        End If
    End Sub
    ''' <summary>
    ''' Scrolling moves the page with the same placement as a value change.
    ''' </summary>
    Private Sub HorizontalScrollBar_Scroll() Handles HorizontalScrollBar.Scroll
        HorizontalScrollBar_ValueChanged()
    End Sub
    ''' <summary>
    ''' Only the left button starts a drag. The start point is taken in screen coordinates, and the
    ''' drag cursor is loaded as a resource through Cursor(Type, String).
    ''' </summary>
    Private Sub PagePreview_MouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PagePreview.MouseDown
        If e.Button() = Windows.Forms.MouseButtons.Left Then
            isDragging = True
            dragStartPoint = Control.MousePosition
            PagePreview.Cursor = New Cursor(Me.GetType(), "Cursor2.cur")
        End If
    End Sub
    ''' <summary>
    ''' While dragging, the page follows the mouse. Moving right lowers the horizontal value, which
    ''' raises Left. Example: value 100 and a 15 pixel move right give value 85, so Left goes from
    ''' -80 to -65. Each axis is clamped to Mininum and Maxinum and skipped while its bar is
    ''' disabled.
    ''' </summary>
    Private Sub PagePreview_MouseMove(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PagePreview.MouseMove
        ' Static, so it keeps the time of the last processed move across calls.
        Static lastTick As Integer
        Dim mousePos As Point
        Dim intX As Integer

        If isDragging Then
            intX = GetTickCount() - lastTick
            ' Moves that come less than 30 ticks after the last processed one return early without
            ' updating dragStartPoint. Their motion is not lost: it adds into the next processed
            ' move.
            If intX < 30 Then
                Exit Sub
            End If
            lastTick = GetTickCount()
            mousePos = Control.MousePosition
            If mousePos.X > dragStartPoint.X Then
                If HorizontalScrollBar.Enabled Then
                    If HorizontalScrollBar.Value - (mousePos.X - dragStartPoint.X) > HorizontalScrollBar.Mininum Then
                        HorizontalScrollBar.Value = HorizontalScrollBar.Value - (mousePos.X - dragStartPoint.X)
                    Else
                        HorizontalScrollBar.Value = HorizontalScrollBar.Mininum
                    End If
                End If
            ElseIf mousePos.X < dragStartPoint.X Then
                If HorizontalScrollBar.Enabled Then
                    If HorizontalScrollBar.Value + (dragStartPoint.X - mousePos.X) < HorizontalScrollBar.Maxinum Then
                        HorizontalScrollBar.Value = HorizontalScrollBar.Value + (dragStartPoint.X - mousePos.X)
                    Else
                        HorizontalScrollBar.Value = HorizontalScrollBar.Maxinum
                    End If
                End If
            End If
            If mousePos.Y > dragStartPoint.Y Then
                If VerticalScrollBar.Enabled Then
                    If VerticalScrollBar.Value - (mousePos.Y - dragStartPoint.Y) > VerticalScrollBar.Mininum Then
                        VerticalScrollBar.Value = VerticalScrollBar.Value - (mousePos.Y - dragStartPoint.Y)
                    Else
                        VerticalScrollBar.Value = VerticalScrollBar.Mininum
                    End If
                End If
            ElseIf mousePos.Y < dragStartPoint.Y Then
                If VerticalScrollBar.Enabled Then
                    If VerticalScrollBar.Value + (dragStartPoint.Y - mousePos.Y) < VerticalScrollBar.Maxinum Then
                        VerticalScrollBar.Value = VerticalScrollBar.Value + (dragStartPoint.Y - mousePos.Y)
                    Else
                        VerticalScrollBar.Value = VerticalScrollBar.Maxinum
                    End If
                End If
            End If
            ' Rebases the start point so the next move scrolls only by the new distance.
            dragStartPoint = mousePos
        Else
            ' When not dragging, every mouse move loads the hover cursor afresh.
            PagePreview.Cursor = New Cursor(Me.GetType(), "Cursor1.cur")
        End If
    End Sub
    ''' <summary>
    ''' Ends the drag and restores the hover cursor. A release with no drag in progress changes
    ''' nothing.
    ''' </summary>
    Private Sub PagePreview_MouseUp(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PagePreview.MouseUp
        If isDragging Then
            isDragging = False
            PagePreview.Cursor = New Cursor(Me.GetType(), "Cursor1.cur")
        End If
    End Sub
    Private Sub VerticalScrollBar_ValueChanged() Handles VerticalScrollBar.ValueChanged
        If VerticalScrollBar.Enabled Then
            PagePreview.Top = 20 - VerticalScrollBar.Value
            ShadowPage.Top = PagePreview.Top + 3
        End If
    End Sub
    Private Sub VerticalScrollBar_Scroll() Handles VerticalScrollBar.Scroll
        VerticalScrollBar_ValueChanged()
    End Sub
    ''' <summary>
    ''' Selecting all of the text lets a typed page number replace the old one.
    ''' </summary>
    Private Sub PageNumberBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles PageNumberBox.Enter
        PageNumberBox.SelectionStart = 0
        PageNumberBox.SelectionLength = PageNumberBox.Text.Length
    End Sub
    ''' <summary>
    ''' Digits and backspace pass through. Backspace falls into an empty branch, so Handled stays
    ''' False. Enter commits the number, and every other key is suppressed by setting Handled.
    ''' </summary>
    Private Sub PageNumberBox_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PageNumberBox.KeyPress
        Dim keyCode As Integer

        keyCode = Asc(e.KeyChar)
        If keyCode >= Asc("0"c) AndAlso keyCode <= Asc("9"c) Then
            Exit Sub
        ElseIf keyCode = Asc(Chr(8)) Then
        ElseIf keyCode = Asc(Chr(13)) Then  'VK_RETURN
            ' Val gives 0 for empty or non-numeric text, so such input falls outside 1 to grid.PageCount
            ' and reverts to the current page.
            If Val(PageNumberBox.Text) < 1 Or Val(PageNumberBox.Text) > grid.PageCount Then
                ' An out-of-range entry puts back the current page and selects it for retyping.
                ' Nothing is redrawn.
                PageNumberBox.Text = currentPage
                PageNumberBox.SelectionStart = 0
                PageNumberBox.SelectionLength = PageNumberBox.Text.Length
            Else
                PageNumberBox.SelectionStart = 0
                PageNumberBox.SelectionLength = PageNumberBox.Text.Length
                ' Redraws only when the page actually changes. The buffer is reused because
                ' neither the zoom nor the page size changed.
                If currentPage <> Val(PageNumberBox.Text) Then
                    currentPage = Val(PageNumberBox.Text)
                    grid.DrawPrintPage(backBuffer.Graphics, currentPage, zoomRate, 1)
                    backBuffer.Render(PagePreview.CreateGraphics)
                End If
                If grid.PageCount <= 1 Then
                    PreviousPageButton.Enabled = False
                    NextPageButton.Enabled = False
                ElseIf currentPage = 1 Then
                    PreviousPageButton.Enabled = False
                    NextPageButton.Enabled = True
                ElseIf currentPage = grid.PageCount Then
                    PreviousPageButton.Enabled = True
                    NextPageButton.Enabled = False
                Else
                    PreviousPageButton.Enabled = True
                    NextPageButton.Enabled = True
                End If
            End If
        Else
            e.Handled = True
        End If
    End Sub
    '---------------------------------------------------------------
    '機能      : メニューコマンド
    '---------------------------------------------------------------
    Private Sub RefreshPreview()
        ' Rebuilds everything that depends on the page size: control sizes, the buffer, centering,
        ' scroll ranges and the drawing. Unlike the Resize handler, it resets both scroll values
        ' to 0, so every zoom or page setup change starts at the top-left.
        Dim scale As Single

        ' Example: zoomRate 75 gives 0.75, so an 800 by 1000 page becomes 600 by 750.
        scale = zoomRate / 100
        ' Both controls stay hidden while they are resized and moved, and are shown again only
        ' after the new page has been drawn.
        PagePreview.Visible = False
        ShadowPage.Visible = False
        ' The preview's width comes from grid.PageWidthPixels and its height from grid.PageHeightPixels, scaled by zoomRate /
        ' 100 and rounded to whole pixels.
        PagePreview.Width = grid.PageWidthPixels * scale
        PagePreview.Height = grid.PageHeightPixels * scale
        bufferContext.MaximumBuffer = New Size(PagePreview.Width + 1, PagePreview.Height + 1)
        ' The old buffer no longer matches the page size, so it is released before a new one is
        ' allocated.
        If Not backBuffer Is Nothing Then
            backBuffer.Dispose()
            backBuffer = Nothing
        End If
        backBuffer = bufferContext.Allocate(PagePreview.CreateGraphics(), New Rectangle(0, 0, PagePreview.Width, PagePreview.Height))
        ShadowPage.Width = PagePreview.Width
        ShadowPage.Height = PagePreview.Height

        If PreviewPanel.ClientRectangle.Width - PagePreview.Width > 40 Then
            PagePreview.Left = (PreviewPanel.ClientRectangle.Width - PagePreview.Width) / 2
            HorizontalScrollBar.Enabled = False
            HorizontalScrollBar.Value = 0
        Else
            ' Left is set directly, so the page starts at the 20 pixel margin whether or not
            ' setting Value raises ValueChanged.
            PagePreview.Left = 20
            HorizontalScrollBar.Enabled = True
            HorizontalScrollBar.Mininum = 0
            HorizontalScrollBar.Maxinum = 40 + PagePreview.Width - PreviewPanel.ClientRectangle.Width
            HorizontalScrollBar.SmallChange = 4
            If PreviewPanel.ClientRectangle.Width - 20 >= HorizontalScrollBar.Maxinum Then
                HorizontalScrollBar.LargeChange = HorizontalScrollBar.Maxinum
            Else
                HorizontalScrollBar.LargeChange = PreviewPanel.ClientRectangle.Width - 20
            End If
            HorizontalScrollBar.Value = 0
        End If
        If PreviewPanel.ClientRectangle.Height - PagePreview.Height > 40 Then
            ' The difference is halved and rounds on assignment to Top. Example: panel 900 and
            ' page 750 give 75.
            PagePreview.Top = (CInt(PreviewPanel.ClientRectangle.Height) - CInt(PagePreview.Height)) / 2
            VerticalScrollBar.Enabled = False
            VerticalScrollBar.Value = 0
        Else
            PagePreview.Top = 20
            VerticalScrollBar.Enabled = True
            VerticalScrollBar.Mininum = 0
            VerticalScrollBar.Maxinum = 40 + PagePreview.Height - PreviewPanel.ClientRectangle.Height
            VerticalScrollBar.SmallChange = 4
            If PreviewPanel.ClientRectangle.Height - 20 >= VerticalScrollBar.Maxinum Then
                VerticalScrollBar.LargeChange = VerticalScrollBar.Maxinum
            Else
                VerticalScrollBar.LargeChange = PreviewPanel.ClientRectangle.Height - 20
            End If
            VerticalScrollBar.Value = 0
        End If
        ShadowPage.Left = PagePreview.Left + 3
        ShadowPage.Top = PagePreview.Top + 3
        ' Drawing happens only after the buffer is allocated and the controls are placed. Render
        ' then puts the result on screen at once, without waiting for a Paint.
        grid.DrawPrintPage(backBuffer.Graphics, currentPage, zoomRate, 1)
        backBuffer.Render(PagePreview.CreateGraphics)
        PagePreview.Visible = True
        ShadowPage.Visible = True
    End Sub
    ''' <summary>
    ''' Moves focus to the page box, whose Enter handler selects its text.
    ''' </summary>
    Private Sub PageCountBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageCountBox.Click
        PageNumberBox.Focus()
    End Sub
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Relies on this button being disabled on page 1, so currentPage does not drop below 1. It
    ''' redraws into the existing buffer because the size is unchanged.
    ''' </summary>
    Private Sub PreviousPageButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviousPageButton.Click
        currentPage = currentPage - 1
        If currentPage = 1 Then
            PreviousPageButton.Enabled = False
        End If
        NextPageButton.Enabled = True
        ' Keeps the page box in step with the button navigation.
        PageNumberBox.Text = currentPage
        grid.DrawPrintPage(backBuffer.Graphics, currentPage, zoomRate, 1)
        backBuffer.Render(PagePreview.CreateGraphics)
    End Sub
    Private Sub NextPageButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextPageButton.Click
        currentPage = currentPage + 1
        ' Next is disabled on reaching grid.PageCount, so currentPage cannot pass it through this button.
        If currentPage = grid.PageCount Then
            NextPageButton.Enabled = False
        End If
        PreviousPageButton.Enabled = True
        PageNumberBox.Text = currentPage
        grid.DrawPrintPage(backBuffer.Graphics, currentPage, zoomRate, 1)
        backBuffer.Render(PagePreview.CreateGraphics)
    End Sub
    Private Sub PageSetupButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageSetupButton.Click
        Dim settings As System.Drawing.Printing.PrinterSettings = New System.Drawing.Printing.PrinterSettings

        ' Stops with a message if no printer is installed, before the printer name is checked.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then     'インストール済みプリンタの数で判別
            MsgBox("No available printer detected.", MsgBoxStyle.Critical, "RenteTia")
            Exit Sub
        End If

        settings.PrinterName = grid.PrinterName
        ' If the grid's stored printer is not valid, grid.PrinterName is replaced with the printer
        ' a new PrintDocument starts with, which is the system default printer.
        If settings.IsValid = False Then        'インストール済み、且つＯＫ状態であればTRUEを返す
            Dim document As System.Drawing.Printing.PrintDocument = New System.Drawing.Printing.PrintDocument

            grid.PrinterName = document.PrinterSettings.PrinterName
        End If

        ' The settings dialog is loaded from the grid before it is shown modally, and it writes
        ' its results back to the grid.
        My.Forms.PageSetupDialog.LoadGridSettings(grid)

        My.Forms.PageSetupDialog.ShowDialog()

        ' When grid.PageSetupApplied or grid.PageCount is 0 after the dialog, the preview is left exactly as it
        ' was.
        If grid.PageSetupApplied = 0 Then
            Exit Sub
        End If
        If grid.PageCount = 0 Then
            Exit Sub
        End If
        ' Updated before RefreshPreview because page setup can change the page count.
        PageCountBox.Text = "/" & grid.PageCount
        ' Page setup can reduce grid.PageCount, so the current page is clamped to the new last page.
        If currentPage > grid.PageCount Then
            currentPage = grid.PageCount
        End If
        PageNumberBox.Text = currentPage
        ' Page setup can change the page size, so the buffer and layout are rebuilt rather than
        ' only redrawn.
        RefreshPreview()
        If grid.PageCount <= 1 Then
            PreviousPageButton.Enabled = False
            NextPageButton.Enabled = False
        ElseIf currentPage = 1 Then
            PreviousPageButton.Enabled = False
            NextPageButton.Enabled = True
        ElseIf currentPage = grid.PageCount Then
            PreviousPageButton.Enabled = True
            NextPageButton.Enabled = False
        Else
            PreviousPageButton.Enabled = True
            NextPageButton.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Each fixed zoom item sets the label and zoomRate and then calls RefreshPreview, which
    ''' resizes, scrolls back to the top-left and redraws.
    ''' </summary>
    Private Sub Zoom25Item_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Zoom25Item.Click
        ZoomDropDown.Text = "25%"
        zoomRate = 25
        RefreshPreview()
    End Sub
    Private Sub Zoom40Item_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Zoom40Item.Click
        ZoomDropDown.Text = "40%"
        zoomRate = 40
        RefreshPreview()
    End Sub
    Private Sub Zoom50Item_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Zoom50Item.Click
        ZoomDropDown.Text = "50%"
        zoomRate = 50
        RefreshPreview()
    End Sub
    Private Sub Zoom75Item_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Zoom75Item.Click
        ZoomDropDown.Text = "75%"
        zoomRate = 75
        RefreshPreview()
    End Sub
    Private Sub ZoomActualItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomActualItem.Click
        ZoomDropDown.Text = "100%"
        zoomRate = 100
        RefreshPreview()
    End Sub
    ''' <summary>
    ''' Zoom levels above 100 produce a page larger than the grid's pixel size, and usually turn
    ''' scrolling on.
    ''' </summary>
    Private Sub Zoom150Item_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Zoom150Item.Click
        ZoomDropDown.Text = "150%"
        zoomRate = 150
        RefreshPreview()
    End Sub
    Private Sub Zoom200Item_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Zoom200Item.Click
        ZoomDropDown.Text = "200%"
        zoomRate = 200
        RefreshPreview()
    End Sub
    ''' <summary>
    ''' Chooses the larger zoom at which the whole page still fits the panel in both directions.
    ''' </summary>
    Private Sub ZoomFitItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomFitItem.Click
        Dim intX As Integer
        Dim intY As Integer

        ' The / is floating-point division, and the result rounds on assignment to Integer. For
        ' example, a 600 by 500 panel with grid.PageWidthPixels 800 and grid.PageHeightPixels 1000 gives intX 69 and intY 45,
        ' so the zoom is 45%. Fifty pixels are reserved in each direction.
        intX = (PreviewPanel.Width - 50) / grid.PageWidthPixels * 100
        intY = (PreviewPanel.Height - 50) / grid.PageHeightPixels * 100
        If intX < intY Then
            zoomRate = intX
        Else
            zoomRate = intY
        End If
        ' The lower limit of 25 matches the smallest fixed item. There is no upper limit: a 1000
        ' pixel wide panel with a page 300 pixels wide gives 950 / 300 * 100, which rounds to 317.
        If zoomRate < 25 Then
            zoomRate = 25
        End If
        ' The label shows the computed percentage, which may not match any fixed zoom item.
        ZoomDropDown.Text = zoomRate.ToString & "%"
        RefreshPreview()
    End Sub
    ''' <summary>
    ''' Checks that a printer exists, then hands the grid to the print dialog. The preview is not
    ''' refreshed afterwards.
    ''' </summary>
    Private Sub PrintButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrintButton.Click

        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then     'インストール済みプリンタの数で判別
            MsgBox("No available printer detected.", MsgBoxStyle.Critical, "RenteTia")
            Exit Sub
        End If

        My.Forms.PrintDialog.LoadGrid(grid)

        My.Forms.PrintDialog.ShowDialog()
    End Sub
    ''' <summary>
    ''' Repaints the page control from the existing buffer, so uncovering or moving PagePreview does
    ''' not call grid.DrawPrintPage.
    ''' </summary>
    Private Sub PagePreview_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PagePreview.Paint
        ' The content changes only where grid.DrawPrintPage redraws the buffer. This handler just puts the
        ' current buffer on screen.
        backBuffer.Render(e.Graphics)
    End Sub
End Class
