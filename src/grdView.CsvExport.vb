' Writes the grid's rows and columns to a comma-separated text file. The export commits any
' pending edit and opens the target in binary mode. It then walks the rows and columns in display
' order through _rowOrder and _columnOrder. Each cell's text comes from its caption, from
' GetCellValue or from the CellValueNeeded event, and is quoted where needed before the separator
' that follows it is written.
Imports System.Drawing.Drawing2D
Imports RenteTia.GridTool
Imports System.Runtime.InteropServices

Partial Public Class grdView
    Inherits Control

    Public Function ExportToCSV(ByVal FileName As String, Optional ByVal ExportRowHeader As Boolean = False, Optional ByVal ExportColumnHeader As Boolean = False, Optional ByVal ExportHiddenRowColumn As Boolean = False) As Boolean

        'ExportHiddenRowColumn为导出隐藏的行和列
        Dim endRow As Integer
        Dim startCol As Integer
        ' Returns False without writing if a pending edit cannot be committed, if the file name is
        ' blank or if the file cannot be opened; otherwise it returns True once the file is
        ' closed.
        If ((_isEditing = True) AndAlso ((CommitEdit(_currentCell.Width, _currentCell.Height, True)) = False)) Then
            Return False
        End If

        If Trim(FileName) = "" Then Return False
        Dim fileNumber As Integer
        Dim startRow As Integer
        Try

            fileNumber = FreeFile()
            ' Binary mode writes over an existing file without shortening it, so an older file
            ' goes first; otherwise its tail would stay behind the new text.
            System.IO.File.Delete(FileName)
            FileOpen(fileNumber, FileName, OpenMode.Binary, OpenAccess.Write)
        Catch ex As Exception
            If fileNumber > 0 Then
                FileClose(fileNumber)
            End If
            Return False
        End Try
        startRow = 0
        startCol = 0
        endRow = _rowCount
        ' Indexes below _firstRow and _firstColumn hold the headers, so leaving the headers out
        ' means starting at those indexes. Example: _rowCount 10, _firstRow 1 and a new row give
        ' endRow 9, so rows 1 to 8 are written, or rows 0 to 8 with the column header.
        If ExportColumnHeader = False Then startRow = _firstRow
        If ExportRowHeader = False Then startCol = _firstColumn
        If HasNewRow = True Then endRow = _rowCount - 1

        ' lastCol is the last column that will be written, so it gets the line break instead of a
        ' comma; when hidden columns are skipped, trailing hidden columns are passed over here.
        Dim lastCol As Integer = _columnCount - 1
        If ExportHiddenRowColumn = False Then
            Do While lastCol > startCol AndAlso _columns(_columnOrder(lastCol)).IsHidden
                lastCol -= 1
            Loop
        End If

        For m As Integer = startRow To endRow - 1
            If _rows(_rowOrder(m)).IsHidden = False OrElse ExportHiddenRowColumn = True Then    '隐藏行
                For n As Integer = startCol To _columnCount - 1
                    If _columns(_columnOrder(n)).IsHidden = False OrElse ExportHiddenRowColumn = True Then '隐藏列
                        Dim value As Object
                        ' Header cells, and unselected columns outside virtual mode, export their
                        ' stored caption. Selected columns go through GetCellValue. An unselected
                        ' column in virtual mode asks the owner through CellValueNeeded.
                        If (m < _firstRow OrElse n < _firstColumn) OrElse ((_columns(_columnOrder(n)).IsSelected = False) AndAlso IsVirtualMode = False) Then
                            value = _rows(_rowOrder(m)).CellDetails(_columnOrder(n)).Caption
                        ElseIf _columns(_columnOrder(n)).IsSelected = True Then
                            value = GetCellValue(m, n)
                        Else
                            Dim args As New CellValueEventArgs(m, n)
                            RaiseEvent CellValueNeeded(Me, args)
                            value = args.Value
                        End If
                        Dim text As String
                        ' A missing value is written as an empty field.
                        If (value Is Nothing) Then
                            text = ""
                        Else
                            text = value.ToString
                        End If

                        ' Embedded quotes are doubled inside the added quotes, so a"b becomes
                        ' "a""b". A line break is quoted too, so it stays inside its record.
                        If (InStr(1, text, ",") > 0) OrElse (InStr(1, text, vbCr) > 0) OrElse (InStr(1, text, vbLf) > 0) Then
                            text = """" & Replace(text, """", """""") & """"
                        ElseIf (InStr(1, text, """") > 0) Then
                            text = """" & Replace(text, """", """""") & """"
                        End If

                        If n = lastCol Then
                            ' The last row gets no trailing line break, so the file ends on its
                            ' final field.
                            If m = (endRow - 1) Then
                                FilePut(fileNumber, text)
                            Else
                                FilePut(fileNumber, text & vbCrLf)
                            End If
                        Else
                            FilePut(fileNumber, text & ",")
                        End If
                    End If
                Next
            End If
        Next
        FileClose(fileNumber)
        Return True
    End Function
End Class
