Module modPrinter

    '--------------------------------------------------------------
    '-- API To Get Default Printer
    Public Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" _
                         (ByVal pPrinterName As String, _
                          ByRef phPrinter As IntPtr, _
                          ByRef pDefault As PRINTER_DEFAULTS) _
                     As Integer
    '------ wrapper for printer structure HANDLES
    Public Structure PRINTER_DEFAULTS
        Public pDatatype As String
        ''' <summary>
        ''' A pDevMode of zero passes no device mode. DesiredAccess sets the rights requested when
        ''' the printer is opened.
        ''' </summary>
        Public pDevMode As Integer
        Public DesiredAccess As Integer
    End Structure

    ''' <summary>
    ''' Pass the first element of a Byte array as pPrinter. If cbBuf is too small the call fails and
    ''' pcbNeeded reports the size required, so a sizing call comes first, then a second call with a
    ''' buffer of that size.
    ''' </summary>
    Public Declare Function GetPrinter Lib "winspool.drv" Alias "GetPrinterA" _
                         (ByVal hPrinter As IntPtr, _
                          ByVal Level As Integer, _
                          ByRef pPrinter As Byte, _
                          ByVal cbBuf As Integer, _
                          ByRef pcbNeeded As Integer) _
                     As Integer
    '--- PRINTER_INFO_2
    Public Structure PRINTER_INFO_2
        ''' <summary>
        ''' Field order and 32-bit width must match the native layout GetPrinterData copies from.
        ''' The p fields are addresses, and their text is read through GetString.
        ''' </summary>
        Public pServerName As Integer
        Public pPrinterName As Integer
        Public pShareName As Integer
        Public pPortName As Integer
        Public pDriverName As Integer
        Public pComment As Integer
        Public pLocation As Integer
        Public pDevMode As Integer
        Public pSepFile As Integer
        Public pPrintProcessor As Integer
        Public pDatatype As Integer
        Public pParameters As Integer
        Public pSecurityDescriptor As Integer
        Public Attributes As Integer
        Public Priority As Integer
        Public DefaultPriority As Integer
        Public StartTime As Integer
        Public UntilTime As Integer
        ''' <summary>
        ''' Bit flags decoded by CheckPrinterStatus. Zero is reported as Ready.
        ''' </summary>
        Public Status As Integer
        Public cJobs As Integer         ' used to be a long, needs integers for marshall
        Public AveragePPM As Integer    ' used to be a long, needs integers for marshall
    End Structure

    ''' <summary>
    ''' Every handle OpenPrinter returns must be closed here.
    ''' </summary>
    Public Declare Function ClosePrinter Lib "winspool.drv" _
                                         (ByVal hPrinter As IntPtr) As Integer

    ''' <summary>
    ''' Copies a native structure out of a byte buffer into a new object of MyType. Buff must hold
    ''' at least Marshal.SizeOf(MyType) bytes. The pin stops the GC from moving the array while
    ''' PtrToStructure reads it, and the handle is freed after the copy.
    ''' </summary>
    Public Function GetPrinterData(Buff() As Byte, MyType As System.Type) As Object
        ' This will take your byte array, convert it and hand it back in the form of PRINTER_INFO_2
        Dim BoundHandle As System.Runtime.InteropServices.GCHandle
        BoundHandle = System.Runtime.InteropServices.GCHandle.Alloc(Buff, System.Runtime.InteropServices.GCHandleType.Pinned)
        GetPrinterData = System.Runtime.InteropServices.Marshal.PtrToStructure _
            (BoundHandle.AddrOfPinnedObject, MyType)
        BoundHandle.Free()
    End Function


    ''' <summary>
    ''' Zero marks an unset string field. It yields an empty string and is never passed to
    ''' PtrToStringAnsi.
    ''' </summary>
    Public Function GetString(ByVal PtrStr As Integer) As String
        If PtrStr = 0 Then
            GetString = ""
        Else
            GetString = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(PtrStr)
        End If
    End Function

    '--- parses the printer status from PI2_STATUS in modPrinter
    Public Function CheckPrinterStatus(ByRef PI2Status As Integer) As String
        Dim sStat As String
        ' Zero returns Ready. Otherwise each set bit appends its label in the fixed order below,
        ' so &H88 (Off Line plus Paper Jam) gives "Off LinePaper Jam".
        If PI2Status = 0 Then
            sStat = "Ready"
        Else
            sStat = ""

            ' The And result is a nonzero Integer when the bit is set, and If converts that to
            ' True through implicit conversion.
            If PI2Status And PRINTER_STATUS_BUSY Then sStat = sStat & "Busy"
            If PI2Status And PRINTER_STATUS_DOOR_OPEN Then sStat = sStat & "Printer Door Open"
            If PI2Status And PRINTER_STATUS_ERROR Then sStat = sStat & "Printer Error"
            If PI2Status And PRINTER_STATUS_INITIALIZING Then sStat = sStat & "Initializing"
            If PI2Status And PRINTER_STATUS_IO_ACTIVE Then sStat = sStat & "IO Active"
            If PI2Status And PRINTER_STATUS_MANUAL_FEED Then sStat = sStat & "Manual Feed"
            If PI2Status And PRINTER_STATUS_NO_TONER Then sStat = sStat & "No Toner"
            If PI2Status And PRINTER_STATUS_NOT_AVAILABLE Then sStat = sStat & "Not Available"
            If PI2Status And PRINTER_STATUS_OFFLINE Then sStat = sStat & "Off Line"
            If PI2Status And PRINTER_STATUS_OUT_OF_MEMORY Then sStat = sStat & "Out of Memory"
            If PI2Status And PRINTER_STATUS_OUTPUT_BIN_FULL Then sStat = sStat & "Output Bin Full"
            If PI2Status And PRINTER_STATUS_PAGE_PUNT Then sStat = sStat & "Page Punt"
            If PI2Status And PRINTER_STATUS_PAPER_JAM Then sStat = sStat & "Paper Jam"
            If PI2Status And PRINTER_STATUS_PAPER_OUT Then sStat = sStat & "Paper Out"
            If PI2Status And PRINTER_STATUS_PAPER_PROBLEM Then sStat = sStat & "Paper Problem"
            If PI2Status And PRINTER_STATUS_PAUSED Then sStat = sStat & "Paused"
            If PI2Status And PRINTER_STATUS_PENDING_DELETION Then sStat = sStat & "Pending Deletion"
            If PI2Status And PRINTER_STATUS_PRINTING Then sStat = sStat & "Printing"
            If PI2Status And PRINTER_STATUS_PROCESSING Then sStat = sStat & "Processing"
            If PI2Status And PRINTER_STATUS_TONER_LOW Then sStat = sStat & "Toner Low"
            If PI2Status And PRINTER_STATUS_USER_INTERVENTION Then sStat = sStat & "User Intervention"
            If PI2Status And PRINTER_STATUS_WAITING Then sStat = sStat & "Waiting"
            If PI2Status And PRINTER_STATUS_WARMING_UP Then sStat = sStat & "Warming Up"
            ' Reached when only bits with no label here are set, for example &H1000000.
            If Len(sStat) = 0 Then sStat = "Unknown Status"

        End If
        CheckPrinterStatus = sStat
    End Function

    ''' <summary>
    ''' DC_PAPERSIZEBYNAME is a device capability index. The PRINTER_ENUM_ values are flags that
    ''' select which printers an enumeration returns.
    ''' </summary>
    Public Const DC_PAPERSIZEBYNAME = 122
    Public Const PRINTER_ENUM_CONNECTIONS As Integer = &H4
    Public Const PRINTER_ENUM_NAME As Integer = 8

    '--- PRINTER_INFO_2
    'The PRINTER_INFO_2 structure specifies information about a printer, including the printer's name, 
    'printer driver, print processor, time of printing, and so on.

    'Members

    'pServerName
    'Pointer to a null-terminated string that specifies the name of the server that manages the printer.
    'pPrinterName
    'Pointer to a null-terminated string that specifies a buffer used to receive the name of the printer.
    'pShareName
    'Pointer to a null-terminated string that specifies the printer share name for the printer.
    'pPortName
    'Pointer to a null-terminated string that specifies the name of the port that the printer is attached to.
    'pDriverName
    'Pointer to a null-terminated string that specifies the name of the installed printer driver.
    'pComment
    'Pointer to a null-terminated string that specifies the printer comment.
    'pLocation
    'Pointer to a null-terminated string that specifies the location (for example, 2nd Floor Utility Room) of the printer.
    'pDevMode
    'Pointer to a DEVMODE structure that specifies driver-defined printer configuration data.
    'pSepFile
    'Pointer to a null-terminated string that specifies the full path to the separator file used by the indicated printer. 
    'pPrintProcessor
    'Pointer to a null-terminated string that specifies the name of the installed print processor.
    'pDatatype
    'Pointer to a null-terminated string that specifies the type of data that is used by the print processor.
    'pParameters
    'Pointer to a null-terminated string that specifies additional parameters defined by the printer's print processor.
    'pSecurityDescriptor
    'Pointer to a SECURITY_DESCRIPTOR structure that indicates the access rights to the printer.
    'Attributes
    'Specifies the attributes of a printer.
    'Priority
    'Specifies the priority of the printer relative to other printers that are printing the same print device. 0 is the lowest priority.
    'DefaultPriority
    'Specifies the default priority a job sent to this printer will be given, if a priority is not set for the document.
    'StartTime
    'Specifies the start time, in minutes past Greenwich Mean Time, for the printer. For example, if it is 4:30 A.M., 
    'the value of StartTime will be 270.
    'UntilTime
    'Specifies the end time, in minutes past Greenwich Mean Time for the printer.
    'Status
    'Specifies the status of the printer. Possible values are as follows.

    ' --------------------------------------------------------------------

    ' Printer statuses
    Public Const PRINTER_STATUS_BUSY As Integer = &H200              ' Printer is busy
    ''' <summary>
    ''' Each status takes its own bit, so a printer can report several at once and each one is
    ''' tested independently.
    ''' </summary>
    Public Const PRINTER_STATUS_DOOR_OPEN As Integer = &H400000    ' Printer's door is open
    Public Const PRINTER_STATUS_ERROR As Integer = &H2               ' Printer is in an error state
    Public Const PRINTER_STATUS_INITIALIZING As Integer = &H8000     ' Printer is initializing
    Public Const PRINTER_STATUS_IO_ACTIVE As Integer = &H100         ' Printer is in receiving data
    Public Const PRINTER_STATUS_MANUAL_FEED As Integer = &H20        ' Printer is in manual feed state
    Public Const PRINTER_STATUS_NO_TONER As Integer = &H40000      ' Printer is out of toner
    Public Const PRINTER_STATUS_NOT_AVAILABLE As Integer = &H1000    ' Printer is not available for printing
    Public Const PRINTER_STATUS_OFFLINE As Integer = &H80            ' Printer is off line
    Public Const PRINTER_STATUS_OUT_OF_MEMORY As Integer = &H200000 'Printer has run out of memory
    Public Const PRINTER_STATUS_OUTPUT_BIN_FULL As Integer = &H800   ' Printer's output bin is full
    Public Const PRINTER_STATUS_PAGE_PUNT As Integer = &H80000       ' Printer cant print a page 
    Public Const PRINTER_STATUS_PAPER_JAM As Integer = &H8           ' Printer is jammed
    Public Const PRINTER_STATUS_PAPER_OUT As Integer = &H10          ' Printer is out of paper
    Public Const PRINTER_STATUS_PAPER_PROBLEM As Integer = &H40      ' Printer has a paper problem
    Public Const PRINTER_STATUS_PAUSED As Integer = &H1              ' Printer is paused
    Public Const PRINTER_STATUS_PENDING_DELETION As Integer = &H4   ' Printer is being deleted
    Public Const PRINTER_STATUS_PRINTING As Integer = &H400         ' Printer is printing
    Public Const PRINTER_STATUS_PROCESSING As Integer = &H4000      ' Printer is processing (STILL in the spool???)
    Public Const PRINTER_STATUS_TONER_LOW As Integer = &H20000    ' Toner is low
    Public Const PRINTER_STATUS_USER_INTERVENTION As Integer = &H100000 ' User intervation required
    Public Const PRINTER_STATUS_WAITING As Integer = &H2000
    Public Const PRINTER_STATUS_WARMING_UP As Integer = &H10000
End Module
