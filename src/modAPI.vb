''' <summary>
''' Collects Win32 declarations from user32, gdi32, kernel32, shell32 and imm32, together with the
''' structures and numeric constants they take. It also provides two helpers that split a 32-bit
''' value into signed 16-bit halves. Each Declare is a direct platform call, and the structures are
''' passed by reference, so their field order and 32-bit widths must match the native layouts.
''' Windows and device contexts are mostly typed IntPtr, while several GDI object handles are typed
''' Integer.
''' </summary>
Module modAPI

    ''' <summary>
    ''' Matches the native POINT layout of two 32-bit integers; GetCursorPos and ScreenToClient fill
    ''' it, and the Set...OrgEx and MoveToEx calls write the previous origin or position into it.
    ''' </summary>
    Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure
    Structure RECTF
        Dim Left As Single
        Dim Top As Single
        Dim Right As Single
        Dim Bottom As Single
    End Structure

    ''' <summary>
    ''' Field order and Integer width must stay as they are, because the user32 calls read and write
    ''' this structure in place; Right and Bottom are exclusive, so 0,0 to 10,10 covers 10 by 10
    ''' pixels.
    ''' </summary>
    Structure RECT
        'RECT structure
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
    'MODULE-LEVEL DECLARATIONS
    '32-bit API declarations
    Declare Function SendMessage Lib "user32" Alias "SendMessageA" ( _
        ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
        ByVal wParam As Integer, ByRef lParam As Integer) As Integer

    Declare Function GetTickCount Lib "kernel32 " () As Integer
    Declare Function GetDeviceCaps Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal nIndex As Integer) _
        As Integer

    Declare Function SetMapMode Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal nMapMode As Integer) _
        As Integer

    Declare Function SetWindowOrgEx Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal nX As Integer, ByVal nY As _
        Integer, ByRef lpPoint As POINTAPI) As Integer

    Declare Function SetViewportOrgEx Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal nX As Integer, ByVal nY As _
        Integer, ByRef lpPoint As POINTAPI) As Integer

    ''' <summary>
    ''' Under MM_ANISOTROPIC the window and viewport extents set the scale: a window extent of 1000
    ''' mapped to a viewport extent of 500 halves every logical coordinate.
    ''' </summary>
    Declare Function SetWindowExtEx Lib "gdi32" ( _
     ByVal hdc As IntPtr, ByVal nX As Integer, ByVal nY As _
     Integer, ByRef lpSize As Integer) As Integer

    Declare Function SetViewportExtEx Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal nX As Integer, ByVal nY As _
        Integer, ByRef lpSize As Integer) As Integer

    Declare Function GetWindowRect Lib "user32" ( _
        ByVal hwnd As IntPtr, ByRef lpRect As RECT) As Integer
    ''' <summary>
    ''' Returns the cursor position in screen coordinates; passing the same POINTAPI to
    ''' ScreenToClient with a control's handle converts it to that control's client coordinates.
    ''' </summary>
    Declare Function GetCursorPos Lib "user32" ( _
        ByRef lpPoint As POINTAPI) As Integer

    Declare Function ScreenToClient Lib "user32" ( _
        ByVal hwnd As IntPtr, ByRef lpPoint As POINTAPI) _
        As Integer
    Declare Sub mouse_event Lib "user32" ( _
        ByVal dwFlags As Integer, ByVal dx As Integer, _
        ByVal dy As Integer, ByVal cButtons As Integer, _
        ByVal dwExtraInfo As Integer)
    ''' <summary>
    ''' uType selects DFC_BUTTON or DFC_SCROLL, and uState combines a part value with DFCS_ bits
    ''' using Or, so DFCS_BUTTONCHECK Or DFCS_PUSHED gives &amp;H200.
    ''' </summary>
    Public Declare Function DrawFrameControl Lib "user32" ( _
    ByVal hdc As IntPtr, ByRef lpRect As RECT, ByVal _
        uType As Integer, ByVal uState As Integer) As Integer

    ''' <summary>
    ''' BF_RECT sets all four side bits (1+2+4+8 = 15), so every side of qrc is drawn with the
    ''' EDGE_RAISED or EDGE_SUNKEN style.
    ''' </summary>
    Declare Function DrawEdge Lib "user32" (ByVal hdc As IntPtr, ByRef qrc As RECT, ByVal edge As Integer, ByVal grfFlags As Integer) As Integer
    ''' <summary>
    ''' Each device context from CreateCompatibleDC must be released with DeleteDC, and each created
    ''' bitmap, brush or pen with DeleteObject, once it is selected out of any DC.
    ''' </summary>
    Public Declare Function CreateCompatibleDC Lib "gdi32" ( _
        ByVal hdc As IntPtr) As Integer

    Public Declare Function CreateCompatibleBitmap Lib "gdi32" (ByVal hdc As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer

    Public Declare Function CreateBitmap Lib "gdi32" ( _
        ByVal nWidth As Integer, ByVal nHeight As Integer,
        ByVal nPlanes As Integer, ByVal nBitCount As _
        Integer, ByRef lpBits As Short) As Integer

    Public Declare Function CreatePatternBrush Lib "gdi32" ( _
        ByVal hBitmap As Integer) As Integer

    Public Declare Function BitBlt Lib "gdi32" ( _
        ByVal hDestDC As IntPtr, ByVal x As Integer,
        ByVal y As Integer, ByVal nWidth As Integer, _
        ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, _
        ByVal xSrc As Integer, ByVal ySrc As Integer, _
        ByVal dwRop As Integer) As Integer
    ''' <summary>
    ''' Returns the object previously selected into the DC; selecting that value back before
    ''' deleting the new object keeps the DC from holding a deleted handle.
    ''' </summary>
    Public Declare Function SelectObject Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal hObject As Integer) As _
        Integer
    Public Declare Function DeleteObject Lib "gdi32" ( _
        ByVal hObject As Integer) As Integer

    Public Declare Function DeleteDC Lib "gdi32" ( _
        ByVal hdc As Integer) As Integer

    Declare Function CopyRect Lib "user32" ( _
        ByRef lpDestRect As RECT, _
         ByRef lpSourceRect As RECT) As Integer

    Declare Function OffsetRect Lib "user32" ( _
        ByRef lpRect As RECT, ByVal x As Integer, ByVal y As _
        Integer) As Integer

    Declare Function FillRect Lib "user32" ( _
        ByVal hdc As IntPtr, ByRef lpRect As RECT, ByVal hBrush As _
        Integer) As Integer

    ''' <summary>
    ''' Moves each edge outward by x and y, so 5,5,15,15 inflated by 2,1 becomes 3,4,17,16; negative
    ''' amounts shrink the rectangle.
    ''' </summary>
    Declare Function InflateRect Lib "user32" ( _
        ByRef lpRect As RECT, ByVal x As Integer, ByVal y As _
        Integer) As Integer

    Declare Function InvertRect Lib "user32" ( _
        ByVal hdc As IntPtr, ByRef lpRect As RECT) As Integer

    ''' <summary>
    ''' Returns nonzero when the point is inside; the left and top edges count as inside but the
    ''' right and bottom edges do not, so x equal to Right tests false.
    ''' </summary>
    Declare Function PtInRect Lib "user32" ( _
        ByRef lpRect As RECT, ByVal x As Integer, ByVal y As _
        Integer) As Integer

    Declare Function GetClientRect Lib "user32" ( _
        ByVal hwnd As IntPtr, ByRef lpRect As RECT) As Integer

    ''' <summary>
    ''' Takes a COLOR_ index and returns a COLORREF laid out as &amp;H00BBGGRR, the form that
    ''' SetBkColor, SetTextColor, SetPixel and CreatePen expect.
    ''' </summary>
    Declare Function GetSysColor Lib "user32" ( _
        ByVal nIndex As Integer) As Integer

    Declare Function SetBkColor Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal crColor As Integer) As _
        Integer
    Declare Function SetRect Lib "user32" ( _
        ByRef lpRect As RECT, ByVal X1 As Integer, _
        ByVal Y1 As Integer, ByVal X2 As Integer, _
        ByVal Y2 As Integer) As Integer
    Declare Function SetRectEmpty Lib "user32" ( _
        ByRef lpRect As RECT) As Integer

    Declare Function CreatePen Lib "gdi32" ( _
        ByVal nPenStyle As Integer, ByVal nWidth As Integer, _
        ByVal crColor As Integer) As Integer
    Declare Function GetSysColorBrush Lib "user32" ( _
        ByVal nIndex As Integer) As Integer
    Declare Function GetStockObject Lib "gdi32" ( _
       ByVal nIndex As Integer) As Integer
    Declare Function MoveToEx Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal x As Integer, ByVal Y _
        As Integer, ByRef lpPoint As POINTAPI) As Integer
    Declare Function LineTo Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal x As Integer, ByVal Y As _
        Integer) As Integer
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" ( _
        ByVal hwnd As IntPtr, _
        ByVal lpOperation As String, ByVal lpFile As _
        String, ByVal lpParameters As String, ByVal _
        lpDirectory As String, ByVal nShowCmd As _
        Integer) As Integer

    ''' <summary>
    ''' With lpTimerFunc set to 0, the timer posts WM_TIMER to hwnd every uElapse milliseconds until
    ''' KillTimer is called with the same hwnd and nIDEvent.
    ''' </summary>
    Declare Function SetTimer Lib "user32.dll" ( _
       ByVal hwnd As IntPtr, ByVal nIDEvent As Integer, _
       ByVal uElapse As Integer, ByVal lpTimerFunc As _
       Integer) As Integer

    Declare Function KillTimer Lib "user32.dll" ( _
        ByVal hwnd As IntPtr, ByVal nIDEvent As _
        Integer) As Integer

    Declare Function GetSystemMetrics Lib "user32" ( _
        ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' Each context obtained here must be handed back through ImmReleaseContext for the same
    ''' window.
    ''' </summary>
    Declare Function ImmGetContext Lib "imm32.dll" ( _
       ByVal hwnd As IntPtr) As IntPtr

    Declare Function ImmAssociateContext Lib "imm32.dll" ( _
        ByVal hwnd As IntPtr, ByVal himc As IntPtr) As IntPtr

    Declare Function ImmReleaseContext Lib "imm32.dll" ( _
        ByVal hwnd As IntPtr, ByVal himc As IntPtr) As Integer
    Declare Function ImmSetOpenStatus Lib "imm32.dll" ( _
         ByVal himc As IntPtr, ByVal b As Boolean) As Integer

    ''' <summary>
    ''' With dw2 set to 0 the call returns the buffer size needed in bytes; a second call with a
    ''' buffer of that size then fetches the text.
    ''' </summary>
    Declare Function ImmGetCompositionString Lib "imm32.dll" Alias "ImmGetCompositionStringA" ( _
        ByVal himc As IntPtr, ByVal dw As Integer, _
        ByRef lpBuf As Byte, ByVal dw2 As Integer) As Integer
    Declare Function ScrollDC Lib "user32" ( _
        ByVal hdc As IntPtr, ByVal dx As Integer, ByVal dy As _
        Integer, ByRef lprcScroll As RECT, ByRef lprcClip As RECT, ByVal _
        hrgnUpdate As Integer, ByRef lprcUpdate As RECT) As _
        Integer

    Public Const EDGE_RAISED = 5
    Public Const BF_RECT = 15
    Public Const DFC_BUTTON = 4
    Public Const DFCS_BUTTONCHECK = 0
    Public Const DFCS_BUTTONRADIOIMAGE = 1
    Public Const COLOR_BTNFACE = 15
    Public Const COLOR_BTNSHADOW = 16
    Public Const COLOR_BTNTEXT = 18
    Public Const COLOR_BTNHIGHLIGHT = 20
    Public Const COLOR_3DDKSHADOW = 21
    Public Const DFCS_FLAT = &H4000
    Public Const DFCS_PUSHED = &H200
    Public Const DFCS_INACTIVE = &H100
    Public Const DFC_SCROLL = 3
    Public Const DFCS_SCROLLDOWN = 1
    Public Const DFCS_SCROLLUP = 0
    Public Const DFCS_TRANSPARENT = &H800
    Public Const LOGPIXELSX = 88
    Public Const LOGPIXELSY = 90
    Public Const PS_DOT = 2
    Public Const MM_TEXT = 1
    Public Const MM_LOMETRIC = 2
    ''' <summary>
    ''' &amp;H10000 is 2^16, the factor that shifts a 16-bit value into the high word and the same
    ''' divisor HIWORD uses.
    ''' </summary>
    Public Const WORD_SHIFT = &H10000
    ''' <summary>
    ''' XOR drawing applied twice to the same pixels restores them, so a line can be erased by
    ''' drawing it again.
    ''' </summary>
    Public Const R2_XORPEN = 7
    Public Const WM_MOUSEFIRST = &H200
    Public Const PS_SOLID = 0
    Public Const VK_F1 = 112
    Public Const VK_F2 = 113
    Public Const EDGE_SUNKEN = 10
    Public Const SRCCOPY = &HCC0020
    Public Const SM_CYVSCROLL = 20
    Public Const SM_CXHSCROLL = 21
    Public Const WM_NULL = &H0
    Public Const WA_INACTIVE = 0
    Public Const WM_DRAWCLIPBOARD = &H308
    Public Const WM_CHANGECBCHAIN = &H30D
    Public Const WM_SYSCOLORCHANGE = &H15
    Public Const WM_CANCELMODE = &H1F
    Public Const WM_TIMER = &H113
    Public Const WM_LBUTTONDBLCLK = &H203
    Public Const WM_KEYDOWN = &H100
    Public Const WM_SYSKEYDOWN = &H104
    Public Const WM_LBUTTONDOWN = &H201
    Public Const WM_LBUTTONUP = &H202
    Public Const WM_MOUSEMOVE = &H200
    Public Const WM_THEMECHANGED = &H31A
    Public Const WM_IME_SETCONTEXT = &H281
    Public Const WM_IME_CHAR = &H286
    Public Const WM_ACTIVATE = &H6
    Public Const WM_ACTIVATEAPP = &H1C
    Public Const MM_ANISOTROPIC = 8

    Public Declare Function SetTextColor Lib "gdi32" ( _
      ByVal hdc As IntPtr, ByVal crColor As Integer) As _
        Integer
    Declare Function SetPixel Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As _
        Integer, ByVal crColor As Integer) As Integer
    Declare Function SetROP2 Lib "gdi32" ( _
        ByVal hdc As IntPtr, ByVal nDrawMode As Integer) As _
        Integer

    Public Declare Function GetClipboardOwner Lib "user32" ( _
 ) As IntPtr

    ''' <summary>
    ''' Returns the next window in the clipboard viewer chain; that handle is needed to forward
    ''' WM_DRAWCLIPBOARD and for ChangeClipboardChain when leaving the chain.
    ''' </summary>
    Public Declare Function SetClipboardViewer Lib "user32" ( _
        ByVal hwnd As IntPtr) As IntPtr

    Public Declare Function ChangeClipboardChain Lib _
        "user32" (ByVal hwnd As IntPtr, ByVal hWndNext _
        As IntPtr) As IntPtr

    ''' <summary>
    ''' Reads its ByRef argument without changing it. Clearing the low bits first makes the division
    ''' exact, so &amp;H00050003 gives 5 and -65536 gives -1, always within Short range.
    ''' </summary>
    Public Function HIWORD(ByRef LongIn As Integer) As Short
        HIWORD = CType((LongIn And &HFFFF0000) \ &H10000, Short)
    End Function

    Public Function LOWORD(ByRef LongIn As Integer) As Short
        Dim lowPart As Integer = LongIn And &HFFFF
        ' Folds &H8000 through &HFFFF into -32768 through -1, because converting 65534 directly to
        ' Short would throw an OverflowException; with this step, &H0005FFFE yields -2.
        If lowPart > &H7FFF Then lowPart -= &H10000
        LOWORD = CType(lowPart, Short)
    End Function

End Module
