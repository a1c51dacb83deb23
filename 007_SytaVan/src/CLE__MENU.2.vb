' Collects log rows, database and company lists and system details into one DataSet, writes it as
' XML and posts it to a web service, subject to throttling checks. SendStat reads the last send
' time from a setting kept through oCldMenu and has oCldMenu fill the SBSLOG, AZIENDE and
' per-company tables. It then adds a one-row SISTEMA table and, when RangeRiservato matches the
' Matricola, overwrites identifying fields with placeholder text. A successful send writes the
' current time back to the same setting. InitFriend_CallWebService turns three flags into a
' one-letter request type and hands everything to its longer overload.
Option Strict Off
Option Explicit On
Imports System.Environment
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APPCOMP
Imports SytaVan.CLE__APP
Imports SytaVan.CLD__SETTINGS

Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.IO

Imports System.Web
Imports System.Web.UI

Partial Public Class CLE__MENU


    '--------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------
    Private Function SendStat() As Boolean

        ' Shared by every step below and emptied in the Finally block, so no rows stay behind
        ' after any exit path.
        Dim dsStat As New DataSet

        Dim strLastSend As String = ""
        Dim objSend As Object = Nothing
        Dim strError As String = ""

        ' Default endpoint, replaced just below only when both the domain name and the address
        ' prefix match.
        Dim strWS As String = "https://www.vendor.example/SBC_WebService/service1.asmx"
        Dim bRangeRiservato As Boolean = False

        Try

            ' nSendStat limits sending to one attempt per instance: any nonzero value exits at
            ' once. It is set to 1 before the exit checks, so even an early return blocks a second
            ' attempt.
            If nSendStat <> 0 Then Return True

            ' Uses only the first address in the host's list. Because VB's And evaluates both
            ' operands, the domain lookup runs even when the prefix does not match.
            Dim strIp As String = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName()).AddressList(0).ToString()
            If System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName = "intranet.example" And strIp.StartsWith("172.20.") Then strWS = "http://172.31.213.13/SBC_WebService/service1.asmx"

            nSendStat = 1

            ' Batch runs, FRIENDLY, the listed Matricola values, Demo "S" and the
            ' 257000000–257999999 range all return True without sending anything.
            If oApp.Batch = True Then Return True
            If FRIENDLY Then Return True
            If oApp.ActKey.Matricola = 2 Or oApp.ActKey.Matricola = 92 Or oApp.ActKey.Matricola = 3 Or oApp.ActKey.Demo = "S" Then Return True
            If oApp.ActKey.Matricola >= 257000000 And oApp.ActKey.Matricola <= 257999999 Then Return True
            bRangeRiservato = RangeRiservato(oApp.ActKey.Matricola)
            strLastSend = NTSCDate(oCldMenu.GetSettingBus(".", ".", "BUS", "SendStat", "", " ", "").Trim())
            ' Enforces at most one send every three days. For example, if the last send was on the
            ' 1st at 10:00, any call before the 4th at 10:00 returns True.
            If NTSCDate(strLastSend).AddDays(3) > Date.Now Then Return True


            ' A failed load returns False before anything is sent, and the send date is left
            ' unchanged.
            If oCldMenu.GetSbsLogForStat(strLastSend, dsStat) = False Then
                Return False
            End If

            ' Serializes only to measure the size. Above 2,048,000 characters the SBSLOG table is
            ' dropped and reloaded through the overload that takes True.
            Using XMLOutput As New System.IO.StringWriter
                dsStat.WriteXml(XMLOutput, System.Data.XmlWriteMode.IgnoreSchema)

                ' se la tabella sbslog è più grande di 2 MB
                If XMLOutput.ToString.Length > 2048000 Then

                    dsStat.Tables.Remove("SBSLOG")

                    If oCldMenu.GetSbsLogForStat(strLastSend, dsStat, True) = False Then
                        Return False
                    End If

                End If


            End Using


            ' Only ts is checked first. DataColumnCollection.Remove throws if a named column is
            ' missing, and the outer handler rethrows that as NTSException.
            If dsStat.Tables("SBSLOG").Columns.Contains("ts") Then dsStat.Tables("SBSLOG").Columns.Remove("ts")
            dsStat.Tables("SBSLOG").Columns.Remove("sb_progr")
            dsStat.Tables("SBSLOG").Columns.Remove("sb_porta")
            dsStat.Tables("SBSLOG").Columns.Remove("sb_idsession")

            '--------------------------------------------------------------------------------
            'invia i dati solo se sono da almeno 1 mese che non lo fa oppure se ci sono almeno 100 righe di log cumulato
            If Date.Now.AddMonths(-1) < NTSCDate(strLastSend) And dsStat.Tables("SBSLOG").Rows.Count < 100 Then Return True

            ' Any exception from the ping returns True, so a network failure here never reaches
            ' the outer handler.
            Try
                'controllo disponibilita' connessione internet
                If My.Computer.Network.Ping("www.vendor.example") = False Then
                    ' in caso di errore: riprova un paio di volte all'anno
                    If NTSCDate(strLastSend) > NTSCDate(IntSetDate("01/01/2010")) Then
                        ' After a failed ping, a last send later than the IntSetDate reference and
                        ' more than two months old sets nSendStat to -1 and returns False. Every
                        ' other case returns True without sending.
                        If NTSCDate(strLastSend).AddMonths(2) < Date.Now Then
                            nSendStat = -1
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                End If
            Catch ex As Exception
                Return True
            End Try

            '-----------------
            If oCldMenu.GetDbForStat(dsStat) = False Then Return False
            '-----------------

            For Each dtAz As DataRow In dsStat.Tables("AZIENDE").Rows

                ' The Boolean result is ignored. The placeholder loop below looks up tables named
                ' "DB_" followed by each azcodaz value.
                oCldMenu.GetDitteForStat(dtAz, dsStat)

            Next

            ' Columns.Add with only a name creates String columns, so the numeric values in the
            ' row below are stored as text.
            dsStat.Tables.Add(New DataTable)
            dsStat.Tables(dsStat.Tables.Count - 1).TableName = "SISTEMA"

            dsStat.Tables("SISTEMA").Columns.Add("VerBus")
            dsStat.Tables("SISTEMA").Columns.Add("Clie")
            dsStat.Tables("SISTEMA").Columns.Add("Citta")
            dsStat.Tables("SISTEMA").Columns.Add("Piva")
            dsStat.Tables("SISTEMA").Columns.Add("Rive")
            dsStat.Tables("SISTEMA").Columns.Add("Utenti")
            dsStat.Tables("SISTEMA").Columns.Add("Key")
            dsStat.Tables("SISTEMA").Columns.Add("Scad")


            Dim colRow As DataRowCollection = dsStat.Tables("SISTEMA").Rows
            ' Values are given in column order: the version, four registry values read under
            ' strActKey, then user count, Matricola and DataScad.
            colRow.Add(New Object() {oApp.BUSNET_VERSION, GetSettingReg("Business", strActKey, "NomeLic", ""), GetSettingReg("Business", strActKey, "CittaLic", ""), GetSettingReg("Business", strActKey, "PartitaIva", ""), GetSettingReg("Business", strActKey, "NomeRiv", ""), oApp.ActKey.Utenti, oApp.ActKey.Matricola, oApp.ActKey.DataScad})
            dsStat.Tables("SISTEMA").AcceptChanges()


            dsStat.AcceptChanges()

            If bRangeRiservato Then

                ' One counter is shared by the database rows and the company rows, so every
                ' replacement code is distinct. For example, a company with two database rows
                ' gives codditt0 and codditt1, the company becomes azcodaz2, and the next company
                ' starts at 3.
                Dim lk As Integer = 0

                If dsStat.Tables("AZIENDE") IsNot Nothing Then
                    For Each drAz As DataRow In dsStat.Tables("AZIENDE").Rows

                        If dsStat.Tables("DB_" & NTSCStr(drAz("azcodaz"))) IsNot Nothing Then

                            For Each dtDitta As DataRow In dsStat.Tables("DB_" & NTSCStr(drAz("azcodaz"))).Rows
                                dtDitta("codditt") = "codditt" & lk.ToString
                                dtDitta("tb_azrags1") = "tb_azrags1"
                                dtDitta("tb_azrags2") = "tb_azrags2"
                                dtDitta("tb_azpiva") = "tb_azpiva"
                                dtDitta("tb_escomp") = 0
                                dtDitta("tb_azcap") = "tb_azcap"

                                dtDitta("tb_codattx") = "tb_xxx"

                                lk += 1
                            Next

                            dsStat.Tables("DB_" & NTSCStr(drAz("azcodaz"))).AcceptChanges()
                        End If


                        ' The DB_ table lookup above uses the original azcodaz, so this overwrite
                        ' has to come after it.
                        drAz("azcodaz") = "azcodaz" & lk.ToString
                        drAz("azdescr") = "azdescr"
                        drAz("az_adoconnect") = "az_adoconnect"

                        lk += 1

                    Next
                    dsStat.Tables("AZIENDE").AcceptChanges()

                End If

                ' Key and Scad are not overwritten and are sent with their real values.
                For Each drSist As DataRow In dsStat.Tables("SISTEMA").Rows

                    drSist("verbus") = 0
                    drSist("Clie") = "Clie"
                    drSist("Citta") = "Citta"
                    drSist("Piva") = "Piva"
                    drSist("Rive") = "Rive"
                    drSist("Utenti") = 0

                Next
                dsStat.Tables("SISTEMA").AcceptChanges()

                dsStat.AcceptChanges()

            End If

            '-----------------
            Dim Params(0) As Object
            Dim XMLSend As New System.IO.StringWriter
            dsStat.WriteXml(XMLSend, System.Data.XmlWriteMode.IgnoreSchema)
            Params(0) = XMLSend.ToString
            XMLSend.Close()
            XMLSend.Dispose()
            ' The whole XML goes as the single parameter to Sbc_Method, located through the
            ' service's WSDL. strError is passed in for CallWebService to fill.
            objSend = CallWebService(strWS & "?WSDL", "Service1", "Service1", "Sbc_Method", Params, strError)
            ' Returning here skips saving the send date, so the next attempt still passes the time
            ' checks above.
            If objSend = Nothing Then Return False
            '-----------------
            ' SCRIVE data invio in registro
            oCldMenu.SaveSettingBus(".", ".", "BUS", "SendStat", Date.Now.ToString, " ", "NNN", "NNN", "NNN")
            '-----------------


            Return True

        Catch ex As Exception
            ' Every exception is passed through GestError and rethrown as NTSException, so callers
            ' never receive a False for errors raised here.
            Throw New NTSException(GestError(ex, Me, "", "", "", False))
        Finally
            ' Runs on every return path, including the early True returns near the top.
            dsStat.Clear()
        End Try

    End Function


    ''' <summary>
    ''' Returns True for 2–3 and for each listed block of one million Matricola values. If the
    ''' conversion throws, the empty Catch lets the function fall through to its default value,
    ''' False.
    ''' </summary>
    Private Function RangeRiservato(ByVal strMatricola As String) As Boolean

        Try
            Dim nMatricola As Integer = 0

            ' The Long result is stored in an Integer, so any value above Integer.MaxValue throws
            ' inside the Try. Every listed range fits within Integer.
            nMatricola = CType(strMatricola, Long)

            If nMatricola >= 2 And nMatricola <= 3 Then Return True

            'RIVENDITORI 00 CAPOGRUPPO 05
            If nMatricola >= 235000000 And nMatricola <= 235999999 Then Return True

            'RIVENDITORI 90
            If nMatricola >= 239000000 And nMatricola <= 239999999 Then Return True

            'RIVENDITORI 01
            If nMatricola >= 242000000 And nMatricola <= 242999999 Then Return True

            'RIVENDITORI 02
            If nMatricola >= 243000000 And nMatricola <= 243999999 Then Return True

            'RIVENDITORI 03
            If nMatricola >= 244000000 And nMatricola <= 244999999 Then Return True

            'RIVENDITORI 04
            If nMatricola >= 245000000 And nMatricola <= 245999999 Then Return True

            'RIVENDITORI 01
            If nMatricola >= 254000000 And nMatricola <= 254999999 Then Return True

            'RIVENDITORI
            If nMatricola >= 257000000 And nMatricola <= 257999999 Then Return True

            Return False

        Catch ex As Exception

        End Try


    End Function


    ''' <summary>
    ''' bAcquista takes priority ("A"), then bAttivaLicenza ("L"), then bRevocaDisd ("R"). With none
    ''' set, the type is an empty string. The remaining arguments are forwarded unchanged, followed
    ''' by False, False, Nothing and "".
    ''' </summary>
    Public Function InitFriend_CallWebService(ByVal bForzaChiamata As Boolean, ByVal bAcquista As Boolean, ByVal bAttivaLicenza As Boolean, ByVal bRevocaDisd As Boolean, ByVal strActivationCode As String, ByVal strPI As String, ByVal strTel As String, ByVal strFax As String, ByVal strEmail As String, ByVal strProvincia As String, ByVal strCap As String, ByVal strCitta As String, ByVal strIndirizzo As String, ByVal nUtenti As Integer, ByVal strRiveSOLNONEX As String, ByVal strLegaleRapp As String, ByVal strDescrAtt As String, ByVal strAltro As String) As Boolean
        Dim strT As String = ""
        If bAcquista = True Then
            strT = "A"
        Else
            If bAttivaLicenza = True Then
                strT = "L"
            Else
                If bRevocaDisd = True Then strT = "R"
            End If
        End If
        Return InitFriend_CallWebService(bForzaChiamata, strT, strActivationCode, strPI, strTel, strFax, strEmail, strProvincia, strCap, strCitta, strIndirizzo, nUtenti, strRiveSOLNONEX, strLegaleRapp, strDescrAtt, strAltro, False, False, Nothing, "")
    End Function

End Class
