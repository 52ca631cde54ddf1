Imports System.Linq
Imports System.Reflection

''' <summary>
''' Print preview, page setup, print dialog, printing and the about box, opened from a grid on a
''' form as a program opens them; then the page layout rules they rest on. The dialogs are modal:
''' a timer drives them step by step and closes whatever is left open. The print jobs need a
''' printer (.ci/run sets up cups-pdf's PDF printer). Mono's printing services keep the printer
''' list in shared state that other test classes' grids refill at the same time, so these tests
''' run on their own.
''' </summary>
<Collection("Printing")>
Public Class PrintTests

    Private Shared Function ShowGrid(ByVal form As Form, ByVal extraRows As Integer) As grdView
        Dim grid As New grdView()
        grid.Dock = DockStyle.Fill
        form.ClientSize = New Size(400, 300)
        form.Controls.Add(grid)
        For r As Integer = 1 To extraRows
            grid.AddItem("Item " & r & vbTab & r)
        Next
        For r As Integer = 1 To 20
            For c As Integer = 1 To 3
                grid.Cell(r, c).Value = "R" & r & "C" & c
            Next
        Next
        form.Show()
        Application.DoEvents()
        Return grid
    End Function

    ''' <summary>
    ''' Runs open (which shows a modal form) while a timer posts the steps, one a tick, through the
    ''' owner's message queue; a step that opens another modal form lets the following steps run
    ''' inside it. After a failure or the last step, modal forms still open are closed. The first
    ''' failure is rethrown.
    ''' </summary>
    Private Shared Sub WhileModal(ByVal owner As Form, ByVal open As Action, ByVal ParamArray steps As Action())
        Dim failure As Exception = Nothing
        Dim nextStep As Integer
        Dim ticks As Integer
        Dim pending As Boolean
        Using timer As New Timer()
            timer.Interval = 150
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    If pending Then Return
                    If failure Is Nothing AndAlso nextStep < steps.Length Then
                        Dim [step] As Action = steps(nextStep)
                        nextStep += 1
                        pending = True
                        ' Posted, so that a step that shows a modal form does not hold up the timer.
                        owner.BeginInvoke(New MethodInvoker(
                            Sub()
                                pending = False
                                Try
                                    [step]()
                                Catch ex As Exception
                                    If failure Is Nothing Then failure = ex
                                End Try
                            End Sub))
                    ElseIf failure IsNot Nothing OrElse ticks > nextStep + 40 Then
                        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).Reverse().ToList()
                            f.Close()
                        Next
                    End If
                End Sub
            timer.Start()
            open()
            timer.Stop()
        End Using
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Assert.Equal(steps.Length, nextStep)
    End Sub

    Private Shared Function OpenForm(Of T As Form)() As T
        Dim found As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
        Assert.NotNull(found)
        Return found
    End Function

    ''' <summary>Dark pixels in a picture of the control, or of part of a bitmap.</summary>
    Private Shared Function Ink(ByVal bmp As Bitmap, ByVal area As Rectangle) As Integer
        Dim count As Integer
        For x As Integer = Math.Max(area.Left, 0) To Math.Min(area.Right, bmp.Width) - 1
            For y As Integer = Math.Max(area.Top, 0) To Math.Min(area.Bottom, bmp.Height) - 1
                If bmp.GetPixel(x, y).GetBrightness() < 0.4 Then count += 1
            Next
        Next
        Return count
    End Function

    Private Shared Function Snapshot(ByVal control As Control) As Bitmap
        Dim bmp As New Bitmap(control.Width, control.Height)
        control.DrawToBitmap(bmp, New Rectangle(0, 0, control.Width, control.Height))
        Return bmp
    End Function

    Private Shared Function LanguageFile() As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "RenteTiaPrintTests.ini")
        IO.File.WriteAllText(path, "[PrintPreviewDlg]" & vbCrLf & "Caption=Vorschau" & vbCrLf &
                                   "[PageSetupDlg]" & vbCrLf & "Caption=Seite einrichten" & vbCrLf &
                                   "[PrintDlg]" & vbCrLf & "Caption=Drucken" & vbCrLf)
        Return path
    End Function

    <Fact>
    Public Sub PreviewShowsTheGridsPagesAndTurnsThem()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, 100)
            Dim total As Integer = grid.PageSetup.TotalPages
            Dim page1 As Bitmap = Nothing
            Assert.True(total > 1)
            WhileModal(form, Sub() grid.PrintPreview(True, True, 0, 0, 900, 700),
                Sub()
                    Dim preview As PrintPreviewForm = OpenForm(Of PrintPreviewForm)()
                    ' No language file: the code's own captions.
                    Assert.Equal("Print Preview", preview.Text)
                    Assert.Equal("/" & total, preview.PageCountBox.Text)
                    Assert.Equal("1", preview.PageNumberBox.Text)
                    Assert.False(preview.PreviousPageButton.Enabled)
                    page1 = Snapshot(preview.PagePreview)
                    Assert.True(Ink(page1, New Rectangle(0, 0, page1.Width, page1.Height)) > 500)
                    preview.NextPageButton.PerformClick()
                    Assert.Equal("2", preview.PageNumberBox.Text)
                    Assert.True(preview.PreviousPageButton.Enabled)
                    Dim page2 As Bitmap = Snapshot(preview.PagePreview)
                    Assert.NotEqual(Ink(page1, New Rectangle(0, 0, page1.Width, page1.Height)), Ink(page2, New Rectangle(0, 0, page2.Width, page2.Height)))
                    ' Half the zoom, half the page.
                    Dim width As Integer = preview.PagePreview.Width
                    preview.Zoom50Item.PerformClick()
                    Assert.InRange(preview.PagePreview.Width, width \ 2 - 1, width \ 2 + 1)
                    preview.CloseButton.PerformClick()
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub PageSetupOkWritesTheSettingsBackAndTheCancelDoesNot()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, 100)
            Dim total As Integer = grid.PageSetup.TotalPages
            grid.LanguageConfig = LanguageFile()
            WhileModal(form, Sub() grid.PrintPreview(True, True, 0, 0, 900, 700),
                Sub() OpenForm(Of PrintPreviewForm)().PageSetupButton.PerformClick(),
                Sub()
                    Dim setup As PageSetupDialog = OpenForm(Of PageSetupDialog)()
                    Assert.Equal("Seite einrichten", setup.Text)
                    ' The grid's settings are shown: portrait, left 2 cm, top 3 cm.
                    Assert.True(setup.PortraitRadio.Checked)
                    Assert.Equal(2D, setup.FooterMarginBox.Value)
                    Assert.Equal(3D, setup.HeaderMarginBox.Value)
                    setup.LandscapeRadio.Checked = True
                    setup.FooterMarginBox.Value = 1
                    setup.HeaderMarginBox.Value = 1
                    setup.CenterHeaderBox.Text = "Title"
                    setup.OkButton.PerformClick()
                End Sub,
                Sub()
                    Assert.True(grid.PageSetup.Landscape)
                    Assert.Equal(1.0F, grid.PageSetup.LeftMargin)
                    Assert.Equal(1.0F, grid.PageSetup.TopMargin)
                    Assert.Equal("Title", grid.PageSetup.CenterHeader)
                    Dim preview As PrintPreviewForm = OpenForm(Of PrintPreviewForm)()
                    Assert.Equal("Vorschau", preview.Text)
                    Assert.NotEqual("/" & total, preview.PageCountBox.Text)
                    Assert.Equal("/" & grid.PageSetup.TotalPages, preview.PageCountBox.Text)
                    preview.PageSetupButton.PerformClick()
                End Sub,
                Sub()
                    Dim setup As PageSetupDialog = OpenForm(Of PageSetupDialog)()
                    Assert.True(setup.LandscapeRadio.Checked)
                    setup.PortraitRadio.Checked = True
                    setup.CancelButton.PerformClick()
                End Sub,
                Sub()
                    Assert.Equal(0, grid.PageSetupApplied)
                    Assert.True(grid.PageSetup.Landscape)
                    OpenForm(Of PrintPreviewForm)().CloseButton.PerformClick()
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub PrintIsRefusedWithoutAValidKey()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, 0)
            grid.LicenseKey = "ABCDEFGHIJKLMNOPQRST"
            grid.LanguageConfig = LanguageFile()
            WhileModal(form, Sub() grid.PrintPreview(True, True, 0, 0, 900, 700),
                Sub() OpenForm(Of PrintPreviewForm)().PrintButton.PerformClick(),
                Sub()
                    ' The print dialog opens although Mono has no WMI for the printer's status.
                    Dim dialog As PrintDialog = OpenForm(Of PrintDialog)()
                    Assert.Equal("Drucken", dialog.Text)
                    Assert.Contains("PDF", dialog.PrinterComboBox.Items.Cast(Of String)())
                    Assert.Equal(grid.PageSetup.TotalPages.ToString(), dialog.ToPageTextBox.Text)
                    dialog.OkButton.PerformClick()
                End Sub,
                Sub()
                    Dim message As Form = Application.OpenForms.Cast(Of Form)().Last()
                    Assert.Equal("Warning", message.Text)
                    message.Close()
                End Sub,
                Sub() OpenForm(Of PrintPreviewForm)().CloseButton.PerformClick())
            ' The check stopped it before any page was sent.
            Assert.Equal(0, Field(grid, "_lastPage"))
        End Using
    End Sub

    <Fact>
    Public Sub AboutBoxShowsTheVersionUnlicensedAndTheReminderOpensIt()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, 0)
            Dim check As Action =
                Sub()
                    Dim about As AboutForm = OpenForm(Of AboutForm)()
                    Assert.StartsWith("Version: " & GetType(grdView).Assembly.GetName().Version.ToString(), about.VersionLabel.Text)
                    Assert.True(about.UnregisteredLabel.Visible)
                    Assert.True(about.BuyNowLink.Visible)
                    about.OkButton.PerformClick()
                End Sub
            WhileModal(form, Sub() grid.AboutBox(), check)
            ' The idle reminder: every 400th tick of its timer shows the about box while unlicensed.
            Dim tick As MethodInfo = GetType(grdView).GetMethod("ProcessTimerEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim reminder As Object = Field(grid, "_hoverDelayCode")
            WhileModal(form, Sub()
                           For i As Integer = 1 To 400
                               tick.Invoke(grid, New Object() {reminder})
                           Next
                       End Sub, check)
        End Using
    End Sub

    ''' <summary>
    ''' Rows per page follow the printable height: page height (from paper size and orientation)
    ''' less the top and bottom margins; the next page starts at the next row. Margins that leave
    ''' less than 2 cm, and a paper the printer lacks, give no pages and an ErrorInfo.
    ''' </summary>
    <Fact>
    Public Sub PageBreaksFollowMarginsAndPaperSize()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, 200)
            Dim rowHeight As Integer = CInt(GetType(grdView).GetMethod("CellHeight", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {5, 1}))
            Dim dpiY As Single = grid.CreateGraphics().DpiY
            Dim errors As New List(Of Integer)
            AddHandler grid.ErrorInfo, Sub(s, e) errors.Add(e.ErrorCode)

            Dim rowsPerPage As Func(Of Integer) =
                Function()
                    Dim total As Integer = grid.PageSetup.TotalPages
                    Dim pages() As modWin32API.Rect = CType(Field(grid, "_pageBounds"), modWin32API.Rect())
                    Dim across As Integer = 0
                    Do While pages(across).Top = pages(0).Top AndAlso across < total : across += 1 : Loop
                    ' The page below page 1 starts right after it.
                    Assert.Equal(pages(0).Bottom + 1, pages(across).Top)
                    Return pages(0).Bottom - pages(0).Top + 1
                End Function
            Dim expected As Func(Of Integer) =
                Function() CInt(Math.Floor((grid.PageHeightPixels - (grid.PageSetup.TopMargin + grid.PageSetup.BottomMargin) / 2.54 * dpiY) / rowHeight))

            ' rowsPerPage lays the pages out; expected reads the page size that layout used.
            Dim portrait As Integer = rowsPerPage()
            Assert.Equal(expected(), portrait)
            grid.PageSetup.TopMargin = 8
            Dim rows As Integer = rowsPerPage()
            Assert.Equal(expected(), rows)
            Assert.True(rows < portrait)
            grid.PageSetup.TopMargin = 3
            grid.PageSetup.Landscape = True
            rows = rowsPerPage()
            Assert.Equal(expected(), rows)
            Assert.True(grid.PageHeightPixels < grid.PageWidthPixels)
            grid.PageSetup.PaperSize = New Printing.PaperSize("Custom Size", 400, 1100)
            rows = rowsPerPage()
            Assert.Equal(expected(), rows)
            Assert.Empty(errors)

            ' 4 in wide in landscape is 10.16 cm high: 6 + 3 cm margins leave less than 2 cm.
            grid.PageSetup.TopMargin = 6
            Assert.Equal(0, grid.PageSetup.TotalPages)
            Assert.Equal(616, errors.Last())
            grid.PageSetup.PaperSize = New Printing.PaperSize() With {.RawKind = Printing.PaperKind.JapanesePostcard}
            Assert.Equal(0, grid.PageSetup.TotalPages)
            Assert.Equal(613, errors.Last())
        End Using
    End Sub

    ''' <summary>
    ''' The print range limits the paged rows and columns; title rows and columns print on every
    ''' page and the paged range starts after them; a range whose end is before its start gives no
    ''' pages.
    ''' </summary>
    <Fact>
    Public Sub PrintRangeAndTitlesChooseThePagedCells()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, 200)
            Dim errors As New List(Of Integer)
            AddHandler grid.ErrorInfo, Sub(s, e) errors.Add(e.ErrorCode)
            Dim page As Func(Of Integer, modWin32API.Rect) = Function(i) CType(Field(grid, "_pageBounds"), modWin32API.Rect())(i)

            With grid.PageSetup
                .PrintRowsFrom = 10
                .PrintRowsTo = 20
                .PrintColumnsFrom = 2
                .PrintColumnsTo = 3
                Assert.Equal(1, .TotalPages)
                Assert.Equal(10, page(0).Top)
                Assert.Equal(20, page(0).Bottom)
                Assert.Equal(2, page(0).Left)
                Assert.Equal(3, page(0).Right)

                ' Two title rows (1 and 2) and one title column (1) come first; the range follows.
                .PrintRowsFrom = 0
                .PrintTitleRows = 2
                .PrintTitleColumns = 1
                Assert.Equal(1, .TotalPages)
                Assert.Equal(3, page(0).Top)
                Assert.Equal(2, page(0).Left)
                Assert.Empty(errors)

                .PrintRowsFrom = 30
                Assert.Equal(0, .TotalPages)
                Assert.Equal(617, errors.Last())
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Header texts hang from the header margin and footer texts stand on the footer margin, at
    ''' the left, centre or right of the printable width; nothing is drawn there without them.
    ''' </summary>
    <Fact>
    Public Sub HeaderAndFooterTextsArePlacedInTheirMargins()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, 0)
            Dim dpiY As Single = grid.CreateGraphics().DpiY
            Dim draw As Func(Of Bitmap) =
                Function()
                    Assert.True(grid.PageSetup.TotalPages > 0)
                    Dim bmp As New Bitmap(grid.PageWidthPixels, grid.PageHeightPixels)
                    Using g As Graphics = Graphics.FromImage(bmp)
                        grid.DrawPrintPage(g, 1, 100, 1)
                    End Using
                    Return bmp
                End Function
            Dim plain As Bitmap = draw()
            Dim w As Integer = grid.PageWidthPixels
            Dim h As Integer = grid.PageHeightPixels
            Dim topBand As New Rectangle(0, 0, w, CInt(3 / 2.54 * dpiY))
            Dim bottomBand As New Rectangle(0, h - CInt(3 / 2.54 * dpiY), w, CInt(3 / 2.54 * dpiY))
            Dim headerLine As Integer = CInt(2 / 2.54 * dpiY)
            Assert.Equal(0, Ink(plain, topBand))
            Assert.Equal(0, Ink(plain, bottomBand))

            grid.PageSetup.CenterHeader = "CENTRE"
            grid.PageSetup.RightFooter = "RIGHT"
            grid.PageSetup.LeftFooter = "LEFT"
            Dim page As Bitmap = draw()
            ' The centre header starts below the header margin, around the middle of the page.
            Assert.Equal(0, Ink(page, New Rectangle(0, 0, w, headerLine - 1)))
            Assert.True(Ink(page, New Rectangle(w \ 2 - 40, headerLine, 80, 20)) > 0)
            Assert.Equal(0, Ink(page, New Rectangle(0, topBand.Top, w \ 3, topBand.Height)))
            ' The footers end above the footer margin, one at each side.
            Assert.Equal(0, Ink(page, New Rectangle(0, h - headerLine + 1, w, headerLine - 1)))
            Assert.True(Ink(page, New Rectangle(0, h - headerLine - 20, w \ 3, 20)) > 0)
            Assert.True(Ink(page, New Rectangle(w - w \ 3, h - headerLine - 20, w \ 3, 20)) > 0)
            Assert.Equal(0, Ink(page, New Rectangle(w \ 3, bottomBand.Top, w \ 3, bottomBand.Height)))
        End Using
    End Sub

End Class

<CollectionDefinition("Printing", DisableParallelization:=True)>
Public Class PrintingCollection
End Class
