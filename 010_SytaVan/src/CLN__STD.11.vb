Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Text
Imports System.Management
Imports System.Net.Security
Imports System.Data.OleDb
Imports System.ComponentModel
Imports SytaVan.CLN__STD
Imports System.Runtime.InteropServices


Partial Public Class CLN__STD

    ''' <summary>
    ''' Reads copies, duplex, color and orientation for the named printer from WMI into the ByRef
    ''' arguments. It returns True once the lookup finishes, even when no printer matched. If an
    ''' exception occurs, the function returns False and the arguments keep whatever had been
    ''' assigned before the failure.
    ''' </summary>
    Public Shared Function GetPrinterProperties(ByRef strPrinter As String _
                                                , ByRef strDriverName As String _
                                                , ByRef strPortName As String _
                                                , ByRef nCopies As Short _
                                                , ByRef nDuplex As Short _
                                                , ByRef nPaperSize As Short _
                                                , ByRef nPaperBin As Short _
                                                , ByRef nColor As Short _
                                                , ByRef nOrientation As Short _
                                                , ByRef hDevmodePrt As IntPtr) As Boolean
        Try
            ' Defaults are written before the query so that the caller still gets usable values
            ' when WMI returns no row for the printer.
            nCopies = 1
            nDuplex = 0
            nPaperSize = DMPAPER_A4
            nPaperBin = tabanazul
            nColor = DMCOLOR_COLOR
            nOrientation = DMORIENT_PORTRAIT
            strDriverName = "winspool"
            ' On Windows version 6.2 and later the port is left empty; older versions get "LPT1:".
            ' The port is never read from WMI in this method.
            If System.Environment.OSVersion.Version >= New Version(6, 2) Then
                strPortName = ""
            Else
                strPortName = "LPT1:"
            End If

            ' Backslashes are doubled because WQL string literals treat a backslash as an escape
            ' character, so a network name such as \\server\queue must be sent with each backslash
            ' doubled.
            Dim mgmtObj1 As New ManagementObjectSearcher("Select Name, Copies, Duplex, Color, Orientation from Win32_PrinterConfiguration WHERE Name = " & CStrSQL(strPrinter.Replace("\", "\\")))
            Dim classCollection1 As ManagementObjectCollection = mgmtObj1.Get()
            Dim classObject1 As ManagementObject

            For Each classObject1 In classCollection1

                ' The returned Name is compared again with the caller's original string, and only
                ' the first row that matches exactly is used.
                If NTSCStr(classObject1.Item("Name")) = strPrinter Then
                    nCopies = classObject1.Item("Copies")
                    nDuplex = classObject1.Item("Duplex")
                    ' Paper size and paper bin are reset to the same defaults as above, so they
                    ' never come from WMI.
                    nPaperSize = DMPAPER_A4
                    nPaperBin = tabanazul
                    nColor = classObject1.Item("Color")
                    nOrientation = classObject1.Item("Orientation")
                    Exit For
                End If

            Next


            GetPrinterProperties = True

        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Lets the user choose a printer and its settings, or reads the Windows default printer when
    ''' bGetDefaultPrinter is set, and returns the choice through the ByRef arguments. When
    ''' UsePrinterDialogNet is set it uses the .NET PrintDialog and PrinterSettings. Otherwise it
    ''' calls the native PrintDlg with a DEVMODE built from the current values. Returns False on
    ''' cancel or failure, and True with updated outputs on success.
    ''' </summary>
    Public Shared Function ShowPrinterdialog(lHandleOwner As Integer _
                                             , ByRef strRPTPrinterName As String _
                                             , ByRef strRPTDriverName As String _
                                             , ByRef strRPTPortName As String _
                                             , ByRef lRPTFields As Integer _
                                             , ByRef nRPTCopies As Short _
                                             , ByRef nRPTOrientation As Short _
                                             , ByRef nRPTCollate As Short _
                                             , ByRef nRPTDuplex As Short _
                                             , ByRef nRPTScale As Short _
                                             , ByRef nRPTPrintQuality As Short _
                                             , ByRef nRPTYResolution As Short _
                                             , ByRef nRPTColor As Short _
                                             , ByRef nRPTPaperSize As Short _
                                             , ByRef nRPTPaperLength As Short _
                                             , ByRef nRPTPaperWidth As Short _
                                             , ByRef nRPTPaperBin As Short _
                                             , bSetup As Boolean _
                                             , Optional bRPTForzaCopies As Boolean = False _
                                             , Optional bGetDefaultPrinter As Boolean = False) As Boolean
        Try
            Dim PRTDLG As PRINTDLG_TYPE
            Dim lDevModeAddr, lDevNamesAddr, lDevModeAddr_1 As IntPtr
            Dim DevMode_S As New DEVMODE_TYPE
            Dim lPointer As Integer = 0
            Dim lResult As Integer
            Dim lReturnFields As Integer = 0

            ' The .NET path never reaches PrintDlg below. It leaves strRPTDriverName and
            ' lRPTFields exactly as the caller passed them.
            If UsePrinterDialogNet Then
                'stampante Win della macchina
                If bGetDefaultPrinter Then   'Stampante Windows predefinita
                    Try
                        ' A new PrinterSettings describes the Windows default printer, so its
                        ' values are copied out without showing any dialog.
                        Dim pDefaultPrinterSettings As New System.Drawing.Printing.PrinterSettings

                        strRPTPrinterName = pDefaultPrinterSettings.PrinterName
                        strRPTPortName = ""
                        Try
                            ' The port lookup has its own Try. A WMI failure then leaves the port
                            ' empty but does not abandon the other settings.
                            Dim mgmtObj0 As New ManagementObjectSearcher("SELECT * from Win32_Printer WHERE Name = " & CStrSQL(strRPTPrinterName.Replace("\", "\\")))
                            For Each classObject0 As ManagementObject In mgmtObj0.Get()
                                strRPTPortName = NTSCStr(classObject0.Properties("PortName").Value)
                                Exit For
                            Next
                        Catch ex As Exception
                        End Try
                        nRPTCopies = pDefaultPrinterSettings.Copies
                        nRPTDuplex = pDefaultPrinterSettings.Duplex
                        nRPTPaperSize = pDefaultPrinterSettings.DefaultPageSettings.PaperSize.RawKind
                        ' A raw paper kind of 0, or of 256 and above, is treated as user-defined
                        ' paper, and length and width are filled in only in that case. For
                        ' standard kinds the caller's length and width are left untouched.
                        If nRPTPaperSize = 0 Or nRPTPaperSize >= 256 Then 'Carta Utente 
                            ' Height and Width are divided by the same fixed factor and truncated
                            ' to whole numbers before being stored as Short values.
                            nRPTPaperLength = Math.Truncate(pDefaultPrinterSettings.DefaultPageSettings.PaperSize.Height / 0.393602693602)
                            nRPTPaperWidth = Math.Truncate(pDefaultPrinterSettings.DefaultPageSettings.PaperSize.Width / 0.393602693602)
                        End If
                        nRPTPaperBin = pDefaultPrinterSettings.DefaultPageSettings.PaperSource.RawKind
                        ' The Boolean PageSettings flags are mapped back to the DMCOLOR, DMORIENT
                        ' and DMCOLLATE constants, so both paths report values in the same form.
                        nRPTColor = NTSCInt(IIf(pDefaultPrinterSettings.DefaultPageSettings.Color, DMCOLOR_COLOR, DMCOLOR_MONOCHROME))
                        nRPTOrientation = NTSCInt(IIf(pDefaultPrinterSettings.DefaultPageSettings.Landscape, DMORIENT_LANDSCAPE, DMORIENT_PORTRAIT))
                        nRPTCollate = NTSCInt(IIf(pDefaultPrinterSettings.Collate, DMCOLLATE_TRUE, DMCOLLATE_FALSE))

                    Catch ex As Exception
                        ' Every output is cleared so the caller cannot mistake partially read
                        ' settings for a valid default printer.
                        strRPTPrinterName = ""
                        strRPTPortName = ""
                        nRPTCopies = 0
                        nRPTCollate = 0
                        nRPTDuplex = 0
                        nRPTPaperSize = 0
                        nRPTPaperBin = 0
                        nRPTColor = 0
                        nRPTOrientation = 0
                        Return False
                    End Try

                Else
                    'mostro finestra di richiesta stampa
                    Dim TheForm As New PrintDialog

                    TheForm.AllowPrintToFile = False
                    TheForm.AllowSelection = False
                    TheForm.AllowSomePages = False
                    TheForm.ShowNetwork = True
                    TheForm.UseEXDialog = True
                    TheForm.ShowHelp = False

                    ' PrinterSettings.Copies rejects negative values, so a negative count is
                    ' raised to 0 before it is assigned.
                    If nRPTCopies < 0 Then
                        nRPTCopies = 0
                    End If

                    TheForm.PrinterSettings.PrinterName = strRPTPrinterName
                    TheForm.PrinterSettings.Copies = nRPTCopies
                    ' Any collate value other than DMCOLLATE_FALSE turns collation on.
                    TheForm.PrinterSettings.Collate = IIf(nRPTCollate = DMCOLLATE_FALSE, False, True)

                    TheForm.PrinterSettings.Duplex = nRPTDuplex

                    ' A size of 0 means the current paper is kept. Otherwise the printer's
                    ' PaperSizes list is searched for the same raw kind, and the current paper
                    ' stays in place if nothing matches.
                    If nRPTPaperSize <> 0 Then
                        If TheForm.PrinterSettings.DefaultPageSettings.PaperSize.RawKind <> nRPTPaperSize Then
                            For Each pSize As System.Drawing.Printing.PaperSize In TheForm.PrinterSettings.DefaultPageSettings.PrinterSettings.PaperSizes
                                If pSize.RawKind = nRPTPaperSize Then
                                    TheForm.PrinterSettings.DefaultPageSettings.PaperSize = pSize
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' Paper source follows the same rule as paper size: 0 keeps the current
                    ' source, and an unknown raw kind is ignored.
                    If nRPTPaperBin <> 0 Then
                        If TheForm.PrinterSettings.DefaultPageSettings.PaperSource.RawKind <> nRPTPaperBin Then
                            For Each ips As System.Drawing.Printing.PaperSource In TheForm.PrinterSettings.DefaultPageSettings.PrinterSettings.PaperSources
                                If ips.RawKind = nRPTPaperBin Then
                                    TheForm.PrinterSettings.DefaultPageSettings.PaperSource = ips
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' A color value of 0 leaves the printer's color setting alone, while
                    ' orientation below is always applied and falls back to portrait for any value
                    ' other than DMORIENT_LANDSCAPE.
                    If nRPTColor <> 0 Then
                        TheForm.PrinterSettings.DefaultPageSettings.Color = IIf(nRPTColor = DMCOLOR_COLOR, True, False)
                    End If
                    TheForm.PrinterSettings.DefaultPageSettings.Landscape = IIf(nRPTOrientation = DMORIENT_LANDSCAPE, True, False)

                    ' On Cancel nothing is written back, so all ByRef arguments keep their input
                    ' values.
                    If TheForm.ShowDialog = DialogResult.Cancel Then
                        Return False
                    End If

                    strRPTPrinterName = TheForm.PrinterSettings.PrinterName
                    Try
                        ' The port is taken from PrintFileName. If reading it throws, the WMI
                        ' lookup in the Catch supplies the printer's PortName instead.
                        strRPTPortName = TheForm.PrinterSettings.PrintFileName
                    Catch ex As Exception
                        ' LIKE is used here instead of the = in the default-printer lookup, and
                        ' only the first returned row is read.
                        Dim mgmtObj1 As New ManagementObjectSearcher("SELECT * from Win32_Printer WHERE Name LIKE " & CStrSQL(strRPTPrinterName.Replace("\", "\\")))
                        Dim classCollection1 As ManagementObjectCollection = mgmtObj1.Get()
                        Dim classObject1 As ManagementObject
                        For Each classObject1 In classCollection1
                            strRPTPortName = NTSCStr(classObject1.Properties("PortName").Value)
                            Exit For
                        Next
                    End Try
                    nRPTCopies = TheForm.PrinterSettings.Copies
                    ' The -1/0 result here is overwritten further down with the DMCOLLATE
                    ' constants, and that later value is the one the caller receives.
                    nRPTCollate = IIf(TheForm.PrinterSettings.Collate, -1, 0)
                    nRPTDuplex = TheForm.PrinterSettings.Duplex
                    nRPTPaperSize = TheForm.PrinterSettings.DefaultPageSettings.PaperSize.RawKind
                    If nRPTPaperSize = 0 Or nRPTPaperSize >= 256 Then 'Carta Utente
                        nRPTPaperLength = Math.Truncate(TheForm.PrinterSettings.DefaultPageSettings.PaperSize.Height / 0.393602693602)
                        nRPTPaperWidth = Math.Truncate(TheForm.PrinterSettings.DefaultPageSettings.PaperSize.Width / 0.393602693602)
                    End If
                    nRPTPaperBin = TheForm.PrinterSettings.DefaultPageSettings.PaperSource.RawKind
                    nRPTColor = NTSCInt(IIf(TheForm.PrinterSettings.DefaultPageSettings.Color, DMCOLOR_COLOR, DMCOLOR_MONOCHROME))
                    nRPTOrientation = NTSCInt(IIf(TheForm.PrinterSettings.DefaultPageSettings.Landscape, DMORIENT_LANDSCAPE, DMORIENT_PORTRAIT))
                    nRPTCollate = NTSCInt(IIf(TheForm.PrinterSettings.Collate, DMCOLLATE_TRUE, DMCOLLATE_FALSE))

                End If

                Return True


            End If

            ' The native path fills a PRINTDLG structure, shows the system dialog and reads the
            ' result back from the DEVNAMES and DEVMODE handles that the dialog returns.
            PRTDLG = CreatePRINTDLG()

            If bGetDefaultPrinter Then
                ' Fixed flag sets are used for the default-printer case and for the setup and
                ' print cases below. In the default-printer case no DEVMODE is supplied, so the
                ' dialog reports the system default.
                PRTDLG.Flags = &HC0C44
            Else

                'split FILE DATA (assign pdt.hDevNames, pdt.hDevMode)
                lDevModeAddr = GetHandleDevMode(strRPTPrinterName, lRPTFields, nRPTCopies, nRPTOrientation, nRPTCollate, nRPTDuplex, nRPTScale, nRPTPrintQuality, nRPTYResolution, nRPTColor, nRPTPaperSize, nRPTPaperLength, nRPTPaperWidth, nRPTPaperBin, bSetup)
                ' The DEVMODE built from the caller's current values preselects the printer and
                ' its options when the dialog opens.
                PRTDLG.hDevMode = lDevModeAddr                    'Handle to a DEVMODE struct
                PRTDLG.hwndOwner = lHandleOwner

                If bSetup Then
                    PRTDLG.Flags = &HC0844
                Else
                    PRTDLG.Flags = &H14000C
                End If

                ' When DM_COPIES is not flagged, the DEVMODE carries no copy count, so the count
                ' is passed through PRINTDLG.nCopies instead.
                If (lRPTFields And DM_COPIES) = 0 Then
                    PRTDLG.nCopies = nRPTCopies
                End If
                ' bRPTForzaCopies places a positive count in nCopies even when DM_COPIES is
                ' flagged.
                If bRPTForzaCopies And nRPTCopies > 0 Then
                    PRTDLG.nCopies = nRPTCopies
                End If

            End If

            'show system printer dialog
            lResult = PrintDlg(PRTDLG)
            ' PrintDlg returns 0 on cancel or error and 1 on success. Any other value is treated
            ' as failure.
            Select Case lResult
                Case 0
                    ' On cancel only the DEVMODE handle is released, because hDevNames is not
                    ' assigned before the call.
                    If PRTDLG.hDevMode <> IntPtr.Zero Then GlobalFree(New HandleRef(PRTDLG, PRTDLG.hDevMode))
                    Return False
                Case 1
                    'split FILE DATA ( take pdt.hDevNames, pdt.hDevMode )
                    Dim lDevHandleHandleRef As New HandleRef(PRTDLG, PRTDLG.hDevNames)
                    ' DEVNAMES starts with three 16-bit offsets, counted in characters: driver at
                    ' byte 0, device at byte 2 and output port at byte 4. Each offset is
                    ' multiplied by the character size to get a byte offset.
                    lDevModeAddr_1 = GlobalLock(lDevHandleHandleRef)

                    ' For example, a device offset of 17 with 2-byte characters places the printer
                    ' name 34 bytes after the start of the block.
                    lPointer = Marshal.SystemDefaultCharSize * Marshal.ReadInt16(CType(lDevModeAddr_1.ToInt32 + 2, System.IntPtr))

                    'Convert from a null terminated string to VB String
                    strRPTPrinterName = Marshal.PtrToStringAuto(CType(lDevModeAddr_1.ToInt32 + lPointer, System.IntPtr))

                    ' The driver name is read from the offset at byte 0, and the port from the
                    ' offset at byte 4 below.
                    lPointer = Marshal.SystemDefaultCharSize * Marshal.ReadInt16(CType(lDevModeAddr_1.ToInt32 + 0, System.IntPtr))
                    strRPTDriverName = Marshal.PtrToStringAuto(CType(lDevModeAddr_1.ToInt32 + lPointer, System.IntPtr))

                    lPointer = Marshal.SystemDefaultCharSize * Marshal.ReadInt16(CType(lDevModeAddr_1.ToInt32 + 4, System.IntPtr))
                    strRPTPortName = Marshal.PtrToStringAuto(CType(lDevModeAddr_1.ToInt32 + lPointer, System.IntPtr))

                    lDevHandleHandleRef = New HandleRef(PRTDLG, PRTDLG.hDevMode)
                    lDevModeAddr = GlobalLock(lDevHandleHandleRef)
                    ' The DEVMODE is copied into a managed structure while its handle is still
                    ' locked, because both handles are unlocked and freed right after this.
                    Dim myDevMode As DEVMODE_TYPE = CType(Marshal.PtrToStructure(lDevModeAddr, DevMode_S.GetType), DEVMODE_TYPE)

                    lDevHandleHandleRef = New HandleRef(PRTDLG, PRTDLG.hDevNames)
                    ' Each handle is unlocked before it is freed. After this point nothing refers
                    ' to the dialog's memory, and all later reads use the managed copy.
                    GlobalUnlock(lDevHandleHandleRef)

                    lDevHandleHandleRef = New HandleRef(PRTDLG, PRTDLG.hDevMode)
                    GlobalUnlock(lDevHandleHandleRef)

                    lDevHandleHandleRef = New HandleRef(PRTDLG, PRTDLG.hDevNames)
                    GlobalFree(lDevHandleHandleRef)

                    lDevHandleHandleRef = New HandleRef(PRTDLG, PRTDLG.hDevMode)
                    GlobalFree(lDevHandleHandleRef)

                    ' Each setting is copied back only when the DEVMODE flags it as valid, so
                    ' unflagged outputs keep their input values.
                    If Not myDevMode Is Nothing Then
                        lReturnFields = 0
                        If (myDevMode.dmFields And DM_COPIES) = DM_COPIES Then
                            ' When PD_USEDEVMODECOPIESANDCOLLATE is set in the returned flags, the
                            ' copy count lives in the DEVMODE. Otherwise the dialog reports it in
                            ' PRINTDLG.nCopies.
                            If (PRTDLG.Flags And PD_USEDEVMODECOPIESANDCOLLATE) = PD_USEDEVMODECOPIESANDCOLLATE Then
                                nRPTCopies = myDevMode.dmCopies
                            Else
                                nRPTCopies = PRTDLG.nCopies
                            End If
                            ' Each flag is added at most once, so the sum equals a bitwise OR. For
                            ' example, a DEVMODE reporting only copies and orientation returns
                            ' DM_COPIES + DM_ORIENTATION. Collation is never added to the returned
                            ' fields.
                            lReturnFields = lReturnFields + DM_COPIES
                        Else
                            nRPTCopies = PRTDLG.nCopies
                        End If
                        If (myDevMode.dmFields And DM_ORIENTATION) = DM_ORIENTATION Then
                            nRPTOrientation = myDevMode.dmOrientation
                            lReturnFields = lReturnFields + DM_ORIENTATION
                        End If
                        If (myDevMode.dmFields And DM_DUPLEX) = DM_DUPLEX Then
                            nRPTDuplex = myDevMode.dmDuplex
                            lReturnFields = lReturnFields + DM_DUPLEX
                        End If
                        If (myDevMode.dmFields And DM_SCALE) = DM_SCALE Then
                            nRPTScale = myDevMode.dmScale
                            lReturnFields = lReturnFields + DM_SCALE
                        End If
                        If (myDevMode.dmFields And DM_PRINTQUALITY) = DM_PRINTQUALITY Then
                            nRPTPrintQuality = myDevMode.dmPrintQuality
                            lReturnFields = lReturnFields + DM_PRINTQUALITY
                        End If
                        If (myDevMode.dmFields And DM_YRESOLUTION) = DM_YRESOLUTION Then
                            nRPTYResolution = myDevMode.dmYResolution
                            lReturnFields = lReturnFields + DM_YRESOLUTION
                        End If
                        If (myDevMode.dmFields And DM_COLOR) = DM_COLOR Then
                            nRPTColor = myDevMode.dmColor
                            lReturnFields = lReturnFields + DM_COLOR
                        End If

                        If (myDevMode.dmFields And DM_PAPERSIZE) = DM_PAPERSIZE Then
                            nRPTPaperSize = myDevMode.dmPaperSize
                            lReturnFields = lReturnFields + DM_PAPERSIZE
                        End If
                        If (myDevMode.dmFields And DM_PAPERLENGTH) = DM_PAPERLENGTH Then
                            nRPTPaperLength = myDevMode.dmPaperLength
                            lReturnFields = lReturnFields + DM_PAPERLENGTH
                        End If
                        If (myDevMode.dmFields And DM_PAPERWIDTH) = DM_PAPERWIDTH Then
                            nRPTPaperWidth = myDevMode.dmPaperWidth
                            lReturnFields = lReturnFields + DM_PAPERWIDTH
                        End If
                        If (myDevMode.dmFields And DM_DEFAULTSOURCE) = DM_DEFAULTSOURCE Then
                            nRPTPaperBin = myDevMode.dmDefaultSource
                            lReturnFields = lReturnFields + DM_DEFAULTSOURCE
                        End If

                    End If
                    ' lRPTFields is replaced with exactly the fields reported by this dialog, and
                    ' callers pass it back in on the next call so GetHandleDevMode knows which
                    ' values to send.
                    lRPTFields = lReturnFields
                    Return True
                Case Else
                    Return False
            End Select

        Catch ex As Exception
            ' Callers receive a plain Exception whose message holds the original message followed
            ' by its stack trace.
            Throw New Exception(ex.Message & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Builds a DEVMODE in unmanaged memory that preselects the printer and the settings flagged in
    ''' lRPTFields, and returns its pointer so it can be used as PRINTDLG.hDevMode. The returned
    ''' memory belongs to the caller.
    ''' </summary>
    Public Shared Function GetHandleDevMode(strRPTPrinterName As String _
                                            , lRPTFields As Integer _
                                            , nRPTCopies As Short _
                                            , nRPTOrientation As Short _
                                            , nRPTCollate As Short _
                                            , nRPTDuplex As Short _
                                            , nRPTScale As Short _
                                            , nRPTPrintQuality As Short _
                                            , nRPTYResolution As Short _
                                            , nRPTColor As Short _
                                            , nRPTPaperSize As Short _
                                            , nRPTPaperLength As Short _
                                            , nRPTPaperWidth As Short _
                                            , nRPTPaperBin As Short _
                                            , bSetup As Boolean) As IntPtr
        Try
            Dim DevMode_S As New DEVMODE_TYPE
            ' Every member is zeroed first, so fields not flagged in lRPTFields reach the driver
            ' as 0.
            With DevMode_S
                .dmBitsPerPel = 0
                .dmCollate = 0
                .dmColor = 0
                .dmCopies = 0
                .dmDefaultSource = 0
                .dmDeviceName = ""
                .dmDitherType = 0
                .dmDisplayFlags = 0
                .dmDisplayFrequency = 0
                .dmDriverExtra = 0
                .dmICMIntent = 0
                .dmICMMethod = 0
                .dmMediaType = 0
                .dmDriverVersion = 0
                .dmDuplex = 0
                .dmFields = lRPTFields
                .dmFormName = ""
                .dmOrientation = 0
                .dmPaperLength = 0
                .dmPaperSize = 0
                .dmPaperWidth = 0
                .dmPelsHeight = 0
                .dmPelsWidth = 0
                .dmPrintQuality = 0
                .dmReserved1 = 0
                .dmReserved2 = 0
                .dmScale = 0
                .dmSize = 0
                .dmSpecVersion = 0
                .dmTTOption = 0
                .dmUnusedPadding = 0
                .dmYResolution = 0
            End With
            'create param (pass to pdt.hDevMode before calling PrintDlg to initialize lists  )
            DevMode_S.dmSize = CType(Marshal.SizeOf(DevMode_S), Short)
            ' The printer name is terminated with a null character before being placed in the
            ' fixed-size device name field.
            DevMode_S.dmDeviceName = strRPTPrinterName + vbNullChar
            DevMode_S.dmFields = lRPTFields
            ' The copy count is written only when DM_COPIES is flagged and the count is above 0. A
            ' count of 0 or less leaves dmCopies at 0 even though the flag stays set.
            If (lRPTFields And DM_COPIES) = DM_COPIES And nRPTCopies > 0 Then DevMode_S.dmCopies = nRPTCopies
            If (lRPTFields And DM_ORIENTATION) = DM_ORIENTATION Then DevMode_S.dmOrientation = nRPTOrientation
            If (lRPTFields And DM_COLLATE) = DM_COLLATE Then DevMode_S.dmCollate = nRPTCollate
            If (lRPTFields And DM_DUPLEX) = DM_DUPLEX Then DevMode_S.dmDuplex = nRPTDuplex
            If (lRPTFields And DM_SCALE) = DM_SCALE Then DevMode_S.dmScale = nRPTScale
            If (lRPTFields And DM_PRINTQUALITY) = DM_PRINTQUALITY Then DevMode_S.dmPrintQuality = nRPTPrintQuality
            If (lRPTFields And DM_YRESOLUTION) = DM_YRESOLUTION Then DevMode_S.dmYResolution = nRPTYResolution
            If (lRPTFields And DM_COLOR) = DM_COLOR Then DevMode_S.dmColor = nRPTColor
            If (lRPTFields And DM_PAPERSIZE) = DM_PAPERSIZE Then DevMode_S.dmPaperSize = nRPTPaperSize
            If (lRPTFields And DM_PAPERLENGTH) = DM_PAPERLENGTH Then DevMode_S.dmPaperLength = nRPTPaperLength
            If (lRPTFields And DM_PAPERWIDTH) = DM_PAPERWIDTH Then DevMode_S.dmPaperWidth = nRPTPaperWidth
            If (lRPTFields And DM_DEFAULTSOURCE) = DM_DEFAULTSOURCE Then DevMode_S.dmDefaultSource = nRPTPaperBin

            ' The structure is marshaled into freshly allocated unmanaged memory. The third
            ' argument, False, is used because the new block holds no earlier structure that would
            ' need freeing.
            Dim ip As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(DevMode_S))
            Marshal.StructureToPtr(DevMode_S, ip, False)
            Return ip
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Lays out a DEVNAMES block: three character offsets followed by the driver, device and port
    ''' names, each ending in a null character. It returns a pointer to newly allocated unmanaged
    ''' memory.
    ''' </summary>
    Private Shared Function GetHandleDevName(strRPTPrinterName As String, strRPTDriverName As String, strRPTPortName As String) As IntPtr
        Dim DevNames_S As DEVNAMES_TYPE
        Dim strDEVNAMES As String = ""
        ' The driver argument is always replaced with "winspool", so the caller's value is
        ' ignored.
        strRPTDriverName = "winspool"
        Try
            'split FILE DATA ( assign values before calling PrintDlg to initialize lists )
            With DevNames_S
                ' For example, driver "winspool" (8 characters) gives a device offset of 8+1+8 =
                ' 17, and a 4-character printer name then gives an output offset of 17+1+4 = 22.
                .wDriverOffset = 8
                .wDeviceOffset = CType(.wDriverOffset + 1 + Len(strRPTDriverName), Short)
                .wOutputOffset = CType(.wDeviceOffset + 1 + Len(strRPTPrinterName), Short)
                .wDefault = 0
                .extra = strRPTDriverName + vbNullChar + strRPTPrinterName + vbNullChar + strRPTPortName + vbNullChar
            End With
            Dim ip As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(DevNames_S))
            ' This marshals with fDeleteOld set to True over memory that AllocHGlobal has just
            ' returned.
            Marshal.StructureToPtr(DevNames_S, ip, True)
            Return ip
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Symmetric encryption through the CryptoAPI. The MD5 hash of sKeyRoot derives a session key,
    ''' RC2 is used for block encryption and RC4 otherwise, and sText is encrypted or decrypted with
    ''' that key. Every handle obtained is released in Finally, whether or not an exception occurs.
    ''' </summary>
    Private Shared Function EncryptDecrypt(ByVal sText As String _
                                           , ByVal sKeyRoot As String _
                                           , ByVal bEncrypt As Boolean _
                                           , ByVal enEncryptionType As busCryptoEncryptionType) As String

        Dim lRetVal As Integer
        Dim hCryptProv As Integer = 0
        Dim hKey As Integer = 0
        Dim hHash As Integer = 0
        Dim lAlgid As Integer
        Dim lLen As Integer
        Dim lFinal As Integer
        Dim lKey As Integer

        Try

            ' Attempt to get a handle to the default key container.
            CryptAcquireContext(hCryptProv, Nothing, CRYPTO_PROVIDER, PROV_RSA_FULL, CRYPT_VERIFYCONTEXT)


            ' Create a hash object
            lRetVal = CryptCreateHash(hCryptProv, CALG_MD5, 0, 0, hHash)

            ' The result of CryptAcquireContext is not checked. If it fails, hCryptProv stays 0,
            ' hash creation fails, and this exception is raised.
            If lRetVal = 0 Then
                Throw New Exception("CLN__STD.EncryptDecrypt error: Could not create hash")
            End If

            ' Add sKeyRoot to the hash object
            lLen = Len(sKeyRoot)
            ' The same key root always hashes to the same value, which derives the same key. Text
            ' encrypted here can therefore be decrypted with the same root.
            lRetVal = CryptHashData(hHash, sKeyRoot, lLen, 0)
            If lRetVal = 0 Then
                Throw New Exception("CLN__STD.EncryptDecrypt error: Could not create hash data")
            End If

            ' Decide on the algorithm based on the Type
            If enEncryptionType = busCryptoEncryptionType.busBlockEncryption Then
                ' RC2 is used for busBlockEncryption and RC4 for any other type.
                lAlgid = CALG_RC2
            Else
                lAlgid = CALG_RC4
            End If

            ' Create a block cipher session key based on the hash of the key root.
            lKey = 16
            ' lKey, with the value 16, is passed as the flags argument of CryptDeriveKey.
            lRetVal = CryptDeriveKey(hCryptProv, _
                                    lAlgid, _
                                    hHash, _
                                     lKey, _
                                     hKey)
            If lRetVal = 0 Then
                Throw New Exception("CLN__STD.EncryptDecrypt error: Could not derive key")
            End If

            ' Determine number of bytes to encrypt at a time
            lLen = Len(sText)

            If bEncrypt Then
                ' Calculate buffer size
                lFinal = lLen
                ' With no data buffer, this first call only reports the required output size in
                ' lLen. For instance, 5 characters under an 8-byte block cipher report 8, so 3
                ' spaces are appended below. The final call then encrypts lFinal characters in a
                ' buffer of lLen.
                lRetVal = CryptEncrypt(hKey, 0, 1, 0, Nothing, lLen, lFinal)

                ' Pad the string with spaces for the encryption process
                sText = sText & New String(Chr(32), lLen - lFinal)

                'Encrypt data
                lRetVal = CryptEncrypt(hKey, 0, 1, 0, sText, lFinal, lLen)

                If lRetVal = 0 Then
                    Throw New Exception("CLN__STD.EncryptDecrypt error: Could not encrypt data")
                End If
            Else
                'Decrypt data
                lRetVal = CryptDecrypt(hKey, 0, 1, 0, sText, lLen)

                ' Remove the spaces used for padding the encrypted data
                sText = Left$(sText, lLen)

                ' After decryption, lLen holds the plaintext length, so Left$ cuts off the padding
                ' that followed the ciphertext in the buffer.
                If lRetVal = 0 Then
                    Throw New Exception("CLN__STD.EncryptDecrypt error: Could not decrypt data")
                End If
            End If

            'Function result
            EncryptDecrypt = sText

        Catch ex As Exception
            ' Exceptions are rethrown after Finally has released the hash, key and provider
            ' handles.
            Throw ex
        Finally
            ' Destroy the hash object.
            If hHash <> 0 Then _
            lRetVal = CryptDestroyHash(hHash)

            ' Release the session key.
            If hKey <> 0 Then _
            lRetVal = CryptDestroyKey(hKey)
            ' Release the provider handle.
            If hCryptProv <> 0 Then _
            CryptReleaseContext(hCryptProv, 0)
        End Try

    End Function

    ' Converts a hexidecimal string to ASCII string
    Private Shared Function ConvertStringFromHex(ByVal sText As String) As String
        Dim lLen As Integer
        Dim i As Integer = 0
        Dim byTmp As String = ""
        Dim sTmp As String = ""
        Dim sChr As String = ""

        lLen = Len(sText)
        ' Turns pairs of hex digits back into one character each and throws on odd length or any
        ' character outside 0-9 and A-F. An empty string returns empty.
        If lLen Mod 2 <> 0 Then
            Throw New Exception("CLN__STD.ConvertStringFromHex: Error Not a valid hex string")
        End If

        For i = 1 To lLen
            byTmp = Mid$(sText, i, 1)
            ' Only upper-case A-F are accepted, so "4a" is rejected while "4A" passes.
            If byTmp < "0" Or byTmp > "9" Then
                If byTmp < "A" Or byTmp > "F" Then
                    Throw New Exception("CLN__STD.ConvertStringFromHex: Error Not a valid hex string")
                End If
            End If
        Next

        ' For example, "4142" is read in pairs as &H41 and &H42, which gives "AB".
        For i = 1 To lLen Step 2
            sChr = Chr(CInt("&H" & Mid$(sText, i, 2)))
            sTmp = sTmp & sChr
        Next

        ' Return the converted string
        ConvertStringFromHex = sTmp

    End Function

    ' Converts a string to a hexidecimal string
    Private Shared Function ConvertStringToHex(ByVal sText As String) As String
        Dim i As Integer = 0
        Dim iVal As String = ""
        Dim sTmp As String = ""
        ' Each character becomes the hex form of its Asc value, for example "A" gives 65 and then
        ' "41".
        For i = 1 To Len(sText)
            iVal = Hex(Asc(Mid$(sText, i, 1)))
            ' A single digit is zero-padded, so Chr(10) becomes "0A". Asc values of 256 and above
            ' produce more than two digits, which ConvertStringFromHex would split into different
            ' pairs.
            If Len(iVal) = 1 Then iVal = "0" & iVal
            sTmp = sTmp & iVal
        Next

        ConvertStringToHex = sTmp

    End Function

    'CRIPTA UNA PASSWORD UTILIZZANDO LE API Microsoft Crypto API per il LogIn utente
    Public Shared Function PwdCript(strData As String, ByRef strEncrypted As String) As Boolean
        Try
            ' Turns a password into the hex text of its block encryption under a fixed key root,
            ' and returns True. An empty password maps to an empty string without calling the
            ' crypto API.
            If strData = "" Then
                strEncrypted = ""
                Return True
            End If
            ' Encryption runs before hex conversion, so the binary ciphertext is stored as
            ' printable hex text.
            strEncrypted = EncryptDecrypt(strData, "KEY_ROOT_PLACEHOLDER", True, busCryptoEncryptionType.busBlockEncryption)
            strEncrypted = ConvertStringToHex(strEncrypted)
            Return True
        Catch ex As Exception
            ' After the message is shown the function ends without a Return, so the result is
            ' False and strEncrypted keeps its earlier value.
            MsgBox("Error in PwdCript" & vbCrLf & "Error: " & ex.ToString, MsgBoxStyle.Exclamation, "Messaggio da " & IIf(FRIENDLY, "Friendly", "Bus.Net").ToString)
        End Try
    End Function

    'DECRIPTO UNA PASSWORD UTILIZZANDO LE API Microsoft Crypto API per il LogIn Utente
    Public Shared Function PwdDeCript(ByRef strEncrypted As String, ByRef strDescripted As String) As Boolean
        ' Reverses PwdCript: the hex text is decoded to ciphertext and then decrypted with the
        ' same fixed key root and block encryption. An empty input gives an empty result and True,
        ' and on an exception a message is shown and False is returned.
        Try
            If strEncrypted = "" Then
                strDescripted = ""
                Return True
            End If
            ' strEncrypted is ByRef, so the caller's variable is replaced with the decoded binary
            ' ciphertext, even if decryption fails afterwards.
            strEncrypted = ConvertStringFromHex(strEncrypted)
            strDescripted = EncryptDecrypt(strEncrypted, "KEY_ROOT_PLACEHOLDER", False, busCryptoEncryptionType.busBlockEncryption)
            Return True
        Catch ex As Exception
            MsgBox("Error in PwdDeCript" & vbCrLf & "Error: " & ex.ToString, MsgBoxStyle.Exclamation, "Messaggio da " & IIf(FRIENDLY, "Friendly", "Bus.Net").ToString)
        End Try
    End Function

End Class
