' Declares the Win32 imports, numeric constants and one enum that this partial class uses: imports
' cover the service manager, top-level windows, terminal sessions, printer settings, global memory
' and the CryptoAPI, and the constants cover licence bit masks, table identifiers and number
' formats. No method bodies appear here, so every behaviour comes from the native calls and from
' the class's other parts that use these names. The printer imports are meant to be used together:
' a handle from OpenPrinter goes to DocumentProperties, GetPrinter or SetPrinter and is then
' released with ClosePrinter. A DEVMODE block follows its own order: size it, allocate it with
' GlobalAlloc, lock it, fill it with CopyMemory, unlock it and free it. The licence constants are
' single bits that combine with Or and are tested with And, and TipoTabella takes its values from
' the table constants, so an enum value and its integer always agree.
#Region "Option e Imports"
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices
Imports System.Management
#End Region

Partial Public Class CLN__STD
  ' -----------------------------------------------------------------------
  Private Const GENERIC_EXECUTE As Integer = &H20000000
  ''' <summary>
  ''' &amp;H80000000 has the sign bit set, so as an Integer it is -2147483648, but it still passes
  ''' to native code as the same 32 bits.
  ''' </summary>
  Private Const GENERIC_READ As Integer = &H80000000
  ''' <summary>
  ''' Access rights combine with Or; for example, GENERIC_READ Or GENERIC_WRITE gives
  ''' &amp;HC0000000, which as an Integer is negative.
  ''' </summary>
  Private Const GENERIC_WRITE As Integer = &H40000000
  ''' <summary>
  ''' Flags for the wFlags argument of SetWindowPos; passing one of them hides or shows the window
  ''' whose handle is given.
  ''' </summary>
  Private Const SWP_HIDEWINDOW As Integer = &H80
  Private Const SWP_SHOWWINDOW As Integer = &H40

  ' -----------------------------------------------------------------------
  Private Const WTS_CURRENT_SERVER_HANDLE As Integer = 0
  ' -----------------------------------------------------------------------
  Private Shared dtCodificaPwd As Date
  ' -----------------------------------------------------------------------------
  ' USO DEI SERVIZI W32
  ' -----------------------------------------------------------------------------
  Private Declare Function OpenSCManager Lib "advapi32.dll" Alias "OpenSCManagerA" (ByVal lpMachineName As String, ByVal lpDatabaseName As String, ByVal dwDesiredAccess As Integer) As Integer
  ''' <summary>
  ''' Releases a handle returned by OpenSCManager, and each successful open needs one close. Handles
  ''' are typed Integer here, so they travel as 32-bit values.
  ''' </summary>
  Private Declare Function CloseServiceHandle Lib "advapi32.dll" (ByVal hSCObject As Integer) As Integer
  ''' <summary>
  ''' ANSI lookup of a top-level window by class name, title or both. Passing Nothing for one of the
  ''' strings matches any value, and a result of 0 means no match, so test for 0 before passing the
  ''' handle on.
  ''' </summary>
  Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
  ''' <summary>
  ''' Takes the window handle from FindWindow. The position and size values take effect unless flags
  ''' in wFlags tell the call to ignore them, and a nonzero result means success.
  ''' </summary>
  Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
  ''' <summary>
  ''' Auto only chooses a character set here, because the call takes and returns integers. nIndex
  ''' selects the metric, and the result is in pixels or is a count, depending on that index.
  ''' </summary>
  Private Declare Auto Function GetSystemMetrics Lib "user32.dll" (ByVal nIndex As Integer) As Integer
  ''' <summary>
  ''' Frees the native buffer that WTSQuerySessionInformation returns in ppBuffer. Copy the data
  ''' into managed memory before this call, because the pointer is invalid afterwards.
  ''' </summary>
  Private Declare Sub WTSFreeMemory Lib "wtsapi32.dll" (ByVal memory As IntPtr)
  ''' <summary>
  ''' Returns the session attached to the physical console, which can differ from the caller's own
  ''' session under Remote Desktop. When no session is attached it returns &amp;HFFFFFFFF, which as
  ''' an Integer is -1.
  ''' </summary>
  Private Declare Auto Function WTSGetActiveConsoleSessionId Lib "kernel32.dll" () As Integer
  ''' <summary>
  ''' Pass WTS_CURRENT_SERVER_HANDLE (0) for the local machine. A nonzero result means ppBuffer
  ''' points to pCount bytes of native memory, which must go back through WTSFreeMemory; Auto makes
  ''' any string data Unicode on current Windows.
  ''' </summary>
  Private Declare Auto Function WTSQuerySessionInformation Lib "wtsapi32.dll" _
        (ByVal hServer As Integer, ByVal SessionId As Integer, ByVal InfoClass As WTS_INFO_CLASS, ByRef ppBuffer As IntPtr, ByRef pCount As Integer) As Integer

  ''' <summary>
  ''' Three plain codes, 0, 1 and 2, not bit flags, so compare them with = and not with And.
  ''' </summary>
  Public Const bsPrNoset As Integer = 0
  Public Const bsPrSetnoqta As Integer = 1
  Public Const bsPrSetsiqta As Integer = 2

  ''' <summary>
  ''' Visual Basic Declare statements already record the last error for Marshal.GetLastWin32Error;
  ''' this import reads whatever value the thread holds at the moment it runs.
  ''' </summary>
  Public Declare Function GetLastError Lib "kernel32.dll" () As Integer

#Region "Definizione dei Flag"

  ''' <summary>
  ''' &amp;HFFFFFFFF as an Integer is -1, the mode index that asks for the current display settings
  ''' instead of a stored mode.
  ''' </summary>
  Public Const ENUM_CURRENT_SETTINGS As Integer = &HFFFFFFFF
  ''' <summary>
  ''' Fixed lengths, in characters, of the device-name and form-name fields of a DEVMODE. A managed
  ''' DEVMODE layout must use these sizes so that the fields after them land at the right offsets.
  ''' </summary>
  Public Const CCDEVICENAME As Integer = 32
  Public Const CCFORMNAME As Integer = 32

  ''' <summary>
  ''' Printer access bits for the DesiredAccess member of the defaults passed to OpenPrinter.
  ''' PRINTER_ACCESS_USE is enough to read settings, while changing printer-wide settings needs the
  ''' administer bit.
  ''' </summary>
  Public Const PRINTER_ACCESS_ADMINISTER As Integer = &H4
  Public Const PRINTER_ACCESS_USE As Integer = &H8

  ''' <summary>
  ''' Standard rights block (&amp;HF0000) that PRINTER_ALL_ACCESS builds on.
  ''' </summary>
  Public Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000

  ''' <summary>
  ''' Works out to &amp;HF0000 Or &amp;H4 Or &amp;H8 = &amp;HF000C (983052). OpenPrinter fails with
  ''' this value unless the caller has administer rights on the printer.
  ''' </summary>
  Public Const PRINTER_ALL_ACCESS As Integer = _
      (STANDARD_RIGHTS_REQUIRED _
      Or PRINTER_ACCESS_ADMINISTER _
      Or PRINTER_ACCESS_USE)

  ' memory constants
  Public Const GMEM_FIXED As Short = &H0S
  ''' <summary>
  ''' A moveable block from GlobalAlloc has no fixed address until GlobalLock returns a pointer, and
  ''' it must be unlocked before GlobalFree. These Short values widen to the Integer wFlags without
  ''' loss.
  ''' </summary>
  Public Const GMEM_MOVEABLE As Short = &H2S
  ''' <summary>
  ''' GMEM_MOVEABLE Or GMEM_ZEROINIT = &amp;H42, which gives a moveable block whose bytes start at
  ''' zero, so unset DEVMODE fields read as 0.
  ''' </summary>
  Public Const GMEM_ZEROINIT As Short = &H40S

  ''' <summary>
  ''' Raw DocumentProperties mode bits, given their buffer names just below.
  ''' </summary>
  Public Const DM_MODIFY As Integer = 8
  Public Const DM_COPY As Integer = 2
  ''' <summary>
  ''' Bit for dmCollate in the DEVMODE dmFields member. It is declared Integer because &amp;H8000
  ''' written as a Short literal would be -32768.
  ''' </summary>
  Public Const DM_COLLATE As Integer = &H8000 'equals 32768

  ''' <summary>
  ''' DocumentProperties modes: DM_IN_BUFFER merges the DEVMODE passed in, and DM_OUT_BUFFER writes
  ''' the result to the output pointer; Or-ing them gives 10. With fMode 0 and null buffers, the
  ''' call returns the byte size a DEVMODE buffer needs, which is how the buffer is sized before
  ''' allocation.
  ''' </summary>
  Public Const DM_IN_BUFFER As Integer = DM_MODIFY
  Public Const DM_OUT_BUFFER As Integer = DM_COPY


  ' DEVMODE data members
  Public Const DM_ORIENTATION As Short = &H1S
  ''' <summary>
  ''' Bits of DEVMODE dmFields. A field change counts only when its bit is set; for example,
  ''' changing orientation and paper size needs dmFields to include DM_ORIENTATION Or DM_PAPERSIZE =
  ''' 3.
  ''' </summary>
  Public Const DM_PAPERSIZE As Short = &H2S
  Public Const DM_PAPERLENGTH As Short = &H4S
  Public Const DM_PAPERWIDTH As Short = &H8S
  Public Const DM_SCALE As Short = &H10S
  ''' <summary>
  ''' Copy count and duplex bits; dmCopies and dmDuplex are honoured only when these are set in
  ''' dmFields.
  ''' </summary>
  Public Const DM_COPIES As Short = &H100S
  Public Const DM_DEFAULTSOURCE As Short = &H200S
  ''' <summary>
  ''' Quality, colour and resolution bits, for the matching DEVMODE members in the same way.
  ''' </summary>
  Public Const DM_PRINTQUALITY As Short = &H400S
  Public Const DM_COLOR As Short = &H800S
  Public Const DM_DUPLEX As Short = &H1000S
  Public Const DM_YRESOLUTION As Short = &H2000S
  Public Const DM_TTOPTION As Short = &H4000S
  ' valori dei membri DEVMODE
  Public Const DMPAPER_A4 As Short = 9
  ''' <summary>
  ''' Values for dmOrientation, which need DM_ORIENTATION in dmFields.
  ''' </summary>
  Public Const DMORIENT_PORTRAIT As Short = 1
  Public Const DMORIENT_LANDSCAPE As Short = 2
  ''' <summary>
  ''' Values for dmColor, which need DM_COLOR in dmFields.
  ''' </summary>
  Public Const DMCOLOR_MONOCHROME As Short = 1
  Public Const DMCOLOR_COLOR As Short = 2
  ''' <summary>
  ''' Values for dmCollate, 0 or 1, which need DM_COLLATE in dmFields.
  ''' </summary>
  Public Const DMCOLLATE_FALSE As Short = 0
  Public Const DMCOLLATE_TRUE As Short = 1
  'inizializzazione common dialog printer
  Public Const PD_ALLPAGES As Short = &H0S
  ''' <summary>
  ''' Flags for the structure passed to PrintDlg; PD_ALLPAGES is 0, so it adds nothing when Or-ed
  ''' in. These flags mix Short and Integer, so a combination must be held in an Integer; for
  ''' example, PD_RETURNDC Or PD_USEDEVMODECOPIESANDCOLLATE = &amp;H40100.
  ''' </summary>
  Public Const PD_COLLATE As Short = &H10S
  ''' <summary>
  ''' Values of &amp;H8000 and above are declared Integer because they do not fit a positive Short.
  ''' </summary>
  Public Const PD_DISABLEPRINTTOFILE As Integer = &H80000
  Public Const PD_ENABLEPRINTHOOK As Short = &H1000S
  Public Const PD_ENABLEPRINTTEMPLATE As Short = &H4000S
  Public Const PD_ENABLEPRINTTEMPLATEHANDLE As Integer = &H10000
  Public Const PD_ENABLESETUPHOOK As Short = &H2000S
  ''' <summary>
  ''' &amp;H8000 is 32768 as an Integer; written as a Short literal it would turn negative and
  ''' sign-extend when Or-ed into an Integer.
  ''' </summary>
  Public Const PD_ENABLESETUPTEMPLATE As Integer = &H8000
  Public Const PD_ENABLESETUPTEMPLATEHANDLE As Integer = &H20000
  Public Const PD_HIDEPRINTTOFILE As Integer = &H100000
  Public Const PD_NONETWORKBUTTON As Integer = &H200000
  Public Const PD_NOPAGENUMS As Short = &H8S
  Public Const PD_NOSELECTION As Short = &H4S
  Public Const PD_NOWARNING As Short = &H80S
  Public Const PD_PAGENUMS As Short = &H2S
  Public Const PD_PRINTSETUP As Short = &H40S
  Public Const PD_PRINTTOFILE As Short = &H20S
  ''' <summary>
  ''' Asks the dialog to return a device context for the chosen printer in the structure's hDC
  ''' member.
  ''' </summary>
  Public Const PD_RETURNDC As Short = &H100S
  ''' <summary>
  ''' Returns the default printer's settings without showing the dialog; the structure's DEVMODE and
  ''' DEVNAMES handles must be zero on entry.
  ''' </summary>
  Public Const PD_RETURNDEFAULT As Short = &H400S
  Public Const PD_RETURNIC As Short = &H200S
  Public Const PD_SELECTION As Short = &H1S
  Public Const PD_SHOWHELP As Short = &H800S
  ''' <summary>
  ''' Both names hold &amp;H40000, so either one sets the same bit. With that bit set, the copy
  ''' count and collation come from the DEVMODE instead of the dialog structure.
  ''' </summary>
  Public Const PD_USEDEVMODECOPIES As Integer = &H40000 'equivalent to PD_USEDEVMODECOPIESANDCOLLATE
  Public Const PD_USEDEVMODECOPIESANDCOLLATE As Integer = &H40000
#End Region

#Region "Moduli Software"
  ' costanti per controllo licenze
  Public Const bsModCG As Integer = 1
  ''' <summary>
  ''' Each licence constant is one bit, doubling from 1 in bsModCG. A licence mask is an Or of them;
  ''' for example, bsModCG Or bsModVE = 5, and (5 And bsModOR) = 0 shows that bit is absent.
  ''' </summary>
  Public Const bsModOR As Integer = 2
  Public Const bsModVE As Integer = 4
  Public Const bsModPR As Integer = 8
  Public Const bsModST As Integer = 16
  Public Const bsModMG As Integer = 32
  Public Const bsModDB As Integer = 64
  Public Const bsModCI As Integer = 128
  Public Const bsModCE As Integer = 256
  Public Const bsModORCL As Integer = 512
  Public Const bsModGT As Integer = 1024
  Public Const bsModCN As Integer = 2048
  Public Const bsModAS As Integer = 4096
  Public Const bsModPI As Integer = 8192
  Public Const bsModIE As Integer = 16384
  Public Const bsModRA As Integer = 32768
  Public Const bsModTV As Integer = 65536
  Public Const bsModPM As Integer = 131072
  Public Const bsModIC As Integer = 262144
  Public Const bsModCT As Integer = 524288
  Public Const bsModPE As Integer = 1048576
  ''' <summary>
  ''' Numbered names still own their bit, so a mask built from bsModAll includes them.
  ''' </summary>
  Public Const bsMod22 As Integer = 2097152
  Public Const bsMod23 As Integer = 4194304
  Public Const bsModTE As Integer = 8388608
  Public Const bsMod25 As Integer = 16777216
  Public Const bsModSM As Integer = 33554432
  Public Const bsModCP As Integer = 67108864
  Public Const bsModSQ As Integer = 134217728
  Public Const bsMod29 As Integer = 268435456
  Public Const bsMod30 As Integer = 536870912
  ''' <summary>
  ''' 1073741823 is &amp;H3FFFFFFF, the Or of all thirty bits from 1 through 536870912. It stops
  ''' before 1073741824 and the sign bit, so the mask stays positive.
  ''' </summary>
  Public Const bsModAll As Integer = 1073741823

  ' costanti utilizzate per controllo moduli EXTRA
  Public Const bsModExtCP2 As Integer = 1
  Public Const bsModExtRET As Integer = 2
  Public Const bsModExtTCO As Integer = 4
  Public Const bsModExtNOT As Integer = 8
  Public Const bsModExtANB As Integer = 16
  Public Const bsModExtCRM As Integer = 32
  Public Const bsModExtPIK As Integer = 64
  Public Const bsModExtPAR As Integer = 128
  Public Const bsModExtCON As Integer = 256
  Public Const bsModExtANG As Integer = 512
  Public Const bsModExtCGE As Integer = 1024
  Public Const bsModExtORE As Integer = 2048
  Public Const bsModExtMGE As Integer = 4096
  Public Const bsModExtCGS As Integer = 8192
  Public Const bsModExtF24 As Integer = 16384
  Public Const bsModExtLEX As Integer = 32768
  Public Const bsModExtVE2 As Integer = 65536
  Public Const bsModExtINT As Integer = 131072
  Public Const bsModExtNSS As Integer = 262144
  Public Const bsModExtSSE As Integer = 524288
  Public Const bsModExtEIV As Integer = 1048576
  Public Const bsModExtTCP As Integer = 2097152
  Public Const bsModExtCAS As Integer = 4194304
  Public Const bsModExt740 As Integer = 8388608
  Public Const bsModExtBNF As Integer = 16777216
  Public Const bsModExtXNT As Integer = 33554432
  Public Const bsModExtDWH As Integer = 67108864
  Public Const bsModExt28 As Integer = 134217728
  Public Const bsModExt29 As Integer = 268435456
  Public Const bsModExt30 As Integer = 536870912
  ''' <summary>
  ''' Same thirty-bit mask as bsModAll, &amp;H3FFFFFFF, applied to this set.
  ''' </summary>
  Public Const bsModExtAll As Integer = 1073741823

  ''' <summary>
  ''' A third bit set on the same values, with its own thirty-bit all mask at the end.
  ''' </summary>
  Public Const bsModSupIPL As Integer = 1
  Public Const bsModSupRPL As Integer = 2
  Public Const bsModSupRME As Integer = 4
  Public Const bsModSupWCR As Integer = 8
  Public Const bsModSupWSS As Integer = 16
  Public Const bsModSupEMA As Integer = 32
  Public Const bsModSupDWE As Integer = 64
  Public Const bsModSupCAE As Integer = 128
  Public Const bsModSupBUD As Integer = 256
  Public Const bsModSupDKO As Integer = 512
  Public Const bsModSupTEN As Integer = 1024
  Public Const bsModSupTEX As Integer = 2048
  Public Const bsModSupGPV As Integer = 4096
  Public Const bsModSupGPE As Integer = 8192
  Public Const bsModSupGPR As Integer = 16384
  Public Const bsModSupGID As Integer = 32768
  ''' <summary>
  ''' Numbered name for bit value 65536 in this set.
  ''' </summary>
  Public Const bsModSup17 As Integer = 65536
  Public Const bsModSupNTP As Integer = 131072
  Public Const bsModSupBFP As Integer = 262144
  Public Const bsModSupAFI As Integer = 524288
  Public Const bsModSupEMP As Integer = 1048576
  Public Const bsModSupDII As Integer = 2097152
  Public Const bsModSupCEC As Integer = 4194304
  Public Const bsModSupBGE As Integer = 8388608
  Public Const bsModSupMVW As Integer = 16777216
  Public Const bsModSupCCC As Integer = 33554432
  Public Const bsModSup27 As Integer = 67108864
  Public Const bsModSupC64 As Integer = 134217728
  Public Const bsModSupSBF As Integer = 268435456
  Public Const bsModSup30 As Integer = 536870912
  Public Const bsModSupAll As Integer = 1073741823

  ''' <summary>
  ''' A fourth bit set, again starting at 1.
  ''' </summary>
  Public Const bsModSupExtJOR As Integer = 1
  Public Const bsModSupExt02 As Integer = 2
  Public Const bsModSupExt03 As Integer = 4
  Public Const bsModSupExt04 As Integer = 8
  Public Const bsModSupExtANB As Integer = 16
  Public Const bsModSupExtCU As Integer = 32
  Public Const bsModSupExtFEB As Integer = 64
  Public Const bsModSupExtTS As Integer = 128
  Public Const bsModSupExt09 As Integer = 256
  Public Const bsModSupExt10 As Integer = 512
  Public Const bsModSupExtAP As Integer = 1024
  Public Const bsModSupExt12 As Integer = 2048
  Public Const bsModSupExtCIT As Integer = 4096
  Public Const bsModSupExtST As Integer = 8192
  Public Const bsModSupExt15 As Integer = 16384
  Public Const bsModSupExt16 As Integer = 32768
  Public Const bsModSupExt17 As Integer = 65536
  Public Const bsModSupExtFEL As Integer = 131072
  Public Const bsModSupExtFEX As Integer = 262144
  Public Const bsModSupExtSMR As Integer = 524288
  Public Const bsModSupExt21 As Integer = 1048576
  Public Const bsModSupExt22 As Integer = 2097152
  Public Const bsModSupExtGDP As Integer = 4194304
  Public Const bsModSupExtGDX As Integer = 8388608
  ''' <summary>
  ''' No constant in this set takes 16777216, so that bit has no name here, yet bsModSupExtAll still
  ''' includes it.
  ''' </summary>
  Public Const bsModSupExtUPC As Integer = 33554432
  Public Const bsModSupExtUPO As Integer = 67108864
  Public Const bsModSupExtUPR As Integer = 134217728
  Public Const bsModSupExtUPS As Integer = 268435456
  Public Const bsModSupExt30 As Integer = 536870912
  ''' <summary>
  ''' &amp;H3FFFFFFF, all thirty low bits, including any without a name in this set.
  ''' </summary>
  Public Const bsModSupExtAll As Integer = 1073741823

  ' costanti utilizzate per controllo pattern
  Public Const bsModPtn01 As Integer = 1
  Public Const bsModPtn02 As Integer = 2
  Public Const bsModPtn03 As Integer = 4
  Public Const bsModPtn04 As Integer = 8
  Public Const bsModPtn05 As Integer = 16
  Public Const bsModPtn06 As Integer = 32
  Public Const bsModPtn07 As Integer = 64
  Public Const bsModPtn08 As Integer = 128
  Public Const bsModPtn09 As Integer = 256
  Public Const bsModPtn10 As Integer = 512
  Public Const bsModPtn11 As Integer = 1024
  Public Const bsModPtn12 As Integer = 2048
  Public Const bsModPtn13 As Integer = 4096
  Public Const bsModPtn14 As Integer = 8192
  Public Const bsModPtn15 As Integer = 16384
  Public Const bsModPtn16 As Integer = 32768
  Public Const bsModPtn17 As Integer = 65536
  Public Const bsModPtn18 As Integer = 131072
  Public Const bsModPtn19 As Integer = 262144
  Public Const bsModPtn20 As Integer = 524288
  Public Const bsModPtn21 As Integer = 1048576
  Public Const bsModPtn22 As Integer = 2097152
  Public Const bsModPtn23 As Integer = 4194304
  Public Const bsModPtn24 As Integer = 8388608
  Public Const bsModPtn25 As Integer = 16777216
  Public Const bsModPtn26 As Integer = 33554432
  Public Const bsModPtn27 As Integer = 67108864
  Public Const bsModPtn28 As Integer = 134217728
  Public Const bsModPtn29 As Integer = 268435456
  Public Const bsModPtn30 As Integer = 536870912
  ''' <summary>
  ''' Or of bsModPtn01 through bsModPtn30, which is 2^30 - 1.
  ''' </summary>
  Public Const bsModPtnAll As Integer = 1073741823

  ''' <summary>
  ''' Second pattern set, with the same numbering rule as bsModPtn.
  ''' </summary>
  Public Const bsModPtnExt01 As Integer = 1
  Public Const bsModPtnExt02 As Integer = 2
  Public Const bsModPtnExt03 As Integer = 4
  Public Const bsModPtnExt04 As Integer = 8
  Public Const bsModPtnExt05 As Integer = 16
  Public Const bsModPtnExt06 As Integer = 32
  Public Const bsModPtnExt07 As Integer = 64
  Public Const bsModPtnExt08 As Integer = 128
  Public Const bsModPtnExt09 As Integer = 256
  Public Const bsModPtnExt10 As Integer = 512
  Public Const bsModPtnExt11 As Integer = 1024
  Public Const bsModPtnExt12 As Integer = 2048
  Public Const bsModPtnExt13 As Integer = 4096
  Public Const bsModPtnExt14 As Integer = 8192
  Public Const bsModPtnExt15 As Integer = 16384
  Public Const bsModPtnExt16 As Integer = 32768
  Public Const bsModPtnExt17 As Integer = 65536
  Public Const bsModPtnExt18 As Integer = 131072
  Public Const bsModPtnExt19 As Integer = 262144
  Public Const bsModPtnExt20 As Integer = 524288
  Public Const bsModPtnExt21 As Integer = 1048576
  Public Const bsModPtnExt22 As Integer = 2097152
  Public Const bsModPtnExt23 As Integer = 4194304
  Public Const bsModPtnExt24 As Integer = 8388608
  Public Const bsModPtnExt25 As Integer = 16777216
  Public Const bsModPtnExt26 As Integer = 33554432
  Public Const bsModPtnExt27 As Integer = 67108864
  Public Const bsModPtnExt28 As Integer = 134217728
  Public Const bsModPtnExt29 As Integer = 268435456
  Public Const bsModPtnExt30 As Integer = 536870912
  ''' <summary>
  ''' Or of bsModPtnExt01 through bsModPtnExt30.
  ''' </summary>
  Public Const bsModPtnExtAll As Integer = 1073741823
#End Region

  ''' <summary>
  ''' Custom number format that groups thousands and rounds to whole units. With invariant
  ''' separators, 1234567.6 gives "1,234,568"; the separators follow the current culture, so Italian
  ''' culture gives "1.234.568".
  ''' </summary>
  Public Const FORMAT_LIRE As String = "#,##0"
  ''' <summary>
  ''' Same grouping with exactly two decimals; for example, 1234.567 gives "1,234.57" and 5 gives
  ''' "5.00".
  ''' </summary>
  Public Const FORMAT_LIREUR As String = "#,##0.00"
  ''' <summary>
  ''' Both counts are 2, the same number of decimals that FORMAT_LIREUR shows.
  ''' </summary>
  Public Const IMPORTIDEC As Integer = 2
  Public Const IMPORTIDECVAL As Integer = 2

#Region "Tabelle di sistema"
  ''' <summary>
  ''' Table identifiers 1 through 15 form a first block. TipoTabella takes its values from these
  ''' constants, so renumbering one also changes the matching enum member.
  ''' </summary>
  Public Const tabartico As Integer = 1
  Public Const tabartfasi As Integer = 2
  Public Const tabanagra As Integer = 3
  Public Const tabanagrac As Integer = 4
  Public Const tabanagraf As Integer = 5
  Public Const tabanagras As Integer = 6
  Public Const tabanagen As Integer = 7
  Public Const tabdestdiv As Integer = 8
  Public Const tabanagpc As Integer = 9
  Public Const tabcommess As Integer = 10
  Public Const tabsubcomm As Integer = 11
  Public Const tabanagca As Integer = 12
  Public Const tabtask As Integer = 13
  Public Const tableads As Integer = 14
  Public Const tabanazul As Integer = 15

  ''' <summary>
  ''' A second block starts at 48 and runs one value per constant up to 367; values 16 to 47 have no
  ''' constant.
  ''' </summary>
  Public Const tababi As Integer = 48
  Public Const tababicab As Integer = 49
  Public Const tabacmi As Integer = 50
  Public Const tabaext As Integer = 51
  Public Const tabaggi As Integer = 52
  Public Const taballa As Integer = 53
  Public Const taballb As Integer = 54
  Public Const tabammi As Integer = 55
  Public Const tabanaz As Integer = 56
  Public Const tabappr As Integer = 57
  Public Const tabarea As Integer = 58
  Public Const tabaspe As Integer = 59
  Public Const tabatec As Integer = 60
  Public Const tabatti As Integer = 61
  Public Const tabbanc As Integer = 62
  Public Const tabbilm As Integer = 63
  Public Const tabbotr As Integer = 64
  Public Const tabcaaf As Integer = 65
  Public Const tabcacc As Integer = 66
  Public Const tabcacd As Integer = 67
  Public Const tabcace As Integer = 68
  Public Const tabcage As Integer = 69
  Public Const tabcalb As Integer = 70
  Public Const tabcama As Integer = 71
  Public Const tabcamc As Integer = 72
  Public Const tabcamf As Integer = 73
  Public Const tabcamp As Integer = 74
  Public Const tabcana As Integer = 75
  Public Const tabcapa As Integer = 76
  Public Const tabcapi As Integer = 77
  Public Const tabcapl As Integer = 78
  Public Const tabcart As Integer = 79
  Public Const tabcatc As Integer = 80
  Public Const tabcate As Integer = 81
  Public Const tabcatf As Integer = 82
  Public Const tabcatp As Integer = 83
  Public Const tabcatq As Integer = 84
  Public Const tabcatt As Integer = 85
  Public Const tabcauc As Integer = 86
  Public Const tabcaum As Integer = 87
  Public Const tabcaus As Integer = 88
  Public Const tabcbol As Integer = 89
  Public Const tabccag As Integer = 90
  Public Const tabccam As Integer = 91
  Public Const tabccat As Integer = 92
  Public Const tabccip As Integer = 93
  Public Const tabccrd As Integer = 94
  Public Const tabcdoc As Integer = 95
  Public Const tabcdur As Integer = 96
  Public Const tabcena As Integer = 97
  Public Const tabcent As Integer = 98
  Public Const tabcfam As Integer = 99
  Public Const tabcfat As Integer = 100
  Public Const tabcfga As Integer = 101
  Public Const tabcfgo As Integer = 102
  Public Const tabcfgs As Integer = 103
  Public Const tabcfoa As Integer = 104
  Public Const tabcgpa As Integer = 105
  Public Const tabcgrp As Integer = 106
  Public Const tabchia As Integer = 107
  Public Const tabchip As Integer = 108
  Public Const tabcint As Integer = 109
  Public Const tabciva As Integer = 110
  Public Const tabclaq As Integer = 111
  Public Const tabclas As Integer = 112
  Public Const tabclca As Integer = 113
  Public Const tabcldn As Integer = 114
  Public Const tabclic As Integer = 115
  Public Const tabcliq As Integer = 116
  Public Const tabcmdp As Integer = 117
  Public Const tabcmer As Integer = 118
  Public Const tabcoce As Integer = 119
  Public Const tabcoga As Integer = 120
  Public Const tabcolo As Integer = 121
  Public Const tabconc As Integer = 122
  Public Const tabconf As Integer = 123
  Public Const tabcont As Integer = 124
  Public Const tabcope As Integer = 125
  Public Const tabcorg As Integer = 126
  Public Const tabcove As Integer = 127
  Public Const tabcovg As Integer = 128
  Public Const tabcovp As Integer = 129
  Public Const tabcpag As Integer = 130
  Public Const tabcpar As Integer = 131
  Public Const tabcpcl As Integer = 132
  Public Const tabcptr As Integer = 133
  Public Const tabcral As Integer = 134
  Public Const tabcred As Integer = 135
  Public Const tabcrgp As Integer = 136
  Public Const tabcsar As Integer = 137
  Public Const tabcscl As Integer = 138
  Public Const tabcset As Integer = 139
  Public Const tabcsub As Integer = 140
  Public Const tabctaf As Integer = 141
  Public Const tabctas As Integer = 142
  Public Const tabctaz As Integer = 143
  Public Const tabctct As Integer = 144
  Public Const tabctpt As Integer = 145
  Public Const tabctqp As Integer = 146
  Public Const tabctqs As Integer = 147
  Public Const tabctri As Integer = 148
  Public Const tabctru As Integer = 149
  Public Const tabctsf As Integer = 150
  Public Const tabctul As Integer = 151
  Public Const tabcurg As Integer = 152
  Public Const tabcval As Integer = 153
  Public Const tabcvuo As Integer = 154
  Public Const tabdcag As Integer = 155
  Public Const tabdccl As Integer = 156
  Public Const tabdcge As Integer = 157
  Public Const tabdfor As Integer = 158
  Public Const tabdich As Integer = 159
  Public Const tabdimd As Integer = 160
  Public Const tabdira As Integer = 161
  Public Const tabdire As Integer = 162
  Public Const tabdpro As Integer = 163
  Public Const tabdsed As Integer = 164
  Public Const tabdtge As Integer = 165
  Public Const tabduri As Integer = 166
  Public Const tabdwim As Integer = 167
  Public Const tabenas As Integer = 168
  Public Const tabenpa As Integer = 169
  Public Const tabesco As Integer = 170
  Public Const tabespr As Integer = 171
  Public Const tabform As Integer = 172
  Public Const tabgmer As Integer = 173
  Public Const tabgrce As Integer = 174
  Public Const tabgrua As Integer = 175
  Public Const tabgruc As Integer = 176
  Public Const tabimba As Integer = 177
  Public Const tabimmd As Integer = 178
  Public Const tabimps As Integer = 179
  Public Const tabinai As Integer = 180
  Public Const tabinps As Integer = 181
  Public Const tabinsg As Integer = 182
  Public Const tabinst As Integer = 183
  Public Const tabiraa As Integer = 184
  Public Const tabirac As Integer = 185
  Public Const tabirar As Integer = 186
  Public Const tabirpe As Integer = 187
  Public Const tabista As Integer = 188
  Public Const tablava As Integer = 189
  Public Const tablavo As Integer = 190
  Public Const tabling As Integer = 191
  Public Const tablipe As Integer = 192
  Public Const tablist As Integer = 193
  Public Const tablivq As Integer = 194
  Public Const tablmup As Integer = 195
  Public Const tablpro As Integer = 196
  Public Const tablsar As Integer = 197
  Public Const tablsel As Integer = 198
  Public Const tabmaca As Integer = 199
  Public Const tabmaga As Integer = 200
  Public Const tabmarc As Integer = 201
  Public Const tabmast As Integer = 202
  Public Const tabmesg As Integer = 203
  Public Const tabmfpr As Integer = 204
  Public Const tabmpor As Integer = 205
  Public Const tabmsos As Integer = 206
  Public Const tabngiu As Integer = 207
  Public Const tabnntc As Integer = 208
  Public Const tabnono As Integer = 209
  Public Const tabnote As Integer = 210
  Public Const tabntra As Integer = 211
  Public Const tabnuma As Integer = 212
  Public Const tabnumg As Integer = 213
  Public Const tabopes As Integer = 214
  Public Const tabpaga As Integer = 215
  Public Const tabpcam As Integer = 216
  Public Const tabpcon As Integer = 217
  Public Const tabpdon As Integer = 218
  Public Const tabpeac As Integer = 219
  Public Const tabpece As Integer = 220
  Public Const tabpecg As Integer = 221
  Public Const tabpepa As Integer = 222
  Public Const tabperv As Integer = 223
  Public Const tabpeve As Integer = 224
  Public Const tabport As Integer = 225
  Public Const tabpqua As Integer = 226
  Public Const tabprcr As Integer = 227
  Public Const tabprea As Integer = 228
  Public Const tabpres As Integer = 229
  Public Const tabprev As Integer = 230
  Public Const tabpriv As Integer = 231
  Public Const tabprog As Integer = 232
  Public Const tabprov As Integer = 233
  Public Const tabprve As Integer = 234
  Public Const tabpuce As Integer = 235
  Public Const tabqass As Integer = 236
  Public Const tabragg As Integer = 237
  Public Const tabrapp As Integer = 238
  Public Const tabrdim As Integer = 239
  Public Const tabregb As Integer = 240
  Public Const tabregi As Integer = 241
  Public Const tabrepa As Integer = 242
  Public Const tabrica As Integer = 243
  Public Const tabriel As Integer = 244
  Public Const tabrivi As Integer = 245
  Public Const tabrpeg As Integer = 246
  Public Const tabrsta As Integer = 247
  Public Const tabrtac As Integer = 248
  Public Const tabruaz As Integer = 249
  Public Const tabsatc As Integer = 250
  Public Const tabscpr As Integer = 251
  Public Const tabseta As Integer = 252
  Public Const tabsett As Integer = 253
  Public Const tabsgme As Integer = 254
  Public Const tabsiso As Integer = 255
  Public Const tabsmel As Integer = 256
  Public Const tabsmer As Integer = 257
  Public Const tabsoca As Integer = 258
  Public Const tabspce As Integer = 259
  Public Const tabspti As Integer = 260
  Public Const tabsstu As Integer = 261
  Public Const tabstac As Integer = 262
  Public Const tabstag As Integer = 263
  Public Const tabstat As Integer = 264
  Public Const tabstes As Integer = 265
  Public Const tabstso As Integer = 266
  Public Const tabstud As Integer = 267
  Public Const tabtaco As Integer = 268
  Public Const tabtacq As Integer = 269
  Public Const tabtagl As Integer = 270
  Public Const tabtcom As Integer = 271
  Public Const tabtcon As Integer = 272
  Public Const tabtdif As Integer = 273
  Public Const tabtest As Integer = 274
  Public Const tabtimp As Integer = 275
  Public Const tabtipa As Integer = 276
  Public Const tabtitp As Integer = 277
  Public Const tabtits As Integer = 278
  Public Const tabtopc As Integer = 279
  Public Const tabtopp As Integer = 280
  Public Const tabtops As Integer = 281
  Public Const tabtpan As Integer = 282
  Public Const tabtpbf As Integer = 283
  Public Const tabtpce As Integer = 284
  Public Const tabtpco As Integer = 285
  Public Const tabtpes As Integer = 286
  Public Const tabtpmo As Integer = 287
  Public Const tabtpro As Integer = 288
  Public Const tabtpse As Integer = 289
  Public Const tabtpsq As Integer = 290
  Public Const tabtpst As Integer = 291
  Public Const tabtrib As Integer = 292
  Public Const tabtric As Integer = 293
  Public Const tabtsca As Integer = 294
  Public Const tabttas As Integer = 295
  Public Const tabultc As Integer = 296
  Public Const tabumis As Integer = 297
  Public Const tabunic As Integer = 298
  Public Const tabusat As Integer = 299
  Public Const tabvalf As Integer = 300
  Public Const tabvalu As Integer = 301
  Public Const tabvarc As Integer = 302
  Public Const tabvari As Integer = 303
  Public Const tabvett As Integer = 304
  Public Const tabvpar As Integer = 305
  Public Const tabzone As Integer = 306
  ''' <summary>
  ''' Identifiers from 307 onward keep the same block numbering; only their names are longer.
  ''' </summary>
  Public Const tabcomuni As Integer = 307
  Public Const tabqpro As Integer = 308
  Public Const tabanacesp As Integer = 309
  Public Const tabd7percip As Integer = 310
  Public Const tabdistbas As Integer = 311
  Public Const tabopportun As Integer = 312
  Public Const tabalesets As Integer = 313
  Public Const tabproc As Integer = 314
  Public Const tabstab As Integer = 315
  Public Const tabgrlo As Integer = 316
  Public Const tabcract As Integer = 317
  Public Const tabchiam As Integer = 318
  ''' <summary>
  ''' Identifiers 319 to 322 lack the tab prefix but belong to the same numbering; the enum exposes
  ''' them as TABVPRO, ProcaG, ProceduG and TabMisc.
  ''' </summary>
  Public Const profil As Integer = 319
  Public Const schtbl As Integer = 320
  Public Const proced As Integer = 321
  Public Const tabelle As Integer = 322
  Public Const tabpcca As Integer = 323
  Public Const tabgru2 As Integer = 324
  Public Const tabclc2 As Integer = 325
  Public Const tabmac2 As Integer = 326
  Public Const tabanagca2 As Integer = 327
  Public Const tabdica As Integer = 328
  Public Const tabtcdc As Integer = 329
  Public Const tabdriv As Integer = 330
  Public Const tabcaca As Integer = 331
  Public Const tabvoca As Integer = 332
  Public Const tabscbg As Integer = 333
  Public Const tabescg As Integer = 334
  Public Const tabdivi As Integer = 335
  Public Const tabdicv As Integer = 336
  Public Const tabscen As Integer = 337
  Public Const tabtcex As Integer = 338
  Public Const tabdime As Integer = 339
  Public Const tabrere As Integer = 340
  Public Const tabreec As Integer = 341
  Public Const tabrepr As Integer = 342
  Public Const tabrecp As Integer = 343
  Public Const tabrett As Integer = 344
  Public Const tabtsla As Integer = 345
  Public Const tabtchi As Integer = 346
  Public Const tabstpg As Integer = 347
  Public Const tabnaut As Integer = 348
  Public Const tabprob As Integer = 349
  Public Const taberog As Integer = 350
  Public Const tabmodi As Integer = 351
  Public Const tabconfproc As Integer = 352
  Public Const tabvfgr As Integer = 353
  Public Const tabvfde As Integer = 354
  Public Const tabretailartico As Integer = 355
  Public Const tabretailanagra As Integer = 356
  Public Const tabrepc As Integer = 357
  Public Const tabsezd As Integer = 358
  Public Const tabcalop As Integer = 359
  Public Const tabseat As Integer = 360
  Public Const tabstco As Integer = 361
  Public Const tabcontatti As Integer = 362
  Public Const tabmodrich As Integer = 363
  Public Const tabcpos As Integer = 364
  Public Const tabsoec As Integer = 365
  Public Const tabtecn As Integer = 366
  ''' <summary>
  ''' 367 is the highest identifier declared here.
  ''' </summary>
  Public Const tablotx As Integer = 367

  ''' <summary>
  ''' Table types of NTSSetParam: each member takes the value of its tab* constant above.
  ''' </summary>
  Public Enum TipoTabella As Integer
    ''' <summary>
    ''' Members are listed in their own order, not by value: ANAGITDI (15) comes before ANAGPC (9).
    ''' Names may also differ from their constant; for example, TABPOSI = tabcalb = 70, so CType(70,
    ''' TipoTabella) yields TABPOSI. Look members up by value, not by name.
    ''' </summary>
    CODART = CLN__STD.tabartico
    ARTFASI = CLN__STD.tabartfasi
    ANAGRA = CLN__STD.tabanagra
    ANAGRAC = CLN__STD.tabanagrac
    ANAGRAF = CLN__STD.tabanagraf
    ANAGRAS = CLN__STD.tabanagras
    ANAGEN = CLN__STD.tabanagen
    ''' <summary>
    ''' The value is 8, from tabdestdiv, even though this member's name differs from that
    ''' constant's.
    ''' </summary>
    ANAGCLISPED = CLN__STD.tabdestdiv
    ANAGITDI = CLN__STD.tabanazul
    ANAGPC = CLN__STD.tabanagpc
    COMMESS = CLN__STD.tabcommess
    SUBCOMMESS = CLN__STD.tabsubcomm
    ANAGCA = CLN__STD.tabanagca
    CUPERSONALETASK = CLN__STD.tabtask
    ANAGLEADS = CLN__STD.tableads
    ''' <summary>
    ''' The first member from the second block; TABANA = tababi = 48.
    ''' </summary>
    TABANA = CLN__STD.tababi
    TABANACAB = CLN__STD.tababicab
    TABACMI = CLN__STD.tabacmi
    TABAEXT = CLN__STD.tabaext
    TABAGRU = CLN__STD.tabaggi
    TABAGR2 = CLN__STD.taballa
    TABAGR3 = CLN__STD.taballb
    TABAGR4 = CLN__STD.tabammi
    TABANAGCA = CLN__STD.tabanaz
    TABAPPR = CLN__STD.tabappr
    TABAREA = CLN__STD.tabarea
    TABASPE = CLN__STD.tabaspe
    TABATEC = CLN__STD.tabatec
    TABAVET = CLN__STD.tabatti
    TABBANC = CLN__STD.tabbanc
    TABBILM = CLN__STD.tabbilm
    TABBOTR = CLN__STD.tabbotr
    TABCAAC = CLN__STD.tabcaaf
    TABCACC = CLN__STD.tabcacc
    TABCACM = CLN__STD.tabcacd
    TABCACE = CLN__STD.tabcace
    TABCAGE = CLN__STD.tabcage
    TABPOSI = CLN__STD.tabcalb
    TABCALC = CLN__STD.tabcama
    TABCAMC = CLN__STD.tabcamc
    TABCAMG = CLN__STD.tabcamf
    TABCAMP = CLN__STD.tabcamp
    TABCANA = CLN__STD.tabcana
    TABCANT = CLN__STD.tabcapa
    TABCARE = CLN__STD.tabcapi
    TABCARI = CLN__STD.tabcapl
    TABCAUT = CLN__STD.tabcart
    TABCAVA = CLN__STD.tabcatc
    TABCATE = CLN__STD.tabcate
    TABCATU = CLN__STD.tabcatf
    TABCARQ = CLN__STD.tabcatp
    TABCATQ = CLN__STD.tabcatq
    TABCAUA = CLN__STD.tabcatt
    TABCAUC = CLN__STD.tabcauc
    TABCAUM = CLN__STD.tabcaum
    TABCAUS = CLN__STD.tabcaus
    TABCAUV = CLN__STD.tabcbol
    TABCBAN = CLN__STD.tabccag
    TABCCAU = CLN__STD.tabccam
    TABCCOS = CLN__STD.tabccat
    TABCDEP = CLN__STD.tabccip
    TABCDOC = CLN__STD.tabcdoc
    TABCEGR = CLN__STD.tabccrd
    TABCELL = CLN__STD.tabcdur
    TABCENA = CLN__STD.tabcena
    TABCENT = CLN__STD.tabcent
    TABCFAM = CLN__STD.tabcfam
    ''' <summary>
    ''' The value is 330 even though the member sits between TABCFAM (99) and TABCFIS (100);
    ''' position in this list carries no meaning.
    ''' </summary>
    TabDriv = CLN__STD.tabdriv
    TABCFIS = CLN__STD.tabcfat
    TABCFOR = CLN__STD.tabcfga
    TABCGAR = CLN__STD.tabcfgo
    TABCGEN = CLN__STD.tabcfgs
    TABCGRU = CLN__STD.tabcfoa
    TABCHAC = CLN__STD.tabcgpa
    TABCHAR = CLN__STD.tabcgrp
    TABCHIA = CLN__STD.tabchia
    TABCHIP = CLN__STD.tabchip
    TABCIMP = CLN__STD.tabcint
    TABCIVA = CLN__STD.tabciva
    TABCLAQ = CLN__STD.tabclaq
    TABCLAS = CLN__STD.tabclas
    TABCLCA = CLN__STD.tabclca
    TABCLDN = CLN__STD.tabcldn
    TABCLIC = CLN__STD.tabclic
    TABCMCO = CLN__STD.tabcliq
    TABCMPD = CLN__STD.tabcmdp
    TABCMER = CLN__STD.tabcmer
    TABCOCE = CLN__STD.tabcoce
    TABCOMM = CLN__STD.tabcoga
    TABCOMU = CLN__STD.tabcolo
    TABCONQ = CLN__STD.tabconc
    TABCONF = CLN__STD.tabconf
    TABCONT = CLN__STD.tabcont
    TABCOPE = CLN__STD.tabcope
    TABCORG = CLN__STD.tabcorg
    TABCOVE = CLN__STD.tabcove
    TABCOVG = CLN__STD.tabcovg
    TABCOVP = CLN__STD.tabcovp
    TABCPAG = CLN__STD.tabcpag
    TABCPAR = CLN__STD.tabcpar
    TABCPCL = CLN__STD.tabcpcl
    TABCPTR = CLN__STD.tabcptr
    TABCRAL = CLN__STD.tabcral
    TABCRIN = CLN__STD.tabcred
    TABCRSE = CLN__STD.tabcrgp
    TABCSAR = CLN__STD.tabcsar
    TABCSCL = CLN__STD.tabcscl
    TABCSET = CLN__STD.tabcset
    TABCSUB = CLN__STD.tabcsub
    TABCTAF = CLN__STD.tabctaf
    TABCTAS = CLN__STD.tabctas
    TABCTAZ = CLN__STD.tabctaz
    TABCTCT = CLN__STD.tabctct
    TABCTRF = CLN__STD.tabctpt
    TABCURA = CLN__STD.tabctqp
    TABCUSC = CLN__STD.tabctqs
    TABCUSL = CLN__STD.tabctri
    TABCUTI = CLN__STD.tabctru
    TABCVAL = CLN__STD.tabcval
    TABCVAR = CLN__STD.tabctsf
    TABCVEN = CLN__STD.tabctul
    TABCVIS = CLN__STD.tabcurg
    TABCVUO = CLN__STD.tabcvuo
    TABDEGR = CLN__STD.tabdcag
    TABDFSC = CLN__STD.tabdccl
    TABELEM = CLN__STD.tabdcge
    TABDFOR = CLN__STD.tabdfor
    TABDIFF = CLN__STD.tabdich
    TABDIMD = CLN__STD.tabdimd
    TABDIRA = CLN__STD.tabdira
    TABDIRE = CLN__STD.tabdire
    TABDPRO = CLN__STD.tabdpro
    TABDSED = CLN__STD.tabdsed
    TABDSPO = CLN__STD.tabdtge
    TABEICO = CLN__STD.tabduri
    TABDWIM = CLN__STD.tabdwim
    TABENAS = CLN__STD.tabenas
    TABERBN = CLN__STD.tabenpa
    TABESCO = CLN__STD.tabesco
    TABESPR = CLN__STD.tabespr
    TABFORM = CLN__STD.tabform
    TABGMER = CLN__STD.tabgmer
    TABGRCE = CLN__STD.tabgrce
    TABGRUA = CLN__STD.tabgrua
    TABGRUC = CLN__STD.tabgruc
    TABIMBA = CLN__STD.tabimba
    TABIMAC = CLN__STD.tabimmd
    TABINCO = CLN__STD.tabimps
    TABINTE = CLN__STD.tabinai
    TABISTA = CLN__STD.tabista
    TABIVAC = CLN__STD.tabinps
    TABLABO = CLN__STD.tabinsg
    TABLAMI = CLN__STD.tabinst
    TABLCON = CLN__STD.tabiraa
    TABLIUN = CLN__STD.tabirac
    TABLOCA = CLN__STD.tabirar
    TABLOGO = CLN__STD.tabirpe
    TABLVEL = CLN__STD.tablava
    TABLAVO = CLN__STD.tablavo
    TABLING = CLN__STD.tabling
    TABLIPR = CLN__STD.tablipe
    TABLIST = CLN__STD.tablist
    TABLIVQ = CLN__STD.tablivq
    TABLMUP = CLN__STD.tablmup
    TABLPRO = CLN__STD.tablpro
    TABLSAR = CLN__STD.tablsar
    TABLSEL = CLN__STD.tablsel
    TABMACA = CLN__STD.tabmaca
    TABMAGA = CLN__STD.tabmaga
    TABMARC = CLN__STD.tabmarc
    TABMATE = CLN__STD.tabmast
    TABMARI = CLN__STD.tabmesg
    TABMFPR = CLN__STD.tabmfpr
    TABMPOR = CLN__STD.tabmpor
    TABMSOS = CLN__STD.tabmsos
    TABNGIU = CLN__STD.tabngiu
    TABNTCX = CLN__STD.tabnntc
    TABNNTD = CLN__STD.tabnono
    TABNOTE = CLN__STD.tabnote
    TABNTRA = CLN__STD.tabntra
    TABNUMA = CLN__STD.tabnuma
    TABNUMG = CLN__STD.tabnumg
    TABOFTE = CLN__STD.tabopes
    TABPAGA = CLN__STD.tabpaga
    TABPCAM = CLN__STD.tabpcam
    TABPCON = CLN__STD.tabpcon
    TABPDON = CLN__STD.tabpdon
    TABPEDO = CLN__STD.tabpeac
    TABPERS = CLN__STD.tabpece
    TABPIOR = CLN__STD.tabpecg
    TABPLCA = CLN__STD.tabpepa
    TABPERV = CLN__STD.tabperv
    TABPIST = CLN__STD.tabpeve
    TABPORT = CLN__STD.tabport
    TABPQUA = CLN__STD.tabpqua
    TABPACO = CLN__STD.tabprcr
    TABPRMR = CLN__STD.tabprea
    TABPROV = CLN__STD.tabprov
    TABPREV = CLN__STD.tabprev
    TABPROR = CLN__STD.tabpres
    TABPROG = CLN__STD.tabprog
    TABPRVE = CLN__STD.tabprve
    TABPROT = CLN__STD.tabpriv
    TABPUCE = CLN__STD.tabpuce
    TABPUNC = CLN__STD.tabqass
    TABRAGG = CLN__STD.tabragg
    TABRECA = CLN__STD.tabrapp
    TABRIES = CLN__STD.tabrdim
    TABRIFC = CLN__STD.tabregb
    TABRIFE = CLN__STD.tabregi
    TABREPA = CLN__STD.tabrepa
    TABRLNE = CLN__STD.tabrica
    TABRITE = CLN__STD.tabriel
    TABRMER = CLN__STD.tabrivi
    TABRIFO = CLN__STD.tabrpeg
    TABRSTA = CLN__STD.tabrsta
    TABRTAC = CLN__STD.tabrtac
    TABRUAZ = CLN__STD.tabruaz
    TABSALE = CLN__STD.tabsatc
    TABSCAP = CLN__STD.tabscpr
    TABSETA = CLN__STD.tabseta
    TABSTTI = CLN__STD.tabsett
    TABSGME = CLN__STD.tabsgme
    TABSISO = CLN__STD.tabsiso
    TABSMID = CLN__STD.tabsmel
    TABSCRI = CLN__STD.tabsmer
    TABSPPG = CLN__STD.tabsoca
    TABSPCE = CLN__STD.tabspce
    TABSRUO = CLN__STD.tabspti
    TABSRVA = CLN__STD.tabsstu
    TABSSOL = CLN__STD.tabstac
    TABSTAG = CLN__STD.tabstag
    TABSTAT = CLN__STD.tabstat
    TABSTRI = CLN__STD.tabstes
    TABSTSO = CLN__STD.tabstso
    TABSTUD = CLN__STD.tabstud
    TABTACO = CLN__STD.tabtaco
    TABTACQ = CLN__STD.tabtacq
    TABTAGL = CLN__STD.tabtagl
    TABTCOM = CLN__STD.tabtcom
    TABTCON = CLN__STD.tabtcon
    TABTDIF = CLN__STD.tabtdif
    TABTIC2 = CLN__STD.tabtest
    TABTIMP = CLN__STD.tabtimp
    TABTIPA = CLN__STD.tabtipa
    TABTIPO = CLN__STD.tabtitp
    TABTISL = CLN__STD.tabtits
    TABTMGA = CLN__STD.tabtopc
    TABTOPP = CLN__STD.tabtopp
    TABTOPR = CLN__STD.tabtops
    TABTPBF = CLN__STD.tabtpbf
    TABTSET = CLN__STD.tabtpan
    TABTPCO = CLN__STD.tabtpco
    TABTPCE = CLN__STD.tabtpce
    TABTPDO = CLN__STD.tabtpes
    TABTPMO = CLN__STD.tabtpmo
    TABTPRO = CLN__STD.tabtpro
    TABTPSC = CLN__STD.tabtpse
    TABTPSQ = CLN__STD.tabtpsq
    TABTPSM = CLN__STD.tabtpst
    TABTRIB = CLN__STD.tabtrib
    TABTRIC = CLN__STD.tabtric
    TABTSCA = CLN__STD.tabtsca
    TABTTAS = CLN__STD.tabttas
    TABTTRA = CLN__STD.tabultc
    TABUMIS = CLN__STD.tabumis
    TABUNAB = CLN__STD.tabunic
    TABUSAT = CLN__STD.tabusat
    TABVALF = CLN__STD.tabvalf
    TABVALU = CLN__STD.tabvalu
    TABVCGR = CLN__STD.tabvarc
    TABVARI = CLN__STD.tabvari
    TABVETT = CLN__STD.tabvett
    TABVPAR = CLN__STD.tabvpar
    TABZONE = CLN__STD.tabzone
    ''' <summary>
    ''' Longer constant names resume from here (307 onward), matched one to one by value.
    ''' </summary>
    COMUNI = CLN__STD.tabcomuni
    TABQPRO = CLN__STD.tabqpro
    ANACESP = CLN__STD.tabanacesp
    D7PERCIP = CLN__STD.tabd7percip
    DistBas = CLN__STD.tabdistbas
    Opportun = CLN__STD.tabopportun
    Tipi_Alert = CLN__STD.tabalesets
    TabProc = CLN__STD.tabproc
    TabStab = CLN__STD.tabstab
    GRLO = CLN__STD.tabgrlo
    CRAct = CLN__STD.tabcract
    CRMess = CLN__STD.tabchiam
    ''' <summary>
    ''' Takes profil (319), one of the unprefixed identifiers.
    ''' </summary>
    TABVPRO = CLN__STD.profil
    ProcaG = CLN__STD.schtbl
    ProceduG = CLN__STD.proced
    TabMisc = CLN__STD.tabelle
    TABPCCA = CLN__STD.tabpcca
    TABAGRU2 = CLN__STD.tabgru2
    TABAVER2 = CLN__STD.tabclc2
    TABTPAR = CLN__STD.tabmac2
    ANAGRCA = CLN__STD.tabanagca2
    TABDICA = CLN__STD.tabdica
    TABDICV = CLN__STD.tabdicv
    TABTCDC = CLN__STD.tabtcdc
    TABCACA = CLN__STD.tabcaca
    TABVOCA = CLN__STD.tabvoca
    TABSCBG = CLN__STD.tabscbg
    TABESCG = CLN__STD.tabescg
    TABDIVI = CLN__STD.tabdivi
    TABSCEN = CLN__STD.tabscen
    TABTCEX = CLN__STD.tabtcex
    CampiDimensioni = CLN__STD.tabdime
    TABRERE = CLN__STD.tabrere
    ''' <summary>
    ''' RepoCo = tabrepc = 357; it is listed after RETT-like members of the 340s only because of the
    ''' enum's own ordering.
    ''' </summary>
    RepoCo = CLN__STD.tabrepc
    SEZD = CLN__STD.tabsezd
    REEC = CLN__STD.tabreec
    REPR = CLN__STD.tabrepr
    RECP = CLN__STD.tabrecp
    RETT = CLN__STD.tabrett
    TSLA = CLN__STD.tabtsla
    TabChi = CLN__STD.tabtchi
    STPG = CLN__STD.tabstpg
    NAUT = CLN__STD.tabnaut
    PROB = CLN__STD.tabprob
    TabEsone = CLN__STD.taberog
    MODI = CLN__STD.tabmodi
    ProcaGConfig = CLN__STD.tabconfproc
    TABVFGR = CLN__STD.tabvfgr
    TABVFDE = CLN__STD.tabvfde
    RETAILARTICO = CLN__STD.tabretailartico
    RETAILANAGRA = CLN__STD.tabretailanagra
    ''' <summary>
    ''' TABLOTX = 367, listed before CALOP (359); the value, not the order, identifies the table.
    ''' </summary>
    TABLOTX = CLN__STD.tablotx
    CALOP = CLN__STD.tabcalop
    SEAT = CLN__STD.tabseat
    STCO = CLN__STD.tabstco
    CONTATTI = CLN__STD.tabcontatti
    MODRICH = CLN__STD.tabmodrich
    CPOS = CLN__STD.tabcpos
    SOEC = CLN__STD.tabsoec
    TECN = CLN__STD.tabtecn
  End Enum
#End Region

  ' API per la stampa
  Public Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrinter As IntPtr, ByRef pDefault As PRINTER_DEFAULTS) As Integer
  ''' <summary>
  ''' Releases a handle from OpenPrinter. Call it once the open has succeeded, on every path,
  ''' including after a failed DocumentProperties or GetPrinter.
  ''' </summary>
  Public Declare Function ClosePrinter Lib "winspool.drv" Alias "ClosePrinter" (ByVal hPrinter As IntPtr) As Boolean
  ''' <summary>
  ''' The device name is marshalled as an ANSI string to match the DocumentPropertiesA entry point.
  ''' With null buffers and fMode 0 the call returns the DEVMODE size in bytes; with DM_IN_BUFFER Or
  ''' DM_OUT_BUFFER it fills pDevModeOutput, which must be at least that size, and a negative result
  ''' means failure.
  ''' </summary>
  Public Declare Auto Function DocumentProperties Lib "winspool.drv" Alias "DocumentPropertiesA" (ByVal hwnd As IntPtr, ByVal hPrinter As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal pDeviceNameg As String, ByVal pDevModeOutput As IntPtr, ByVal pDevModeInput As IntPtr, ByVal fMode As Integer) As Integer
  ''' <summary>
  ''' Two-call pattern: the first call with pPrinter = IntPtr.Zero and dwBuf 0 fails but sets
  ''' dwNeeded, then the second call passes a buffer of that many bytes. dwLevel chooses which
  ''' printer-information layout is written.
  ''' </summary>
  Public Declare Function GetPrinter Lib "winspool.drv" Alias "GetPrinterA" (ByVal hPrinter As IntPtr, ByVal dwLevel As Integer, ByVal pPrinter As IntPtr, ByVal dwBuf As Integer, ByRef dwNeeded As Integer) As Boolean
  ''' <summary>
  ''' Writes back a printer-information buffer of the given Level, for example one read by
  ''' GetPrinter and edited in place. For most levels the handle must have been opened with
  ''' administer rights, as PRINTER_ALL_ACCESS gives.
  ''' </summary>
  Public Declare Function SetPrinter Lib "winspool.drv" Alias "SetPrinterA" (ByVal hPrinter As IntPtr, ByVal Level As Integer, ByVal pPrinter As IntPtr, ByVal Command As Integer) As Boolean

  ' API per gestione stampanti lato client
  <DllImport("comdlg32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
  Private Shared Function PrintDlg(<[In](), Out()> ByVal lppd As PRINTDLG_TYPE) As Integer
  End Function

  ' API per gestione stampanti lato client
  <DllImport("kernel32", EntryPoint:="RtlMoveMemory", SetLastError:=True, CharSet:=CharSet.Auto)> _
  Public Shared Function CopyMemory(ByVal Dest As IntPtr, ByVal Src As IntPtr, ByVal cb As Integer) As IntPtr
  End Function

  ' API per gestione stampanti lato client
  <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Auto)> _
  Public Shared Function GlobalAlloc(ByVal wFlags As Integer, ByVal dwBytes As Integer) As IntPtr
  End Function

  ' API per gestione stampanti lato client
  <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
  Public Shared Function GlobalLock(ByVal handle As HandleRef) As IntPtr
  End Function

  ' API per gestione stampanti lato client
  <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
  Public Shared Function GlobalUnlock(ByVal handle As HandleRef) As Boolean
  End Function

  ' API per gestione stampanti lato client
  <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
  Public Shared Function GlobalFree(ByVal handle As HandleRef) As IntPtr
  End Function

  ''' <summary>
  ''' First step of the CryptoAPI chain: acquire a provider, create a hash, hash the key text,
  ''' derive a key from that hash, and encrypt or decrypt. Then destroy the key and the hash and
  ''' release the context, in reverse order. Handles are Integer, and each call returns nonzero on
  ''' success and 0 on failure.
  ''' </summary>
  Private Declare Function CryptAcquireContext Lib "advapi32.dll" Alias "CryptAcquireContextA" (ByRef phProv As Integer, ByVal pszContainer As String, ByVal pszProvider As String, ByVal dwProvType As Integer, ByVal dwFlags As Integer) As Integer
  ''' <summary>
  ''' Pass CALG_MD5 as algID and 0 for hKey to get a plain, unkeyed hash.
  ''' </summary>
  Private Declare Function CryptCreateHash Lib "advapi32.dll" (ByVal hProv As Integer, ByVal algID As Integer, ByVal hKey As Integer, ByVal dwFlags As Integer, ByRef phHash As Integer) As Integer
  ''' <summary>
  ''' Derives a CALG_RC2 or CALG_RC4 key from a hash already fed by CryptHashData; dwFlags may
  ''' include CRYPT_NO_SALT.
  ''' </summary>
  Private Declare Function CryptDeriveKey Lib "advapi32.dll" (ByVal hProv As Integer, ByVal algID As Integer, ByVal hBaseData As Integer, ByVal dwFlags As Integer, ByRef phKey As Integer) As Integer
  Private Declare Function CryptDestroyHash Lib "advapi32.dll" (ByVal hHash As Integer) As Integer
  Private Declare Function CryptDestroyKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
  ''' <summary>
  ''' The String pbData serves as the byte buffer and is encrypted in place. pdwDataLen goes in as
  ''' the plaintext length and comes out as the ciphertext length. With the RC2 block cipher and
  ''' Final set, padding can add up to one 8-byte block, so dwBufLen must leave that room; with the
  ''' RC4 stream cipher the length does not change.
  ''' </summary>
  Private Declare Function CryptEncrypt Lib "advapi32.dll" (ByVal hKey As Integer, ByVal hHash As Integer, ByVal Final As Integer, ByVal dwFlags As Integer, ByVal pbData As String, ByRef pdwDataLen As Integer, ByVal dwBufLen As Integer) As Integer
  ''' <summary>
  ''' Reverses CryptEncrypt in place. On return, pdwDataLen holds the plaintext length, which is
  ''' shorter than the input when block padding is removed.
  ''' </summary>
  Private Declare Function CryptDecrypt Lib "advapi32.dll" (ByVal hKey As Integer, ByVal hHash As Integer, ByVal Final As Integer, ByVal dwFlags As Integer, ByVal pbData As String, ByRef pdwDataLen As Integer) As Integer
  ''' <summary>
  ''' dwDataLen counts bytes of the ANSI-marshalled string, which equals Len of the string for
  ''' single-byte text.
  ''' </summary>
  Private Declare Function CryptHashData Lib "advapi32.dll" (ByVal hHash As Integer, ByVal pbData As String, ByVal dwDataLen As Integer, ByVal dwFlags As Integer) As Integer
  ''' <summary>
  ''' Last call in the chain, made after the key and hash are destroyed; dwFlags must be 0.
  ''' </summary>
  Private Declare Function CryptReleaseContext Lib "advapi32.dll" (ByVal hProv As Integer, ByVal dwFlags As Integer) As Integer


  ''' <summary>
  ''' Fixed English messages, one for each crypt step or input check. They are Private, so only code
  ''' inside this class can use them.
  ''' </summary>
  Private Const ERROR_AQUIRING_CONTEXT As String = "Could not acquire context"
  Private Const ERROR_CREATING_HASH As String = "Could not create hash"
  Private Const ERROR_CREATING_HASH_DATA As String = "Could not create hash data"
  Private Const ERROR_DERIVING_KEY As String = "Could not derive key"
  Private Const ERROR_ENCRYPTING_DATA As String = "Could not encrypt data"
  Private Const ERROR_DECRYPTING_DATA As String = "Could not decrypt data"
  ''' <summary>
  ''' Messages for input checks rather than failed API calls.
  ''' </summary>
  Private Const ERROR_INVALID_HEX_STRING As String = "Not a valid hex string"
  Private Const ERROR_MISSING_PARAMETER As String = "Both a string and a key are required"
  Private Const ERROR_BAD_ENCRYPTION_TYPE As String = "Invalid encryption type specified"

  ''' <summary>
  ''' Passed as pszProvider, and it must match an installed provider name exactly; with
  ''' PROV_RSA_FULL it selects the provider type as well.
  ''' </summary>
  Private Const CRYPTO_PROVIDER As String = "Microsoft Base Cryptographic Provider v1.0"

  ''' <summary>
  ''' &amp;HF0000000 as an Integer is -268435456. With this flag CryptAcquireContext needs no key
  ''' container, so pszContainer can be Nothing.
  ''' </summary>
  Private Const CRYPT_VERIFYCONTEXT As Integer = &HF0000000
  ''' <summary>
  ''' Provider type that supports both MD5 hashing and the RC2 and RC4 ciphers used below.
  ''' </summary>
  Private Const PROV_RSA_FULL As Integer = 1
  ''' <summary>
  ''' The ^ operator yields a Double that is converted to Integer: 4 * 8192 = 32768 (&amp;H8000).
  ''' </summary>
  Private Const ALG_CLASS_HASH As Integer = (4 * 2 ^ 13)
  Private Const ALG_TYPE_ANY As Integer = 0
  Private Const ALG_SID_MD5 As Integer = 3
  ''' <summary>
  ''' 32768 Or 0 Or 3 = 32771 (&amp;H8003), the MD5 algorithm identifier.
  ''' </summary>
  Private Const CALG_MD5 As Integer = (ALG_CLASS_HASH Or ALG_TYPE_ANY Or ALG_SID_MD5)
  ''' <summary>
  ''' Flag for CryptDeriveKey that derives the key without salt, so the same text always gives the
  ''' same key.
  ''' </summary>
  Private Const CRYPT_NO_SALT As Integer = &H10
  ''' <summary>
  ''' 3 * 8192 = 24576 (&amp;H6000), the class bits shared by both ciphers.
  ''' </summary>
  Private Const ALG_CLASS_DATA_ENCRYPT As Integer = (3 * 2 ^ 13)
  ''' <summary>
  ''' Type bits: 3 * 512 = 1536 (&amp;H600) for block ciphers and 4 * 512 = 2048 (&amp;H800) for
  ''' stream ciphers.
  ''' </summary>
  Private Const ALG_TYPE_BLOCK As Integer = (3 * 2 ^ 9)
  Private Const ALG_TYPE_STREAM As Integer = (4 * 2 ^ 9)
  Private Const ALG_SID_RC2 As Integer = 2
  Private Const ALG_SID_RC4 As Integer = 1
  ''' <summary>
  ''' 24576 Or 1536 Or 2 = 26114 (&amp;H6602), the RC2 block-cipher identifier.
  ''' </summary>
  Private Const CALG_RC2 As Integer = (ALG_CLASS_DATA_ENCRYPT Or ALG_TYPE_BLOCK Or ALG_SID_RC2)
  ''' <summary>
  ''' 24576 Or 2048 Or 1 = 26625 (&amp;H6801), the RC4 stream-cipher identifier.
  ''' </summary>
  Private Const CALG_RC4 As Integer = (ALG_CLASS_DATA_ENCRYPT Or ALG_TYPE_STREAM Or ALG_SID_RC4)

End Class
