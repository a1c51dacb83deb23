' Holds only nested interop layouts and constants: printer device-mode, print-dialog, device-name
' and printer-info layouts for Win32 calls, string codes for message dialogs, a terminal-services
' info-class enum and crypto error codes. This part has no methods. Marshalling copies fields in
' declaration order, so each layout's field order and sizes must match the native structure byte
' for byte.
Imports System
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Math
Imports System.Text.Encoding

Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ControlChars


Partial Public Class CLN__STD

    ''' <summary>
    ''' ANSI form of the Win32 DEVMODE. No CharSet is given, so each ByValTStr name marshals as 32
    ''' single-byte characters. The layout stops at dmDisplayFrequency, so it covers only the
    ''' shorter, older part of the structure.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class DEVMODE_TYPEANSI
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmDeviceName As String
        Public dmSpecVersion As Short
        Public dmDriverVersion As Short
        ''' <summary>
        ''' dmSize holds the byte size of the public part and dmDriverExtra the size of the
        ''' driver-private data that follows it in memory.
        ''' </summary>
        Public dmSize As Short
        Public dmDriverExtra As Short
        Public dmFields As Int32
        Public dmOrientation As Short
        Public dmPaperSize As Short
        Public dmPaperLength As Short
        Public dmPaperWidth As Short
        Public dmScale As Short
        Public dmCopies As Short
        Public dmDefaultSource As Short
        Public dmPrintQuality As Short
        Public dmColor As Short
        Public dmDuplex As Short
        Public dmYResolution As Short
        Public dmTTOption As Short
        Public dmCollate As Short
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmFormName As String
        Public dmUnusedPadding As Short
        Public dmBitsPerPel As Short
        Public dmPelsWidth As Int32
        Public dmPelsHeight As Int32
        Public dmDisplayFlags As Int32
        Public dmDisplayFrequency As Int32
    End Class

    ''' <summary>
    ''' Unicode form of DEVMODE: CharSet.Unicode makes each 32-character name take 64 bytes, and the
    ''' ICM, media, dither, reserved and panning fields follow dmDisplayFrequency.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Class DEVMODE_TYPE
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmDeviceName As String
        Public dmSpecVersion As Short
        Public dmDriverVersion As Short
        Public dmSize As Short
        Public dmDriverExtra As Short
        Public dmFields As Int32
        Public dmOrientation As Short
        Public dmPaperSize As Short
        Public dmPaperLength As Short
        Public dmPaperWidth As Short
        Public dmScale As Short
        Public dmCopies As Short
        Public dmDefaultSource As Short
        Public dmPrintQuality As Short
        Public dmColor As Short
        Public dmDuplex As Short
        Public dmYResolution As Short
        Public dmTTOption As Short
        Public dmCollate As Short
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmFormName As String
        Public dmUnusedPadding As Short
        Public dmBitsPerPel As Short
        Public dmPelsWidth As Int32
        Public dmPelsHeight As Int32
        Public dmDisplayFlags As Int32
        Public dmDisplayFrequency As Int32
        Public dmICMMethod As Int32
        Public dmICMIntent As Int32
        Public dmMediaType As Int32
        Public dmDitherType As Int32
        Public dmReserved1 As Int32
        Public dmReserved2 As Int32
        Public dmPanningHeight As Int32
        Public dmPositionX As Int32
        Public dmPositionY As Int32
    End Class

    ''' <summary>
    ''' PRINTDLG layout for the common print dialog. Pack:=1 removes alignment padding, so the
    ''' IntPtr after nCopies sits directly after that Int16. lStructSize must carry the marshalled
    ''' size of this class.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Class PRINTDLG_TYPE
        Public lStructSize As Integer
        Public hwndOwner As IntPtr
        ''' <summary>
        ''' hDevMode and hDevNames are global memory handles, not pointers, and their DEVMODE and
        ''' DEVNAMES contents are reached through GlobalLock.
        ''' </summary>
        Public hDevMode As IntPtr
        Public hDevNames As IntPtr
        Public hDC As IntPtr
        Public Flags As Integer
        Public nFromPage As Int16
        Public nToPage As Int16
        Public nMinPage As Int16
        Public nMaxPage As Int16
        Public nCopies As Int16
        Public hInstance As IntPtr
        Public lCustData As IntPtr
        Public lpfnPrintHook As IntPtr
        Public lpfnSetupHook As IntPtr
        Public lpPrintTemplateName As String
        Public lpSetupTemplateName As String
        Public hPrintTemplate As IntPtr
        Public hSetupTemplate As IntPtr
    End Class

    ' ** costanti e strutture per gestione messaggi x Win_Msg **
    Public Class ThMsg
        Public Const MSG_ERROR As String = ""
        Public Const MSG_INFO As String = "MSG_INFO"
        Public Const MSG_EXCLAMATION As String = "MSG_EXCLAMATION"
        Public Const MSG_OKCANC As String = "MSG_OKCANC"
        Public Const MSG_CANCOK As String = "MSG_CANCOK"
        Public Const MSG_YESNO As String = "MSG_YESNO"
        Public Const MSG_NOYES As String = "MSG_NOYES"
        Public Const MSG_YESNOCANC As String = "MSG_YESNOCANC"
        Public Const MSG_NOYESCANC As String = "MSG_NOYESCANC"
        Public Const MSG_CANCYESNO As String = "MSG_CANCYESNO"
        Public Const INPUTBOX As String = "INPUTBOX"
        Public Const INPUTBOXNUM As String = "INPUTBOXNUM"
        Public Const INPUTBOXDATA As String = "INPUTBOXDATA"
        Public Const INPUTPWD As String = "INPUTPWD"
        Public Const MSG_ABORTRETRYIGNORE As String = "MSG_ABORTIGNORERETRY"
        Public Const MSG_IGNORERETRAYABORT As String = "MSG_IGNORERETRAYABORT"
        Public Const MSG_RETRAYIGNOREABORT As String = "MSG_RETRAYIGNOREABORT"
        Public Const MSG_RETRYCANCEL As String = "MSG_RETRYCANCEL"
        Public Const MSG_CANCELRETRY As String = "MSG_CANCELRETRY"
        ''' <summary>
        ''' These are result words a dialog returns, kept apart from the MSG_ and INPUT style codes
        ''' above. Every value in this class is a distinct string, so one string parameter can carry
        ''' any of them unambiguously.
        ''' </summary>
        Public Const RETVALUE_OK As String = "OK"
        Public Const RETVALUE_YES As String = "YES"
        Public Const RETVALUE_NO As String = "NO"
        Public Const RETVALUE_CANCEL As String = "CANCEL"
        Public Const RETVALUE_RETRAY As String = "RETRAY"
        Public Const RETVALUE_IGNORE As String = "IGNORE"
        Public Const RETVALUE_ABORT As String = "ABORT"
        Public Const SETFOCUS As String = "SETFOCUS"
        Public Const CALL_PROCESSSTART As String = "CALL_PROCESSSTART"
    End Class
	
    ''' <summary>
    ''' Numbered from 0 in declaration order, so each value is the member's position: WTSSessionId
    ''' is 4, WTSUserName 5, WTSClientAddress 14 and WTSOutgoingFrames 22. Inserting or removing a
    ''' member shifts every later value.
    ''' </summary>
    Public Enum WTS_INFO_CLASS As Integer
        WTSInitialProgram
        WTSApplicationName
        WTSWorkingDirectory
        WTSOEMIdWTSOEMIdNot
        WTSSessionId
        WTSUserName
        WTSWinStationName
        WTSDomainName
        WTSConnectState
        WTSClientBuildNumber
        WTSClientName
        WTSClientDirectory
        WTSClientProductId
        WTSClientHardwareId
        WTSClientAddress
        WTSClientDisplay
        WTSClientProtocolType
        WTSIdleTime
        WTSLogonTime
        WTSIncomingBytes
        WTSOutgoingBytes
        WTSIncomingFrames
        WTSOutgoingFrames
    End Enum
	
    ''' <summary>
    ''' DEVNAMES header: the four Short fields take 8 bytes, and the offsets count characters from
    ''' the start of the block. With ANSI marshalling, an offset of 8 points at the first character
    ''' of extra, which holds up to 100 characters of the null-terminated driver, device and port
    ''' names.
    ''' </summary>
    Public Structure DEVNAMES_TYPE
        Dim wDriverOffset As Short
        Dim wDeviceOffset As Short
        Dim wOutputOffset As Short
        Dim wDefault As Short
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=100)> Public extra As String
    End Structure
	
    ''' <summary>
    ''' PRINTER_INFO_2 as filled by level-2 printer queries. LPStr makes each name an ANSI string
    ''' pointer, and pDevMode stays a raw IntPtr so the DEVMODE block it points to can be read
    ''' separately.
    ''' </summary>
    Public Structure PRINTER_INFO_2
        <MarshalAs(UnmanagedType.LPStr)> Dim pServerName As String
        <MarshalAs(UnmanagedType.LPStr)> Dim pPrinterName As String
        <MarshalAs(UnmanagedType.LPStr)> Dim pShareName As String
        <MarshalAs(UnmanagedType.LPStr)> Dim pPortName As String
        <MarshalAs(UnmanagedType.LPStr)> Dim pDriverName As String
        <MarshalAs(UnmanagedType.LPStr)> Dim pComment As String
        <MarshalAs(UnmanagedType.LPStr)> Dim pLocation As String
        Dim pDevMode As IntPtr
        <MarshalAs(UnmanagedType.LPStr)> Dim pSepFile As String
        <MarshalAs(UnmanagedType.LPStr)> Dim pPrintProcessor As String
        <MarshalAs(UnmanagedType.LPStr)> Dim pDatatype As String
        <MarshalAs(UnmanagedType.LPStr)> Dim pParameters As String
        Dim pSecurityDescriptor As IntPtr
        Dim Attributes As Int32
        Dim Priority As Int32
        Dim DefaultPriority As Int32
        Dim StartTime As Int32
        Dim UntilTime As Int32
        Dim Status As Int32
        Dim cJobs As Int32
        Dim AveragePPM As Int32
    End Structure
	
    ''' <summary>
    ''' PRINTER_DEFAULTS for opening a printer. pDatatype and pDevMode are IntPtr so IntPtr.Zero can
    ''' be passed, and DesiredAccess is the requested access mask.
    ''' </summary>
    Public Structure PRINTER_DEFAULTS
        Dim pDatatype As IntPtr
        Dim pDevMode As IntPtr
        Dim DesiredAccess As Int32
    End Structure
	
    ''' <summary>
    ''' Values start at 1, so a variable of this enum left at 0 matches neither encryption type.
    ''' </summary>
    Public Enum busCryptoEncryptionType
        busBlockEncryption = 1
        busStreamEncryption = 2
    End Enum
	
    ''' <summary>
    ''' These are HRESULT-style codes with the severity bit set and facility 4, so as Integer they
    ''' are negative: busErrorAquiringContext is -2147220448, and the nine members run consecutively
    ''' up to &amp;H80040428.
    ''' </summary>
    Enum busCryptoErrors As Integer
        busErrorAquiringContext = &H80040420
        busErrorCreatingHash = &H80040421
        busErrorCreatingHashData = &H80040422
        busErrorDerivingKey = &H80040423
        busErrorEncryptingData = &H80040424
        busErrorDecryptingData = &H80040425
        busErrorInvalidHexString = &H80040426
        busErrorMissingParameter = &H80040427
        busErrorBadEncryptionType = &H80040428
    End Enum
	
End Class
