' Wraps calls to the shared print engine object oCrpe for the menu class, and turns any exception
' into an NTSException built through GestError. Running a report follows one of two paths. When
' IsBis() is true, ReportPEVai and ReportPEVaiPDF hand the job to ReportPEVai_IS, which renders it
' to a PDF and then either prints that file with an external PRINTPDF.EXE process or raises a
' BUSNET_RPT remote event. Otherwise ReportPEVai runs the job locally and records the preview
' handler in lFormLastReport and lReportsForm. Printer settings come from oCrpe's last-used
' printer fields.
Option Strict Off
Option Explicit On

Imports SytaVan.CLN__STD
Imports System.IO
Imports SytaVan.CLN__STD.CRPE_FORMULATYPE_MODE
Imports SytaVan.CLN__STD.HANDLER_TYPE
Imports SytaVan.CLN__STD.BusinessObjects.Shared
Imports SytaVan.CLN__STD.BusinessObjects.CrystalDecisions.Shared


Partial Public Class CLE__MENU

    ''' <summary>
    ''' Passes the arguments straight to oCrpe and returns its result unchanged, as do the other
    ''' single-call wrappers below.
    ''' </summary>
    Public Overridable Function PESetFormula(ByVal printJob As Integer, ByVal formulaName As String, ByVal formulaString As String) As Integer
        Try

            Return oCrpe.PESetFormula(printJob, formulaName, formulaString)

        Catch ex As Exception

            ' Every catch in this class throws a new NTSException, so callers never receive the
            ' original exception type.
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try

    End Function

    Public Overridable Function PESetNthSortField(ByVal printJob As Integer, ByVal SortNumber As Integer, ByVal SortFieldName As String, ByVal Direction As Integer) As Integer
        Try
            Return oCrpe.PESetNthSortField(printJob, SortNumber, SortFieldName, Direction)

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try
    End Function

    Public Overridable Function PESetGroupCondition(ByVal printJob As Integer, ByVal sectionCode As Integer, ByVal ConditionField As String, ByVal Condition As Integer, ByVal SortDirection As Integer) As Integer
        Try
            Return oCrpe.PESetGroupCondition(printJob, sectionCode, ConditionField, Condition, SortDirection)

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try
    End Function

    Public Overridable Function ReportPEVai(ByVal nPjob As Integer) As Integer
        Dim nRetAll As Integer

        Try
            If IsBis() Then
                ' Job number 0 returns 0 without touching oCrpe or the report table, so a preview
                ' check costs nothing.
                If nPjob = 0 Then 'PER SIMULARE CHIAMATA DI CONTROLLO PREVIEW
                    Return 0
                End If

                Return ReportPEVai_IS(nPjob)
            End If

            nRetAll = oCrpe.ReportPEVai(nPjob)

            ' The handler is added to lReportsForm even when it is zero or negative, but only a
            ' positive handler leads on to the notification below.
            lFormLastReport = oCrpe.lLastHandlerPreview
            lReportsForm.Add(lFormLastReport)

            If lFormLastReport > 0 Then
                ' The CRPEPREVIEW event is raised only for users whose SocialUser is not "N" and
                ' only when no modal child is open. Its payload joins company, handler and job
                ' with "§", for example "X§12§3".
                If oApp.User.SocialUser <> "N" And oChildModal.Count = 0 Then

                    If oCrpe.oCrpeNet Is Nothing Then
                        ThrowRemoteEvent(New NTSEventArgs("CRPEPREVIEW", oCrpe.strDittaReportPeInit & "§" & lFormLastReport.ToString & "§" & nPjob.ToString))
                    Else
                        ' With a .NET engine present, this menu is passed to it as a back
                        ' reference instead of raising the event.
                        oCrpe.oCrpeNet.oMenu = Me
                    End If

                End If

            End If


            Return nRetAll

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try
    End Function
    ''' <summary>
    ''' Renders the job to a PDF, or reuses an existing one, and then sends it to a printer or to a
    ''' remote event. It always returns -1 on success without waiting for printing to finish.
    ''' </summary>
    Public Overridable Function ReportPEVai_IS(ByVal nPjob As Integer) As Integer

        Dim strCompleteFileName As String = ""
        Dim nNumRep As Integer = 0
        Dim nRet As Integer = 0
        Dim strReportName As String = ""
        Dim drs As DataRow() = Nothing
        Dim strOutputFile As String = ""
        Dim ofrmParent = Nothing



        Try


            ofrmParent = oCrpe.oFrmParent

            ' ofrmParent is late bound, which Option Strict Off allows, so containsfocus and
            ' activate are resolved at run time.
            If Not ofrmParent.containsfocus Then ofrmParent.activate()

            ' Only the first matching row is used. If the job has no row, drs(0) throws and the
            ' error comes back as an NTSException.
            drs = oCrpe.dttRepPrint.select("job = " & nPjob.ToString)
            strReportName = drs(0)("rptname").ToString

            'CONTROLLO L'ESTENSIONE DEL REPORT
            If strReportName.Length > 4 AndAlso strReportName.ToUpper.Substring(strReportName.Length - 4) = ".RPT" Then
                strReportName = strReportName.Substring(0, strReportName.Length - 4)
            End If

            'CREO IL PDF SEMPRE NELLA CARTELLA ASCDIR CON UNA ESTENSIONE AGGIUNTIVA CON IL COD THREAD
            strCompleteFileName = oApp.AscDir & "\" & strReportName & "_" & System.Threading.Thread.CurrentThread.ManagedThreadId & ".pdf"

            'CANCELLO IL PDF SE PRESENTE
            File.Delete(strCompleteFileName)

            ' A non-empty pdfname in the job row names the path where the PDF must end up.
            Dim strFileNamePrecedente As String = NTSCStr(drs(0)("pdfname"))

            If oCrpe.oCrpeNet Is Nothing Then
                nNumRep = 0
                oCrpe.ReportPDF(nPjob, strCompleteFileName)
                nRet = oCrpe.ReportPEVaiPDF(nPjob)

                ' A result of -1 means the run succeeded, and only then is the page count read.
                If nRet = -1 Then
                    nNumRep = oCrpe.ReportPEGetNPages
                End If

                'OCCORRE CHIUDERE IL JOB AFFINCHE VENGA CHIUSO IL .PDF
                oCrpe.ReportPEClosePrintJob(nPjob)

                If strFileNamePrecedente <> "" Then 'SE IL FILE PDF E' STATO COMPILATO DA SEGUNETI ISTRUZIONI IN BASE ALLO STORICO REPORT.
                    ' Comparing lowercased paths stops a file from being copied onto itself when
                    ' the two paths differ only in case.
                    If strCompleteFileName.ToLower <> strFileNamePrecedente.ToLower Then
                        File.Copy(strCompleteFileName, strFileNamePrecedente, True)
                        File.Delete(strCompleteFileName)
                    End If
                End If

            Else


                ' With the .NET engine, a PDF is produced only when no pdfname is set. Otherwise
                ' the lowercased pdfname is used as is, and nothing new is generated here.
                If strFileNamePrecedente.Trim = "" Then
                    oCrpe.ReportPDF(nPjob, strCompleteFileName)
                    nRet = oCrpe.ReportPEVaiPDF(nPjob)
                    oCrpe.ReportPEClosePDF(nPjob)
                Else
                    strCompleteFileName = strFileNamePrecedente.ToLower
                End If

            End If


            'modifica per poter stampare anche quando si lavora in IS
            If strCompleteFileName.Length > 2 Then
                ' Doubled backslashes are collapsed after the first two characters, which keeps a
                ' UNC prefix. For example, "\\srv\\dir\\a.pdf" becomes "\\srv\dir\a.pdf".
                strCompleteFileName = strCompleteFileName.Substring(0, 2) + strCompleteFileName.Substring(2).Replace("\\", "\")
            End If

            ' Printer names starting with "SBC_" are not printed here. They go through the remote
            ' event, with the prefix removed by Substring(4).
            If oCrpe.DestinPrinter And Not oCrpe.gstrLastPrinterName.ToString.StartsWith("SBC_") Then
                Dim oProcess As New System.Diagnostics.Process()
                Dim oStartInfo As New System.Diagnostics.ProcessStartInfo(oApp.NetDir & "\PRINTPDF.EXE")
                oStartInfo.CreateNoWindow = True
                ' The color switch is -1 when gnLastColor is 2 and 0 for any other value.
                ' /delete_file_after tells the tool to remove the PDF once it has printed.
                oStartInfo.Arguments = "/file=""" & strCompleteFileName & """ /printer=""" & oCrpe.gstrLastPrinterName & """ /password="""" /no_prn_dlg /copies=" & oCrpe.gnLastCopies & _
                " /color=" & IIf(oCrpe.gnLastColor = 2, -1, 0).ToString & _
                " /collate=" & oCrpe.gnLastCollate & _
                " /paperbin=" & oCrpe.gnLastPaperBin & _
                " /duplex=" & oCrpe.gnLastDuplex & _
                " /delete_file_after"
                ''' Set the Working Directory
                oStartInfo.WorkingDirectory = oApp.AscDir
                ''' Set the Window Style
                oStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                oStartInfo.UseShellExecute = True
                ''' associate the properties with the Process
                oProcess.StartInfo = oStartInfo
                ''' Start the Process
                oProcess.Start()
                ' The process is started and disposed after 250 ms without waiting for it to exit,
                ' so printing continues in the background.
                System.Threading.Thread.Sleep(250)
                oProcess.Dispose()
            Else
                If oCrpe.DestinPrinter Then
                    ThrowRemoteEvent(New NTSEventArgs("BUSNET_RPT", strCompleteFileName & " /printer=""" & _
                                                                    oCrpe.gstrLastPrinterName.ToString.Substring(4) & """ /password="""" /no_prn_dlg /copies=" & oCrpe.gnLastCopies & _
                                                                    " /color=" & IIf(oCrpe.gnLastColor = 2, -1, 0).ToString & _
                                                                    " /collate=" & oCrpe.gnLastCollate & _
                                                                    " /paperbin=" & oCrpe.gnLastPaperBin & _
                                                                    " /duplex=" & oCrpe.gnLastDuplex & _
                                                                    " /delete_file_after"))
                Else
                    ' Without a printer destination, only the PDF path is sent, so the receiver
                    ' decides what to do with it.
                    ThrowRemoteEvent(New NTSEventArgs("BUSNET_RPT", strCompleteFileName))
                End If
            End If
            Return -1 'non attendo stampa o chiusura

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        Finally


        End Try

    End Function

    Public Overridable Function ReportPEExportPreviewToPdf(ByVal nPjob As Integer, ByVal strFileName As String) As Boolean
        Try
            Return (oCrpe.ReportPEExportPreviewToPdf(nPjob, strFileName))

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try
    End Function

    Public Overridable Sub ReportPECloseJob(ByVal nPjob As Integer)
        Try
            ' CShort narrows the job number, so a value outside the Int16 range raises an
            ' OverflowException, which comes back as an NTSException.
            oCrpe.ReportPEClosePrintJob(CShort(nPjob))

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try
    End Sub

    Public Overridable Function ReportPEVaiScript(ByVal nPjob As Integer) As Integer
        Try
            Return oCrpe.ReportPEVaiScript(nPjob)

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try
    End Function

    Public Overridable Function ReportPEVaiPDF(ByVal nPjob As Integer) As Integer
        Try
            If IsBis() Then
                If nPjob = 0 Then 'PER SIMULARE CHIAMATA DI CONTROLLO PREVIEW
                    Return 0
                End If

                ' With the .NET engine in IS mode, -1 is returned at once and no PDF is produced
                ' here.
                If oCrpe.oCrpeNet IsNot Nothing Then

                    Return -1 'anche nei server OLE doveva tornare il -1 per consentire poi il rilascio del pdf creato
                End If

                Return ReportPEVai_IS(nPjob)
            End If


            Return oCrpe.ReportPEVaiPDF(nPjob)

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try
    End Function

    Public Overridable Function ReportPDF(ByVal nPjob As Integer, ByVal strReportName As String) As Integer
        Try
            Return oCrpe.ReportPDF(nPjob, strReportName)

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try
    End Function
    ''' <summary>
    ''' Write-only property. The value is silently dropped when oCrpe is Nothing.
    ''' </summary>
    Public Overridable WriteOnly Property ReportbPDF() As Boolean
        Set(ByVal Value As Boolean)
            If Not oCrpe Is Nothing Then
                oCrpe.ReportbPDF = Value
            End If
        End Set
    End Property
End Class
