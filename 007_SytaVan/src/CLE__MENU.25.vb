' Returns a warning text when the GDPR password security is not enabled in configuration, and an
' empty string when the check does not apply, passes or fails with an error.
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports System


Imports System.Data
Imports System.Windows.Forms
Imports System.Timers
Imports System.Drawing.Printing


Partial Public Class CLE__MENU

#Region " TestGDPRAttivo"

    Public Overridable Function TestGDPRAttivo() As String
        Try
            ' Only users with group code 0 can get the warning.
            If oApp.User.CodGruppo <> 0 Then Return ""
            ' Before the fixed cutoff date, no warning is produced.
            If Now.Date < New Date(2018, 5, 25) Then Return ""
            ' The option defaults to "0", so the message shows unless it is explicitly hidden.
            If CBool(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "NascondiMsgNoGDPR", ".", ".", "0")) Then Return ""
            Dim oDs As DataSet = Nothing
            oCldMenu.LeggiTabellaSemplice("", "GDPRCONF", oDs)
            ' A missing GDPRCONF row counts the same as the flag being "N".
            If oDs.Tables("GDPRCONF").Rows.Count = 0 OrElse NTSCStr(oDs.Tables("GDPRCONF").Rows(0).Item("gd_attivagdpr")) = "N" Then
                Return oApp.Tr(Me, 131685188562314360, "Attenzione! Non è stata attivata la sicurezza delle password come da normativa GDPR.")
            End If
        Catch ex As Exception
            ' An error is either rethrown or raised as a remote event; in the latter case the
            ' function still returns an empty string.
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
        Return ""
    End Function

#End Region




End Class
