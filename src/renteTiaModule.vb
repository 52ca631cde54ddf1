' Declares Win32 constants and native entry points for GDI drawing, timers, mouse capture, the
' input method editor, the clipboard and locale queries, and adds a small INI-style reader.
' GetProfileString loads a whole file into the module fields fileText and fileLength, then
' FindValue walks it line by line through ReadLine, using IsCommentOrBlank, IsSectionHeader,
' IsSection and TryGetValue to find a key inside a section. Each GetProfileString call overwrites
' those two fields, so the parsing helpers only see the most recently loaded file.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Module modWin32API
Public Const TextFlagOne As Integer = 1
Public Const VkF1 As Integer = 112
Public Const VkF2 As Integer = 113
Public Const LineFeed As Integer = 10
Public Const VkCapital As Integer = 20
Public Const VkKana As Integer = 21
''' <summary>
''' Shares the value 21 with VkKana, so code that branches on key codes cannot tell these two apart.
''' </summary>
Public Const VkImeHangul As Integer = 21
Public Const ArcModeDefault As Integer = 31
Public Const WmTimer As Integer = 275
Public Const WmLButtonDblClk As Integer = &H203
Public Const WmKeyDown As Integer = 256
Public Const WM_SYSKEYDOWN As Integer = &H104
Public Const WmLButtonDown As Integer = &H201
Public Const WmLButtonUp As Integer = &H202
Public Const WmMouseMove As Integer = &H200
Public Const WmMouseHWheel As Integer = 794
Public Const WmImeStartComposition As Integer = 641
Public Const WmImeChar As Integer = 646
Public Const MapModeAnisotropic As Integer = 8
Public Const VkF12 As Integer = 123
Public Const MaxFlag2048 As Integer = 2048
Public Const GwlExStyle As Integer = -20
Public Const WS_EX_TOOLWINDOW As Long = &H80
Public Const WS_EX_TOPMOST As Long = &H8
Public Const MapModeHiMetric As Integer = 29
Public Const MapModeTwips As Integer = 30
Public Const MapModeLoEnglish As Integer = 14
Public Const MapModeHiEnglish As Integer = 15
Public Const MapModeLoMetric As Integer = 2
Public Const ClipFlag8192 As Integer = 8192
Public Const Flag64 As Integer = 64
Public Const MapModeText As Integer = 1
''' <summary>
''' Holds the whole decoded text of the last file read by GetProfileString; ReadLine reads
''' characters only from here and stops at fileLength.
''' </summary>
Private fileText As String
Private fileLength As Integer
Public Const GwlFlagNegative26 As Integer = -26
Public Const Flag131072 As Integer = 131072

Public Declare Function GetTickCount Lib "kernel32 " () As Integer
Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
Public Declare Function SetMapMode Lib "gdi32" (ByVal hdc As IntPtr, ByVal nMapMode As Integer) As Integer
Public Declare Function SetWindowOrgEx Lib "gdi32" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByRef lpPoint As Point2) As Integer
Public Declare Function SetViewportOrgEx Lib "gdi32" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByRef lpPoint As Point2) As Integer
Public Declare Function SetWindowExtEx Lib "gdi32" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByRef lpSize As Integer) As Integer
Public Declare Function SetViewportExtEx Lib "gdi32" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByRef lpSize As Integer) As Integer
Public Declare Function SelectObject Lib "gdi32" (ByVal hdc As IntPtr, ByVal hObject As Integer) As Integer
Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer
Public Declare Function SetRect Lib "user32" (ByRef lpRect As Rect, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
Public Declare Function MoveToEx Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal Y As Integer, ByRef lpPoint As Point2) As Integer
Public Declare Function LineTo Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal Y As Integer) As Integer
Public Declare Function SetTimer Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal nIDEvent As Integer, ByVal uElapse As Integer, ByVal lpTimerFunc As Integer) As Integer
Public Declare Function KillTimer Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal nIDEvent As Integer) As Integer
Public Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer

''' <summary>
''' The empty body is never run; the DllImport attribute routes each call to the native export of
''' the same name.
''' </summary>
<DllImport("imm32.dll")>
Public Function ImmGetContext(ByVal hWnd As IntPtr) As IntPtr
End Function

<DllImport("Imm32.dll")>
Public Function ImmReleaseContext(ByVal hWnd As IntPtr, ByVal hIMC As IntPtr) As Integer
End Function

<DllImport("Imm32.dll", CharSet:=CharSet.Unicode)>
Public Function ImmGetCompositionStringW(ByVal hIMC As IntPtr, ByVal dwIndex As Integer, ByVal lpBuf As String, ByVal dwBufLen As Integer) As Integer
End Function

Public Declare Function ImmAssociateContext Lib "imm32.dll" (ByVal hwnd As IntPtr, ByVal himc As IntPtr) As IntPtr
Public Declare Function ImmSetOpenStatus Lib "imm32.dll" (ByVal himc As IntPtr, ByVal b As Boolean) As Integer
Public Declare Function ScrollDC Lib "user32" (ByVal hdc As IntPtr, ByVal dx As Integer, ByVal dy As Integer, ByRef lprcScroll As Rect, ByRef lprcClip As Rect, ByVal hrgnUpdate As Integer, ByRef lprcUpdate As Rect) As Integer
Public Declare Function SetPixel Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal crColor As Integer) As Integer
Public Declare Function SetROP2 Lib "gdi32" (ByVal hdc As IntPtr, ByVal nDrawMode As Integer) As Integer
Public Declare Function SetCapture Lib "user32" (ByVal hwnd As IntPtr) As Integer
Public Declare Function ReleaseCapture Lib "user32" () As Integer
Public Declare Function GetCapture Lib "user32" () As IntPtr
Public Declare Function SetParent Lib "user32" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As Integer
Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
Public Declare Function CreateSolidBrush Lib "gdi32" (ByVal crColor As Integer) As IntPtr
Public Declare Function CreateRectRgn Lib "gdi32" (ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
Public Declare Function SetRectRgn Lib "gdi32" (ByVal hRgn As IntPtr, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
Public Declare Function SelectClipRgn Lib "gdi32" (ByVal hdc As IntPtr, ByVal hRgn As IntPtr) As Integer
Public Declare Function FrameRect Lib "user32" (ByVal hdc As IntPtr, ByRef lpRect As Rect, ByVal hBrush As IntPtr) As Integer
Public Declare Function DrawFocusRect Lib "user32" (ByVal hdc As IntPtr, ByRef lpRect As Rect) As Integer
Public Declare Function GetSystemDefaultLCID Lib "kernel32" () As Integer
Public Declare Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoA" (ByVal Locale As Integer, ByVal LCType As Integer, ByVal lpLCData As String, ByVal cchData As Integer) As Integer
Public Declare Function RegisterClipboardFormat Lib "user32" Alias "RegisterClipboardFormatA" (ByVal lpString As String) As Integer
Public Declare Function IsClipboardFormatAvailable Lib "user32" (ByVal wFormat As Integer) As Boolean
Public Declare Function OpenClipboard Lib "user32" (ByVal hwnd As IntPtr) As Integer
Public Declare Function EmptyClipboard Lib "user32" () As Integer
Public Declare Function GlobalAlloc Lib "kernel32" (ByVal wFlags As Integer, ByVal dwBytes As Integer) As IntPtr
Public Declare Function GlobalFree Lib "kernel32" (ByVal hMem As IntPtr) As IntPtr
Public Declare Function GlobalLock Lib "kernel32" (ByVal hMem As IntPtr) As IntPtr
Public Declare Function GlobalUnlock Lib "kernel32" (ByVal hMem As IntPtr) As Integer
Public Declare Function SetClipboardData Lib "user32" (ByVal wFormat As Integer, ByVal hMem As IntPtr) As IntPtr
Public Declare Function GetClipboardData Lib "user32" (ByVal wFormat As Integer) As Integer
Public Declare Function CloseClipboard Lib "user32" () As IntPtr
Public Declare Function GetCharWidth Lib "gdi32" Alias "GetCharWidthA" (ByVal hdc As IntPtr, ByVal wFirstChar As Integer, ByVal wLastChar As Integer, ByRef lpBuffer As Integer) As Boolean
Public Declare Function CreateFont Lib "gdi32" Alias "CreateFontA" (ByVal nHeight As Integer, ByVal nWidth As Integer, ByVal E As Integer, ByVal O As Integer, ByVal nWeight As Integer, ByVal nItalic As Integer, ByVal u As Integer, ByVal nStrikeOut As Integer, ByVal nCharSet As Integer, ByVal OP As Integer, ByVal CP As Integer, ByVal Q As Integer, ByVal PAF As Integer, ByVal F As String) As Integer
Public Declare Function MulDiv Lib "kernel32" (ByVal nNumber As Integer, ByVal nNumerator As Integer, ByVal nDenominator As Integer) As Integer
Public Declare Function GetDC Lib "user32" (ByVal hwnd As IntPtr) As Integer
Public Declare Function ReleaseDC Lib "user32" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
Public Declare Function SetClassLong Lib "user32.dll" Alias "SetClassLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
Public Declare Function GetClassLong Lib "user32.dll" Alias "GetClassLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Integer

''' <summary>
''' Uses the usual two-call pattern: a first call with a zero buffer length returns the needed size
''' including the terminating null, then a buffer of that many spaces is filled. For example, a
''' first result of 6 gives six spaces, and the returned text is the first 5 characters. Locale 0 is
''' passed rather than the result of GetSystemDefaultLCID, and any failure returns an empty string.
''' </summary>
Public Function GetDefaultInfo(ByVal LCType As Integer) As String
    Dim ret As Integer
    Dim buffer As String = ""
    ' A ByVal String argument in a Declare statement lets the native function write into the
    ' buffer, which is why a fresh Space buffer is passed on the second call.
    ret = GetLocaleInfo(0, LCType, buffer, 0)
    If ret > 0 Then
        buffer = Space(ret)
        ret = GetLocaleInfo(0, LCType, buffer, ret)
        If ret > 0 Then
            Return buffer.Substring(0, ret - 1)
        End If
    End If
    Return ""
End Function

''' <summary>
''' Returns lpDefault when the file name is empty, the file is missing, it can't be opened, it holds
''' no data after any byte-order mark, or the key isn't found. Because FindValue reports the length
''' of the value, a key present with an empty value also gives lpDefault.
''' </summary>
Public Function GetProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpFileName As String) As String
    Dim fileNum As Integer
    Dim bom As Short
    If String.IsNullOrEmpty(lpFileName) OrElse Dir(lpFileName, FileAttribute.Normal) = "" Then
        Return lpDefault
    End If
    Dim ret As Integer
    Dim value As String
    Dim bytes() As Byte
    Dim fileSize As Long
    Dim isUnicode As Boolean
    Try
        fileNum = FreeFile()
        FileOpen(fileNum, lpFileName, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
    Catch ex As Exception
        If fileNum > 0 Then
            FileClose(fileNum)
        End If
        Return lpDefault
    End Try
    ' Reads the first two bytes as a little-endian Short; the UTF-16 LE byte-order mark FF FE
    ' reads as &HFEFF, which is -257 as a signed 16-bit value.
    FileGet(fileNum, bom)
    fileSize = LOF(fileNum)
    If bom = -257 Then
        isUnicode = True
        ' Leaves the BOM out of the byte count, so the bytes read next are only the text after it.
        fileSize = fileSize - 2
    Else
        isUnicode = False
        ' VB file positions start at 1, so this rewinds to the first byte and a file without a BOM
        ' is read in full.
        Seek(fileNum, 1)
    End If
    If fileSize <= 0 Then
        FileClose(fileNum)
        Return lpDefault
    End If
    ' The upper bound fileSize-1 gives exactly fileSize elements, and FileGet fills the whole
    ' array from the current position.
    ReDim bytes(CInt(fileSize - 1))
    FileGet(fileNum, bytes)
    FileClose(fileNum)
    If isUnicode Then
        fileText = System.Text.Encoding.Unicode.GetString(bytes)
    Else
        ' ASCII decoding turns every byte above 127 into '?', so non-ASCII text in a file without
        ' a BOM does not survive.
        fileText = System.Text.Encoding.ASCII.GetString(bytes)
    End If
    fileLength = fileText.Length
    bytes = Nothing
    value = ""
    ret = FindValue(lpApplicationName, lpKeyName, value)
    If ret = 0 Then
        Return lpDefault
    End If
    Return value
End Function

''' <summary>
''' Copies characters from position up to the first CR or LF into line, then skips one CR and then
''' one LF, so CRLF, LF and lone CR all end a line. It returns the start of the next line, or 0 once
''' position is at or past the end. For "a" CR LF "b": position 0 gives "a" and returns 3, position
''' 3 gives "b" and returns 4, and position 4 returns 0.
''' </summary>
Private Function ReadLine(ByRef line As String, ByVal position As Integer) As Integer
    line = ""
    Dim lineLength As Integer = 0
    Dim eolLength As Integer = 0
    Do While position + lineLength < fileLength AndAlso fileText.Substring(position + lineLength, 1) <> vbCr AndAlso fileText.Substring(position + lineLength, 1) <> vbLf
        line = line & fileText.Substring(position + lineLength, 1)
        lineLength = lineLength + 1
    Loop
    If position + lineLength + eolLength < fileLength AndAlso fileText.Substring(position + lineLength + eolLength, 1) = vbCr Then
        eolLength = eolLength + 1
    End If
    If position + lineLength + eolLength < fileLength AndAlso fileText.Substring(position + lineLength + eolLength, 1) = vbLf Then
        eolLength = eolLength + 1
    End If
    ' This check comes after the scanning, so at the end of the text line is left empty and the 0
    ' result ends the caller's loop.
    If position >= fileLength Then
        Return 0
    End If
    Return position + lineLength + eolLength
End Function

''' <summary>
''' A line counts as a comment only when ';' is its first non-space character; a ';' later in the
''' line is kept as part of the value.
''' </summary>
Private Function IsCommentOrBlank(ByRef line As String) As Boolean
    If line.Trim().Length = 0 OrElse line.Trim().Substring(0, 1) = ";" Then
        Return True
    End If
    Return False
End Function

''' <summary>
''' Trimmed.Substring(0, 1) throws on a blank line, so callers must rule out blank lines with
''' IsCommentOrBlank first, as FindValue does by short-circuiting with AndAlso.
''' </summary>
Private Function IsSectionHeader(ByRef line As String) As Boolean
    If line.Trim().Substring(0, 1) = "[" Then
        Return True
    End If
    Return False
End Function

''' <summary>
''' Compares the whole trimmed line with "[section]" without regard to case; spaces inside the
''' brackets or text after the closing bracket stop the match, so "[ Main ]" does not match Main.
''' </summary>
Private Function IsSection(ByRef line As String, ByRef section As String) As Boolean
    Dim header As String = "[" & section & "]"
    If line.Trim().ToUpper() = header.ToUpper() Then
        Return True
    End If
    Return False
End Function

''' <summary>
''' Splits at the first '=' and compares the trimmed key part without regard to case. The value
''' keeps trailing spaces unless it is quoted: Name = "a b" gives a b, with the quotes removed only
''' when the trimmed value both starts and ends with one. An empty value still returns True.
''' </summary>
Private Function TryGetValue(ByRef line As String, ByRef key As String, ByRef value As String) As Boolean
    If Not line.Contains("=") Then
        Return False
    End If
    Dim pos As Integer = line.IndexOf("=")
    If line.Substring(0, pos).Trim().ToUpper() <> key.ToUpper() Then
        Return False
    End If
    value = line.Substring(pos + 1).TrimStart()
    If value.Length > 0 AndAlso value.Substring(0, 1) = """" Then
        Dim trimmed As String = value.Trim()
        If trimmed.Length > 1 AndAlso trimmed.Substring(trimmed.Length - 1) = """" Then
            value = trimmed.Substring(1, trimmed.Length - 2)
        End If
    End If
    Return True
End Function

''' <summary>
''' Searches only the first header that matches the section, stops at the next header, and takes the
''' first matching key, so later duplicate keys or sections are ignored. It returns the length of
''' the value, setting result only on a match, and returns 0 otherwise.
''' </summary>
Private Function FindValue(ByRef section As String, ByRef key As String, ByRef result As String) As Integer
    Dim line As String, value As String
    Dim position As Integer = 0
    line = ""
    value = ""
    position = ReadLine(line, position)
    ' A zero position right after the first ReadLine means the text was empty, so the loop is
    ' skipped and 0 is returned.
    Do While position <> 0
        If Not IsCommentOrBlank(line) AndAlso IsSectionHeader(line) AndAlso IsSection(line, section) Then
            position = ReadLine(line, position)
            Do While position <> 0
                If Not IsCommentOrBlank(line) Then
                    If IsSectionHeader(line) Then
                        Exit Do
                    End If
                    If TryGetValue(line, key, value) Then
                        result = value
                        Return value.Length
                    End If
                End If
                position = ReadLine(line, position)
            Loop
            ' Leaves the outer loop after the first matching section, whether its block ended at a
            ' header or at the end of the text.
            Exit Do
        End If
        position = ReadLine(line, position)
    Loop
    Return 0
End Function

''' <summary>
''' Two sequential 32-bit fields that match the native POINT layout expected by MoveToEx and the
''' origin functions.
''' </summary>
Public Structure Point2
    Public X As Integer
    Public Y As Integer
End Structure

''' <summary>
''' Explicit 4-byte offsets give the 16-byte native RECT layout used by SetRect, FrameRect,
''' DrawFocusRect and ScrollDC.
''' </summary>
<StructLayout(LayoutKind.Explicit)>
Public Structure Rect
    <FieldOffset(0)> Public Left As Integer
    <FieldOffset(4)> Public Top As Integer
    <FieldOffset(8)> Public Right As Integer
    <FieldOffset(12)> Public Bottom As Integer
End Structure

''' <summary>
''' Unlike Rect, this keeps a width and height in Single values rather than right and bottom edges.
''' </summary>
Public Structure FloatRect
    Public X As Single
    Public Y As Single
    Public Width As Single
    Public Height As Single
End Structure
End Module
