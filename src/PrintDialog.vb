''' <summary>
''' Lets the user choose a printer, page range, number of copies and collation for a grid, then
''' passes those choices to the grid's PrintPages. LoadGrid must run first: it stores the grid in
''' m_Grid, which every handler reads, sets the captions from the grid's language settings and lists
''' the installed printers. Choosing a printer writes its name back to the grid and fills the
''' status, type, location and comment labels from a WMI query. The radio buttons enable the page
''' boxes only for a custom range, and OK checks that range before printing and closing.
''' </summary>
Friend Class PrintDialog
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Set by LoadGrid and read by every handler below; it is the grid whose printer and pages this
	''' dialog works on.
	''' </summary>
	Private m_Grid As grdView

    Public Sub LoadGrid(ByRef grid As grdView)

        SuspendLayout()

        ' Stays 0 when no installed printer matches the grid's PrinterName, so the first listed
        ' printer becomes the default choice.
        Dim m_IndxSelectPrinter As Integer = 0

        Dim printDoc As New System.Drawing.Printing.PrintDocument

        Dim currentPrinter As String

        m_Grid = grid

        ''GET Propered Language
        Me.Text = GetProfileString("PrintDlg", "Caption", "Print", m_Grid.LanguageConfig)
        ' Each caption is read with GetProfileString from the PrintDlg section of the grid's
        ' LanguageConfig, which is also given the English text shown; the field labels get a colon
        ' appended.
        PrinterGroup.Text = GetProfileString("PrintDlg", "Printer", "Printer", m_Grid.LanguageConfig)
        NameLabel.Text = GetProfileString("PrintDlg", "Name", "Name", m_Grid.LanguageConfig) & ":"
        StatusLabel.Text = GetProfileString("PrintDlg", "Status", "Status", m_Grid.LanguageConfig) & ":"
        TypeLabel.Text = GetProfileString("PrintDlg", "Type", "Type", m_Grid.LanguageConfig) & ":"
        WhereLabel.Text = GetProfileString("PrintDlg", "Where", "Where", m_Grid.LanguageConfig) & ":"
        CommentLabel.Text = GetProfileString("PrintDlg", "Comment", "Comment", m_Grid.LanguageConfig) & ":"
        RangeGroup.Text = GetProfileString("PrintDlg", "PrintRange", "Print range", m_Grid.LanguageConfig)
        AllRadio.Text = GetProfileString("PrintDlg", "All", "All", m_Grid.LanguageConfig)
        CurrentPageRadio.Text = GetProfileString("PrintDlg", "CurrentPage", "Current page", m_Grid.LanguageConfig)
        PagesFromRadio.Text = GetProfileString("PrintDlg", "PagesFrom", "Pages from", m_Grid.LanguageConfig)
        CopiesGroup.Text = GetProfileString("PrintDlg", "Copies", "Copies", m_Grid.LanguageConfig)
        CopiesLabel.Text = GetProfileString("PrintDlg", "NumberOfCopies", "Number of copies", m_Grid.LanguageConfig)
        CollateCheckBox.Text = GetProfileString("PrintDlg", "Collate", "Collate", m_Grid.LanguageConfig)
        OkButton.Text = GetProfileString("PrintDlg", "OK", "&OK", m_Grid.LanguageConfig)
        CancelButton.Text = GetProfileString("PrintDlg", "Cancel", "&Cancel", m_Grid.LanguageConfig)

        ' Clearing first keeps the list free of duplicates if LoadGrid is called again on the same
        ' form.
        PrinterComboBox.Items.Clear()
        ''get printers
        For i As Integer = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            currentPrinter = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(i)
            PrinterComboBox.Items.Add(currentPrinter)
            If currentPrinter = m_Grid.PrinterName Then
                m_IndxSelectPrinter = i
            End If
        Next i
        ' The guard avoids setting an index on an empty list; setting it raises
        ' SelectedIndexChanged, which copies the name back to the grid and queries WMI for the
        ' printer's details.
        If PrinterComboBox.Items.Count > 0 Then PrinterComboBox.SelectedIndex = m_IndxSelectPrinter

        ' The To box defaults to the last page, so a custom range starts out ending at the end of
        ' the document.
        ToPageTextBox.Text = m_Grid.PageCount

        CopiesNumericUpDown.Value = 1

        ResumeLayout()

    End Sub


    Private Sub PrinterComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrinterComboBox.SelectedIndexChanged
        ' This keeps the grid's PrinterName in step with the selection, so PrintPages later uses
        ' the printer shown here.
        m_Grid.PrinterName = PrinterComboBox.Text
        ShowPrinterInfo(PrinterComboBox.Text)
    End Sub

    Private Sub AllRadio_CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles AllRadio.CheckedChanged
        If AllRadio.Checked Then
            ' All and Current page ignore the page boxes, so they are disabled to show that.
            FromPageTextBox.Enabled = False
            ToPageTextBox.Enabled = False
        End If

    End Sub


    Private Sub CurrentPageRadio_CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CurrentPageRadio.CheckedChanged
        If CurrentPageRadio.Checked Then
            FromPageTextBox.Enabled = False
            ToPageTextBox.Enabled = False
        End If

    End Sub


    Private Sub PagesFromRadio_CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles PagesFromRadio.CheckedChanged
        If PagesFromRadio.Checked Then
            FromPageTextBox.Enabled = True
            ToPageTextBox.Enabled = True

            ' Moving focus to the From box triggers its Enter handler, which selects the existing
            ' number.
            FromPageTextBox.Focus()
        End If

    End Sub


    Private Sub FromPageTextBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles FromPageTextBox.Enter
        With FromPageTextBox
            ''Select text in text box if has focus
            .SelectionStart = 0
            ' Selecting the whole contents lets the user's first keystroke replace the old number.
            .SelectionLength = Len(.Text)
        End With

    End Sub


    Private Sub FromPageTextBox_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FromPageTextBox.KeyPress
        ' Only character codes 48 to 57 (the digits) and 8 (backspace) are let through; setting
        ' Handled on any other key drops it.
        Select Case Asc(e.KeyChar)
            Case 48 To 57, 8
                ''numbers and backspace
            Case Else
                e.Handled = True
        End Select

    End Sub


    Private Sub ToPageTextBox_Enter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles ToPageTextBox.Enter
        With ToPageTextBox
            ''Select text in text box if has focus
            .SelectionStart = 0
            .SelectionLength = Len(.Text)
        End With

    End Sub


    Private Sub ToPageTextBox_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ToPageTextBox.KeyPress
        Select Case Asc(e.KeyChar)
            ' Same digit-and-backspace filter as the From box.
            Case 48 To 57, 8
                ''numbers and backspace
            Case Else
                e.Handled = True
        End Select


    End Sub


    Private Sub OkButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click

        ' The checks run in order: From in range, then From not above To, then To in range. With
        ' PageCount 10, From 3 and To 2, the first check passes and the second fails, so focus
        ' goes to To. An empty box gives Val 0 and fails the range check.
        If PagesFromRadio.Checked Then
            If Val(FromPageTextBox.Text) < 1 Or Val(FromPageTextBox.Text) > m_Grid.PageCount Then
                MsgBox("This value is not within the page range." & vbNewLine & "Enter a number between 1 and " & m_Grid.PageCount & ".", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "RenteTia")
                FromPageTextBox.Focus()
                Exit Sub
            ElseIf Val(FromPageTextBox.Text) > Val(ToPageTextBox.Text) Then
                MsgBox("The 'From' value cannot be greater than the 'To' value.", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "RenteTia")
                ToPageTextBox.Focus()
                Exit Sub
            ElseIf Val(ToPageTextBox.Text) < 1 Or Val(ToPageTextBox.Text) > m_Grid.PageCount Then
                MsgBox("This value is not within the page range." & vbNewLine & "Enter a number between 1 and " & m_Grid.PageCount & ".", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "RenteTia")
                ToPageTextBox.Focus()
                Exit Sub
            End If

        End If

        If AllRadio.Checked Then
            ' All prints every page from 1 through the grid's PageCount.
            m_Grid.PrintPages(1, m_Grid.PageCount, CopiesNumericUpDown.Value, CollateCheckBox.Checked)
        Else
            If CurrentPageRadio.Checked Then
                ' The current page is passed as both the first and the last page, so exactly one
                ' page is printed.
                m_Grid.PrintPages(My.Forms.PrintPreviewForm.getCurrentPage, My.Forms.PrintPreviewForm.getCurrentPage, CopiesNumericUpDown.Value, CollateCheckBox.Checked)
            Else
                m_Grid.PrintPages(Val(FromPageTextBox.Text), Val(ToPageTextBox.Text), CopiesNumericUpDown.Value, CollateCheckBox.Checked)
            End If

        End If

        ' Reached only after printing; each failed check above exits early and leaves the dialog
        ' open for correction.
        Me.Close()

    End Sub

    Private Sub CancelButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Queries every Win32_Printer entry, finds the one whose Caption equals printerName and copies
    ''' its properties into locals before setting the labels. Any exception is swallowed, so the
    ''' labels show whatever was collected, which may be empty strings.
    ''' </summary>
    Private Sub ShowPrinterInfo(ByVal printerName As String)
        Dim printerStatus As String = ""
        Dim portName As String = ""
        Dim oApplication As String = ""
        Dim location As String = ""
        Dim found As Boolean
        Dim objTemp As New Management.ManagementObject
        Dim oPlatform As Management.ManagementObjectSearcher
        Dim oCol As Management.ManagementObjectCollection = Nothing
        Dim oObj As Management.ManagementObject = Nothing
        Dim oProp As Management.PropertyDataCollection.PropertyDataEnumerator
        Dim objPrintCap As Object = ""

        oPlatform = _
        New Management.ManagementObjectSearcher("SELECT * FROM  " & "Win32_Printer")

        Try
            ' This is the local machine's default WMI namespace, where Win32_Printer lists the
            ' printers. Where WMI is missing (Mono), setting the scope throws and the labels stay empty.
            objTemp.Scope = New Management.ManagementScope("\\" & "." & "\root\cimv2")
            oPlatform.Scope = objTemp.Scope
            oCol = oPlatform.Get
            For Each oObj In oCol
                'loop through all the properties of this System item
                oProp = oObj.Properties.GetEnumerator
                found = False
                ' The first pass scans properties only as far as Caption and stops there whether
                ' or not it matches; found becomes true only on an exact match.
                While oProp.MoveNext
                    If oProp.Current.Name = "Caption" Then
                        If oProp.Current.Value = printerName Then
                            found = True
                            Exit While
                        Else 'if not the correct printer, exit the while loop
                            Exit While
                        End If
                    End If
                End While

                If found Then
                    ' The enumerator is reset so the second pass can read every property of the
                    ' matched printer from the start.
                    oProp.Reset()
                    While oProp.MoveNext
                        If oProp.Current.Name = "PrinterStatus" Then
                            ' PrinterStatus values 1 to 7 are turned into words; any other value
                            ' leaves the status label empty.
                            Select Case oProp.Current.Value
                                Case 1
                                    printerStatus = "Other"
                                Case 2
                                    printerStatus = "Unknown"
                                Case 3
                                    printerStatus = "Idle"
                                Case 4
                                    printerStatus = "Printing"
                                Case 5
                                    printerStatus = "Warmup"
                                Case 6
                                    printerStatus = "Stopped"
                                Case 7
                                    printerStatus = "Offline"
                            End Select
                        End If

                        If oProp.Current.Name = "DriverName" Then
                            oApplication = oProp.Current.Value
                        End If

                        If oProp.Current.Name = "Location" Then
                            location = oProp.Current.Value
                        End If

                        If oProp.Current.Name = "PortName" Then
                            portName = oProp.Current.Value
                        End If

                        If oProp.Current.Name = "Comment" Then
                            objPrintCap = oProp.Current.Value
                        End If

                    End While
                    ' Leaving at the first match keeps oObj pointing at that printer, which the
                    ' Finally block then disposes.
                    Exit For 'exit the for loop
                End If

                ' Printers that do not match are disposed as the loop moves past them.
                oObj.Dispose()
            Next oObj
        Catch ex As Exception
        Finally
            ' The Finally block releases the WMI objects whether the query succeeded, failed or
            ' stopped early.
            If oObj IsNot Nothing Then oObj.Dispose()
            If oCol IsNot Nothing Then oCol.Dispose()
            oPlatform.Dispose()
            objTemp.Dispose()
        End Try
        StatusValueLabel.Text = printerStatus
        TypeValueLabel.Text = oApplication
        ' Location is shown when present; otherwise the port is used, so a printer with an empty
        ' Location but port LPT1 shows LPT1.
        If location <> "" Then
            WhereValueLabel.Text = location
        Else
            WhereValueLabel.Text = portName
        End If
        ' objPrintCap starts as an empty string, so the comment label is blank when no printer
        ' matched or the query failed.
        CommentValueLabel.Text = objPrintCap

    End Sub

End Class
