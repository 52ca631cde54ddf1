' Shows and edits a grid's print settings. LoadGridSettings copies the grid's orientation, paper,
' scaling, print range, margins, centring and header/footer text and fonts into the form's
' controls. OkButton_Click validates those controls and writes them back to the same grid object.
' LoadGridSettings must run before the form is used, because every other handler reads _grid or
' _printerSettings, which it fills. The paper combo's items mirror the printer's paper list index
' for index, plus one extra last entry for a custom size, and the orientation and combo handlers
' rely on that alignment to show the width and height in centimetres. PageSetupApplied is set to 0
' on load and to 1 only after OK passes its checks, so the caller can tell whether anything was
' applied.
Imports System.Drawing.Printing

Partial Friend Class PageSetupDialog
	Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Grid whose settings are read on load and written on OK; it is assigned only by
  ''' LoadGridSettings.
  ''' </summary>
  Dim _grid As grdView
  ''' <summary>
  ''' Printer whose paper list fills the paper combo; its PaperSizes item i corresponds to combo
  ''' item i, which the handlers use to look up sizes by SelectedIndex.
  ''' </summary>
  Dim _printerSettings As New PrinterSettings

  ''' <summary>
  ''' Fills every control from the grid and localises the captions; call it once before showing the
  ''' form. SuspendLayout and ResumeLayout bracket the whole body, so the many text and value
  ''' changes cause a single layout pass.
  ''' </summary>
  Public Sub LoadGridSettings(ByRef grid As grdView)
  SuspendLayout()
  _grid = grid
  ' Reset here so the flag only becomes 1 if OK succeeds during this showing of the dialog.
  _grid.PageSetupApplied = 0

  'Set language
  PageTab.Text = GetProfileString("PageSetupDlg", "Page", "Page", _grid.LanguageConfig)
  ' Each caption comes from the PageSetupDlg section of the grid's language configuration, with
  ' the third argument as the fallback text; labels that sit next to inputs get a colon appended.
  MarginsTab.Text = GetProfileString("PageSetupDlg", "Margins", "Margins", _grid.LanguageConfig)
  HeaderFooterTab.Text = GetProfileString("PageSetupDlg", "HeaderFooter", "Header/Footer", _grid.LanguageConfig)
  Text = GetProfileString("PageSetupDlg", "Caption", "Page Setup", _grid.LanguageConfig)

  OrientationLabel.Text = GetProfileString("PageSetupDlg", "Orientation", "Orientation", _grid.LanguageConfig)
  PortraitRadio.Text = GetProfileString("PageSetupDlg", "Portrait", "Portrait", _grid.LanguageConfig)
  LandscapeRadio.Text = GetProfileString("PageSetupDlg", "Landscape", "Landscape", _grid.LanguageConfig)
  PaperSizeLabel.Text = GetProfileString("PageSetupDlg", "PaperSize", "PaperSize", _grid.LanguageConfig)
  SizeLabel.Text = GetProfileString("PageSetupDlg", "Size", "Size", _grid.LanguageConfig) + ":"
  WidthLabel.Text = GetProfileString("PageSetupDlg", "Width", "Width", _grid.LanguageConfig) + ":"
  HeightLabel.Text = GetProfileString("PageSetupDlg", "Height", "Height", _grid.LanguageConfig) + ":"
  ScalingLabel.Text = GetProfileString("PageSetupDlg", "Scaling", "Scaling", _grid.LanguageConfig)
  AdjustToLabel.Text = GetProfileString("PageSetupDlg", "AdjustTo", "Adjust to", _grid.LanguageConfig) + ":"
  NormalSizeLabel.Text = GetProfileString("PageSetupDlg", "NormalSize", "% normal size", _grid.LanguageConfig)
  FitPaperCheck.Text = GetProfileString("PageSetupDlg", "FitPaper", "Fit Paper", _grid.LanguageConfig)

  PrintTitlesLabel.Text = GetProfileString("PageSetupDlg", "PrintTitles", "Print Titles", _grid.LanguageConfig)
  TitleRowsLabel.Text = GetProfileString("PageSetupDlg", "TitleRows", "Title Rows", _grid.LanguageConfig) + ":"
  TitleColumnsLabel.Text = GetProfileString("PageSetupDlg", "TitleColumns", "Title Columns", _grid.LanguageConfig) + ":"
  PrintAreaLabel.Text = GetProfileString("PageSetupDlg", "PrintArea", "Print Area", _grid.LanguageConfig)
  RowsFromLabel.Text = GetProfileString("PageSetupDlg", "RowsFrom", "Rows from", _grid.LanguageConfig) + ":"
  ColumnsFromLabel.Text = GetProfileString("PageSetupDlg", "ColumnsFrom", "Columns from", _grid.LanguageConfig) + ":"
  PrintLabel.Text = GetProfileString("PageSetupDlg", "Print", "Print", _grid.LanguageConfig)
  PrintFixedRowCheck.Text = GetProfileString("PageSetupDlg", "PrintFixedRow", "Print FixedRow", _grid.LanguageConfig)
  PrintFixedColumnCheck.Text = GetProfileString("PageSetupDlg", "PrintFixedColumn", "Print FixedColumn", _grid.LanguageConfig)
  BlackAndWhiteCheck.Text = GetProfileString("PageSetupDlg", "BlackAndWhite", "Black and White", _grid.LanguageConfig)
  PrintGridlinesCheck.Text = GetProfileString("PageSetupDlg", "PrintGridlines", "Print Gridlines", _grid.LanguageConfig)

  LeftLabel.Text = GetProfileString("PageSetupDlg", "Left", "Left", _grid.LanguageConfig) + ":"
  TopLabel.Text = GetProfileString("PageSetupDlg", "Top", "Top", _grid.LanguageConfig) + ":"
  RightLabel.Text = GetProfileString("PageSetupDlg", "Right", "Right", _grid.LanguageConfig) + ":"
  BottomLabel.Text = GetProfileString("PageSetupDlg", "Bottom", "Bottom", _grid.LanguageConfig) + ":"
  HeaderLabel.Text = GetProfileString("PageSetupDlg", "Header", "Header", _grid.LanguageConfig) + ":"
  FooterLabel.Text = GetProfileString("PageSetupDlg", "Footer", "Footer", _grid.LanguageConfig) + ":"
  CenterOnPageLabel.Text = GetProfileString("PageSetupDlg", "CenterOnPage", "Center on page", _grid.LanguageConfig)
  CenterHorizontallyCheck.Text = GetProfileString("PageSetupDlg", "CenteredHorizontally", "Centered Horizontally", _grid.LanguageConfig)
  CenterVerticallyCheck.Text = GetProfileString("PageSetupDlg", "CenteredVertically", "Centered Vertically", _grid.LanguageConfig)

  LeftHeaderLabel.Text = GetProfileString("PageSetupDlg", "LeftHeader", "Left Header", _grid.LanguageConfig) + ":"
  CenterHeaderLabel.Text = GetProfileString("PageSetupDlg", "CenterHeader", "Center Header", _grid.LanguageConfig) + ":"
  RightHeaderLabel.Text = GetProfileString("PageSetupDlg", "RightHeader", "Right Header", _grid.LanguageConfig) + ":"
  LeftFooterLabel.Text = GetProfileString("PageSetupDlg", "LeftFooter", "Left Footer", _grid.LanguageConfig) + ":"
  CenterFooterLabel.Text = GetProfileString("PageSetupDlg", "CenterFooter", "Center Footer", _grid.LanguageConfig) + ":"
  RightFooterLabel.Text = GetProfileString("PageSetupDlg", "RightFooter", "Right Footer", _grid.LanguageConfig) + ":"

  Dim i As Integer
  Dim j As Integer
  Dim currentKind As PaperKind

  Dim fontCaption As String
  ' One caption is read once and shared by all six font buttons.
  fontCaption = GetProfileString("PageSetupDlg", "Font", "Font", _grid.LanguageConfig)
  LeftFooterFontButton.Text = fontCaption
  LeftHeaderFontButton.Text = fontCaption
  CenterHeaderFontButton.Text = fontCaption
  RightFooterFontButton.Text = fontCaption
  RightHeaderFontButton.Text = fontCaption
  CenterFooterFontButton.Text = fontCaption

  OkButton.Text = GetProfileString("PageSetupDlg", "OK", "&OK", _grid.LanguageConfig)
  CancelButton.Text = GetProfileString("PageSetupDlg", "Cancel", "&Cancel", _grid.LanguageConfig)

  ' Orientation is set before the paper combo is filled, so the SelectedIndexChanged handler fired
  ' by the SelectedIndex assignment below already sees the right radio and swaps width and height
  ' for landscape.
  If _grid.Landscape = False Then
   PortraitRadio.Checked = True
  Else
   LandscapeRadio.Checked = True
  End If
  PaperSizeCombo.Items.Clear()
  _printerSettings.PrinterName = _grid.PrinterName
  currentKind = _grid.PaperSize.Kind
  ' i counts printer papers as they are added, and j remembers the index of the one whose Kind
  ' matches the grid's paper; if none matches, j stays 0 and the first paper is selected.
  i = 0
  j = 0
  ' With an invalid printer no papers are listed, which leaves only the custom entry at index 0,
  ' so that index is both j and the last index.
  If _printerSettings.IsValid = True Then
   For Each paper As PaperSize In _printerSettings.PaperSizes
    PaperSizeCombo.Items.Add(paper.PaperName)
    If paper.Kind = currentKind Then
     j = i
    End If
    i = i + 1
   Next
  End If
  ' The custom entry is added last, and that is how every handler recognises it: SelectedIndex =
  ' Items.Count - 1.
  PaperSizeCombo.Items.Add("Custom Size")
  If currentKind = PaperKind.Custom Then
   PaperSizeCombo.SelectedIndex = PaperSizeCombo.Items.Count - 1
   ' PaperSize dimensions are in hundredths of an inch; multiplying by 25.4 / 1000 gives
   ' centimetres, so 850 becomes 21.59. For the custom entry the combo handler only enables the
   ' boxes, so these values come from the grid's own size.
   WidthBox.Text = _grid.PaperSize.Width * 25.4 / 1000
   HeightBox.Text = _grid.PaperSize.Height * 25.4 / 1000
  Else
   PaperSizeCombo.SelectedIndex = j
  End If

  ' Assigning FitPaperCheck next fires FitPaperCheck_CheckStateChanged whenever its state changes,
  ' which locks the zoom box when fit-to-paper is on.
  ZoomBox.Value = _grid.ZoomPercent
  FitPaperCheck.Checked = _grid.FitPaper
  TitleRowsBox.Value = _grid.PrintTitleRows
  TitleColumnsBox.Value = _grid.PrintTitleColumns
  FirstRowBox.Text = _grid.PrintRowsFrom
  LastRowBox.Text = _grid.PrintRowsTo
  FirstColumnBox.Text = _grid.PrintColumnsFrom
  LastColumnBox.Text = _grid.PrintColumnsTo

  ' The disabled boxes below show 0; the grid keeps its own values until OkButton_Click.
  If _grid.PrintRowsTo = _grid.RowCount Then
   FirstRowBox.Text = "0"
   LastRowBox.Text = "0"
   TitleRowsBox.Value = 0

   FirstRowBox.Enabled = False
   LastRowBox.Enabled = False
   TitleRowsBox.Enabled = False
  End If

  If _grid.FixedCols = _grid.ColCount Then
   FirstColumnBox.Text = "0"
   LastColumnBox.Text = "0"
   TitleColumnsBox.Value = 0

   FirstColumnBox.Enabled = False
   LastColumnBox.Enabled = False
   TitleColumnsBox.Enabled = False
  End If

  PrintFixedRowCheck.Checked = _grid.PrintFixedRow
  PrintFixedColumnCheck.Checked = _grid.PrintFixedColumn
  BlackAndWhiteCheck.Checked = _grid.BlackAndWhite
  PrintGridlinesCheck.Checked = _grid.PrintGridlines

  ' The margin boxes do not match the grid properties by name. FooterMarginBox holds the left
  ' margin, HeaderMarginBox the top, BottomMarginBox the right, LeftMarginBox the bottom,
  ' RightMarginBox the header margin and TopMarginBox the footer margin. OkButton_Click writes
  ' them back with the same pairing.
  FooterMarginBox.Value = _grid.LeftMargin
  HeaderMarginBox.Value = _grid.TopMargin
  BottomMarginBox.Value = _grid.RightMargin
  LeftMarginBox.Value = _grid.BottomMargin
  RightMarginBox.Value = _grid.HeaderMargin
  TopMarginBox.Value = _grid.FooterMargin

  CenterHorizontallyCheck.Checked = _grid.CenterHorizontally
  CenterVerticallyCheck.Checked = _grid.CenterVertically

  ' Fonts are cloned so that font edits in the dialog do not touch the grid's font objects until
  ' OK, which clones them back.
  With LeftHeaderBox
   .Text = _grid.LeftHeaderText
   .Font = _grid.LeftHeaderFont.Clone
  End With

  With CenterHeaderBox
   .Text = _grid.CenterHeaderText
   .Font = _grid.CenterHeaderFont.Clone
  End With

  With RightHeaderBox
   .Text = _grid.RightHeaderText
   .Font = _grid.RightHeaderFont.Clone
  End With

  With LeftFooterBox
   .Text = _grid.LeftFooterText
   .Font = _grid.LeftFooterFont.Clone
  End With

  With CenterFooterBox
   .Text = _grid.CenterFooterText
   .Font = _grid.CenterFooterFont.Clone
  End With

  With RightFooterBox
   .Text = _grid.RightFooterText
   .Font = _grid.RightFooterFont.Clone
  End With


  ResumeLayout()
 End Sub

 ''' <summary>
 ''' In landscape the printer paper's height is shown as the width and its width as the height. The
 ''' custom entry is skipped so a user-typed size is kept. The combo index is used directly as the
 ''' PaperSizes index.
 ''' </summary>
 Private Sub LandscapeRadio_CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles LandscapeRadio.CheckedChanged
  If LandscapeRadio.Checked = True AndAlso PaperSizeCombo.SelectedIndex <> PaperSizeCombo.Items.Count - 1 Then
   WidthBox.Text = _printerSettings.PaperSizes.Item(PaperSizeCombo.SelectedIndex).Height * 25.4 / 1000
   HeightBox.Text = _printerSettings.PaperSizes.Item(PaperSizeCombo.SelectedIndex).Width * 25.4 / 1000
  End If
 End Sub

 ''' <summary>
 ''' In portrait the printer paper's dimensions are shown as they are, converted to centimetres.
 ''' </summary>
 Private Sub PortraitRadio_CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles PortraitRadio.CheckedChanged
  If PortraitRadio.Checked = True AndAlso PaperSizeCombo.SelectedIndex <> PaperSizeCombo.Items.Count - 1 Then
   WidthBox.Text = _printerSettings.PaperSizes.Item(PaperSizeCombo.SelectedIndex).Width * 25.4 / 1000
   HeightBox.Text = _printerSettings.PaperSizes.Item(PaperSizeCombo.SelectedIndex).Height * 25.4 / 1000
  End If
 End Sub

 ''' <summary>
 ''' The custom entry unlocks the size boxes for typing. Any printer paper fills them from its own
 ''' size, swapped in landscape, and locks them so the size written on OK matches the chosen paper.
 ''' </summary>
 Private Sub PaperSizeCombo_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles PaperSizeCombo.SelectedIndexChanged
  If PaperSizeCombo.SelectedIndex = PaperSizeCombo.Items.Count - 1 Then
   WidthBox.Enabled = True
   HeightBox.Enabled = True
  Else
   If PortraitRadio.Checked = True Then
    WidthBox.Text = _printerSettings.PaperSizes.Item(PaperSizeCombo.SelectedIndex).Width * 25.4 / 1000
    HeightBox.Text = _printerSettings.PaperSizes.Item(PaperSizeCombo.SelectedIndex).Height * 25.4 / 1000
   Else
    WidthBox.Text = _printerSettings.PaperSizes.Item(PaperSizeCombo.SelectedIndex).Height * 25.4 / 1000
    HeightBox.Text = _printerSettings.PaperSizes.Item(PaperSizeCombo.SelectedIndex).Width * 25.4 / 1000
   End If
   WidthBox.Enabled = False
   HeightBox.Enabled = False
  End If
 End Sub

 ''' <summary>
 ''' Selecting all the text on entry lets a typed value replace the old one instead of being
 ''' appended to it.
 ''' </summary>
 Private Sub HeightBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles HeightBox.Enter
  HeightBox.SelectionStart = 0
  HeightBox.SelectionLength = Len(HeightBox.Text)
 End Sub

 Private Sub HeightBox_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles HeightBox.KeyPress
  ' Only digits (48 to 57), Backspace (8) and a single period (46) get through. Setting Handled
  ' drops every other key, and it also drops a period when the text already contains one.
  Select Case Asc(e.KeyChar)
   Case 48 To 57, 8
    'Digits 0..9, BackSpace
   Case 46
    '.-sign
    If InStr(1, HeightBox.Text, ".") > 0 Then e.Handled = True
   Case Else
    e.Handled = True
  End Select
 End Sub

 Private Sub WidthBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles WidthBox.Enter
  WidthBox.SelectionStart = 0
  WidthBox.SelectionLength = Len(WidthBox.Text)
 End Sub

 Private Sub WidthBox_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles WidthBox.KeyPress
  ' Uses the same filter as the height box, so the width accepts one decimal period.
  Select Case Asc(e.KeyChar)
   Case 48 To 57, 8
    'Digits 0..9, BackSpace
   Case 46
    '.-sign
    If InStr(1, WidthBox.Text, ".") > 0 Then e.Handled = True
   Case Else
    e.Handled = True
  End Select
 End Sub

 Private Sub FirstRowBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles FirstRowBox.Enter
  FirstRowBox.SelectionStart = 0
  FirstRowBox.SelectionLength = Len(FirstRowBox.Text)
 End Sub

 Private Sub FirstRowBox_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FirstRowBox.KeyPress
  ' Range boxes take whole numbers only: digits and Backspace are allowed, and a period is
  ' refused.
  Select Case Asc(e.KeyChar)
   Case 48 To 57, 8
    'Digits 0..9, BackSpace
   Case Else
    e.Handled = True
  End Select
 End Sub

 Private Sub LastRowBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles LastRowBox.Enter
  LastRowBox.SelectionStart = 0
  LastRowBox.SelectionLength = Len(LastRowBox.Text)
 End Sub

 Private Sub LastRowBox_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LastRowBox.KeyPress
  ' The last-row box uses the same digits-only filter as the first-row box.
  Select Case Asc(e.KeyChar)
   Case 48 To 57, 8
    'Digits 0..9, BackSpace
   Case Else
    e.Handled = True
  End Select
 End Sub

 Private Sub FirstColumnBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles FirstColumnBox.Enter
  FirstColumnBox.SelectionStart = 0
  FirstColumnBox.SelectionLength = Len(FirstColumnBox.Text)
 End Sub

 Private Sub FirstColumnBox_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FirstColumnBox.KeyPress
  ' Column range boxes use the same digits-only filter as the row boxes.
  Select Case Asc(e.KeyChar)
   Case 48 To 57, 8
    'Digits 0..9, BackSpace
   Case Else
    e.Handled = True
  End Select
 End Sub

 Private Sub LastColumnBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles LastColumnBox.Enter
  LastColumnBox.SelectionStart = 0
  LastColumnBox.SelectionLength = Len(LastColumnBox.Text)
 End Sub

 Private Sub LastColumnBox_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LastColumnBox.KeyPress
  Select Case Asc(e.KeyChar)
   Case 48 To 57, 8
    'Digits 0..9, BackSpace
   Case Else
    e.Handled = True
  End Select
 End Sub

 Private Sub HeaderMarginBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles HeaderMarginBox.Enter
  ' This box holds the grid's top margin, so the top preview line turns black while it has focus;
  ' Leave restores the light grey RGB(192, 192, 192).
  TopMarginLine.BackColor = System.Drawing.Color.Black
 End Sub

 Private Sub HeaderMarginBox_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles HeaderMarginBox.Leave
  TopMarginLine.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(192, 192, 192))
 End Sub

 Private Sub FooterMarginBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles FooterMarginBox.Enter
  ' This box holds the grid's left margin, so it highlights the left preview line.
  LeftMarginLine.BackColor = System.Drawing.Color.Black
 End Sub

 Private Sub FooterMarginBox_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles FooterMarginBox.Leave
  LeftMarginLine.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(192, 192, 192))
 End Sub

 Private Sub BottomMarginBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles BottomMarginBox.Enter
  ' This box holds the grid's right margin, so it highlights the right preview line.
  RightMarginLine.BackColor = System.Drawing.Color.Black
 End Sub

 Private Sub BottomMarginBox_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles BottomMarginBox.Leave
  RightMarginLine.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(192, 192, 192))
 End Sub

 Private Sub LeftMarginBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles LeftMarginBox.Enter
  ' This box holds the grid's bottom margin, so it highlights the bottom preview line.
  BottomMarginLine.BackColor = System.Drawing.Color.Black
 End Sub

 Private Sub LeftMarginBox_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles LeftMarginBox.Leave
  BottomMarginLine.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(192, 192, 192))
 End Sub

 Private Sub RightMarginBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles RightMarginBox.Enter
  ' This box holds the grid's header margin, so it highlights the header preview line.
  HeaderMarginLine.BackColor = System.Drawing.Color.Black
 End Sub

 Private Sub RightMarginBox_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles RightMarginBox.Leave
  HeaderMarginLine.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(192, 192, 192))
 End Sub

 Private Sub TopMarginBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TopMarginBox.Enter
  ' This box holds the grid's footer margin, so it highlights the footer preview line.
  FooterMarginLine.BackColor = System.Drawing.Color.Black
 End Sub

 Private Sub TopMarginBox_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TopMarginBox.Leave
  FooterMarginLine.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(192, 192, 192))
 End Sub

 Private Sub CenterHorizontallyCheck_CheckStateChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CenterHorizontallyCheck.CheckStateChanged
  If CenterHorizontallyCheck.CheckState = CheckState.Checked Then
   ' Centres the preview picture between the left and right margin lines. With LeftMarginLine.Left
   ' 10, RightMarginLine.Right 110 and a picture 40 wide, Left = 10 + (100 - 40) / 2 = 40. When
   ' unchecked, the picture snaps back to the left line.
   PagePreviewPicture.Left = LeftMarginLine.Left + (RightMarginLine.Right - LeftMarginLine.Left - PagePreviewPicture.Width) / 2
  Else
   PagePreviewPicture.Left = LeftMarginLine.Left
  End If
 End Sub

 Private Sub CenterVerticallyCheck_CheckStateChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CenterVerticallyCheck.CheckStateChanged
  If CenterVerticallyCheck.CheckState = CheckState.Checked Then
   ' Applies the same centring on the vertical axis, between the top and bottom margin lines.
   PagePreviewPicture.Top = TopMarginLine.Top + (BottomMarginLine.Bottom - TopMarginLine.Top - PagePreviewPicture.Height) / 2
  Else
   PagePreviewPicture.Top = TopMarginLine.Top
  End If
 End Sub

 ''' <summary>
 ''' Runs every check first and exits on any error with the form still open, so nothing is written
 ''' to the grid unless all checks pass. It then copies each control into the grid, sets
 ''' PageSetupApplied to 1 and closes.
 ''' </summary>
 Private Sub OkButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
  ' The From/To comparison runs only under the same condition that left the row boxes enabled on
  ' load, because the grid value has not been changed yet. Val of empty text gives 0.
  If _grid.PrintRowsTo <> _grid.RowCount Then
   If Val(FirstRowBox.Text) > Val(LastRowBox.Text) Then
    MsgBox("The 'From' value cannot be greater than the 'To' value.", MsgBoxStyle.Critical, "RenteTia")
    LastRowBox.Focus()
    Exit Sub
   End If
  End If

  If _grid.FixedCols <> _grid.ColCount Then
   If Val(FirstColumnBox.Text) > Val(LastColumnBox.Text) Then
    MsgBox("The 'From' value cannot be greater than the 'To' value.", MsgBoxStyle.Critical, "RenteTia")
    LastColumnBox.Focus()
    Exit Sub
   End If
  End If

  ' Val reads only a period as the decimal separator, but the size text built from a number on
  ' load may contain the current culture's comma, so commas are replaced first. The width left
  ' after the values in FooterMarginBox and BottomMarginBox, which hold the grid's left and right
  ' margins, must be at least 2; for example, 21.59 - 10 - 10 = 1.59 is refused.
  If Val(Replace(WidthBox.Text, ",", ".")) - FooterMarginBox.Value - BottomMarginBox.Value < 2 Then
   MsgBox("Settings you chose for the left and right margins are too large for the page width.", MsgBoxStyle.Critical, "RenteTia")
   Exit Sub
  End If

  ' Applies the same check to the height, using HeaderMarginBox and LeftMarginBox, which hold the
  ' grid's top and bottom margins.
  If Val(Replace(HeightBox.Text, ",", ".")) - HeaderMarginBox.Value - LeftMarginBox.Value < 2 Then
   MsgBox("Settings you chose for the top and bottom margins are too large for the page height.", MsgBoxStyle.Critical, "RenteTia")
   Exit Sub
  End If

  ' Landscape is stored as the opposite of the portrait radio.
  _grid.Landscape = IIf(PortraitRadio.Checked = True, False, True)
  If PaperSizeCombo.SelectedIndex = PaperSizeCombo.Items.Count - 1 Then
   _grid.PaperSize.RawKind = PaperKind.Custom
   ' The typed centimetres are converted back to hundredths of an inch, so 21.59 * 1000 / 25.4
   ' gives 850.
   _grid.PaperSize = New PaperSize("Custom Size", Val(Replace(WidthBox.Text, ",", ".")) * 1000 / 25.4, Val(Replace(HeightBox.Text, ",", ".")) * 1000 / 25.4)
  Else
   ' The printer paper is taken from the same index as the selected combo item.
   _grid.PaperSize = _printerSettings.PaperSizes.Item(PaperSizeCombo.SelectedIndex)
  End If

  _grid.ZoomPercent = ZoomBox.Value
  _grid.FitPaper = FitPaperCheck.Checked
  _grid.PrintTitleRows = TitleRowsBox.Value
  _grid.PrintTitleColumns = TitleColumnsBox.Value

  ' The From row is kept only if it is at least 0 and below the row count, or below the row count
  ' minus one when the grid has a new-entry row; otherwise it is stored as 0. With RowCount 11 and
  ' HasNewRow, 10 is out of range and becomes 0.
  If Val(FirstRowBox.Text) >= 0 And Val(FirstRowBox.Text) < IIf(_grid.HasNewRow = True, _grid.RowCount - 1, _grid.RowCount) Then
   _grid.PrintRowsFrom = Val(FirstRowBox.Text)
  Else
   _grid.PrintRowsFrom = 0
  End If

  ' The To row follows the same rule, checked independently of From.
  If Val(LastRowBox.Text) >= 0 And Val(LastRowBox.Text) < IIf(_grid.HasNewRow = True, _grid.RowCount - 1, _grid.RowCount) Then
   _grid.PrintRowsTo = Val(LastRowBox.Text)
  Else
   _grid.PrintRowsTo = 0
  End If

  ' Column bounds are checked against ColCount with no new-row adjustment; out-of-range values
  ' become 0.
  If Val(FirstColumnBox.Text) >= 0 And Val(FirstColumnBox.Text) < _grid.ColCount Then
   _grid.PrintColumnsFrom = Val(FirstColumnBox.Text)
  Else
   _grid.PrintColumnsFrom = 0
  End If

  If Val(LastColumnBox.Text) >= 0 And Val(LastColumnBox.Text) < _grid.ColCount Then
   _grid.PrintColumnsTo = Val(LastColumnBox.Text)
  Else
   _grid.PrintColumnsTo = 0
  End If

  _grid.PrintFixedRow = PrintFixedRowCheck.Checked
  _grid.PrintFixedColumn = PrintFixedColumnCheck.Checked
  _grid.BlackAndWhite = BlackAndWhiteCheck.Checked
  _grid.PrintGridlines = PrintGridlinesCheck.Checked

  _grid.CenterHorizontally = CenterHorizontallyCheck.Checked
  _grid.CenterVertically = CenterVerticallyCheck.Checked

  ' Margins are written back with the same box-to-property pairing used on load.
  _grid.LeftMargin = FooterMarginBox.Value
  _grid.TopMargin = HeaderMarginBox.Value
  _grid.RightMargin = BottomMarginBox.Value
  _grid.BottomMargin = LeftMarginBox.Value
  _grid.HeaderMargin = RightMarginBox.Value
  _grid.FooterMargin = TopMarginBox.Value

  ' Each header and footer gets its text and a clone of its box's font, so later changes to the
  ' dialog's fonts do not reach the grid.
  _grid.LeftHeaderText = LeftHeaderBox.Text
  _grid.LeftHeaderFont = LeftHeaderBox.Font.Clone
  _grid.CenterHeaderText = CenterHeaderBox.Text
  _grid.CenterHeaderFont = CenterHeaderBox.Font.Clone
  _grid.RightHeaderText = RightHeaderBox.Text
  _grid.RightHeaderFont = RightHeaderBox.Font.Clone
  _grid.LeftFooterText = LeftFooterBox.Text
  _grid.LeftFooterFont = LeftFooterBox.Font.Clone
  _grid.CenterFooterText = CenterFooterBox.Text
  _grid.CenterFooterFont = CenterFooterBox.Font.Clone
  _grid.RightFooterText = RightFooterBox.Text
  _grid.RightFooterFont = RightFooterBox.Font.Clone

  ' Only this path sets the flag to 1; CancelButton_Click just closes and leaves it at 0.
  _grid.PageSetupApplied = 1
  Close()
 End Sub

 Private Sub CancelButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
  Close()
 End Sub

 ''' <summary>
 ''' Each font button seeds the shared _fontDialog with a copy of one box's font, shows it, and then
 ''' copies the dialog's font back into that box. The buttons are wired as coded: this one edits
 ''' LeftHeaderBox.
 ''' </summary>
 Private Sub LeftFooterFontButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles LeftFooterFontButton.Click
  _fontDialog.Font = LeftHeaderBox.Font.Clone
  _fontDialog.ShowDialog()
  LeftHeaderBox.Font = _fontDialog.Font.Clone
 End Sub

 ''' <summary>
 ''' This button edits CenterHeaderBox.
 ''' </summary>
 Private Sub LeftHeaderFontButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles LeftHeaderFontButton.Click
  _fontDialog.Font = CenterHeaderBox.Font.Clone
  _fontDialog.ShowDialog()
  CenterHeaderBox.Font = _fontDialog.Font.Clone
 End Sub

 ''' <summary>
 ''' This button edits RightHeaderBox.
 ''' </summary>
 Private Sub CenterHeaderFontButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CenterHeaderFontButton.Click
  _fontDialog.Font = RightHeaderBox.Font.Clone
  _fontDialog.ShowDialog()
  RightHeaderBox.Font = _fontDialog.Font.Clone
 End Sub

 ''' <summary>
 ''' This button edits LeftFooterBox.
 ''' </summary>
 Private Sub RightFooterFontButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles RightFooterFontButton.Click
  _fontDialog.Font = LeftFooterBox.Font.Clone
  _fontDialog.ShowDialog()
  LeftFooterBox.Font = _fontDialog.Font.Clone
 End Sub

 ''' <summary>
 ''' This button edits CenterFooterBox.
 ''' </summary>
 Private Sub RightHeaderFontButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles RightHeaderFontButton.Click
  _fontDialog.Font = CenterFooterBox.Font.Clone
  _fontDialog.ShowDialog()
  CenterFooterBox.Font = _fontDialog.Font.Clone
 End Sub

 ''' <summary>
 ''' This button edits RightFooterBox.
 ''' </summary>
 Private Sub CenterFooterFontButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CenterFooterFontButton.Click
  _fontDialog.Font = RightFooterBox.Font.Clone
  _fontDialog.ShowDialog()
  RightFooterBox.Font = _fontDialog.Font.Clone
 End Sub

 ''' <summary>
 ''' Fit-to-paper takes over from the zoom percentage, so the zoom box is locked while it is
 ''' checked; its value is still saved on OK.
 ''' </summary>
 Private Sub FitPaperCheck_CheckStateChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles FitPaperCheck.CheckStateChanged
  If FitPaperCheck.CheckState = CheckState.Checked Then
   ZoomBox.Enabled = False
  Else
   ZoomBox.Enabled = True
  End If
 End Sub
End Class
