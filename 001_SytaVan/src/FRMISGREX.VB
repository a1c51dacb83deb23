Imports System.Windows.Forms
Imports System
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient

Public Class FRMISGREX
    Inherits SytaVan.FRM__CHIL

    Public oCallParams As CLE__CLDP
    Public strOut As String = ""

    Public Overloads Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean


        oMenu = Menu
        oApp = oMenu.App

        oCallParams = Param

        If Ditta <> "" Then
            DittaCorrente = Ditta
        Else
            DittaCorrente = oApp.Ditta
        End If

        GctlTipoDoc = ""

        InitializeComponent()


        Return True


    End Function

    Public Overridable Sub InitControls()
        Try

            NTSScriptExec("InitControls", Me, Nothing)
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub FRMISGREX_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            InitControls()

            GctlSetRoules()

        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            strOut = ""
            Me.Close()
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub cmdConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfig.Click
        Try
            strOut = "CONFIG"
            Me.Close()
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub cmdExpXLS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExpXLS.Click
        Try
            strOut = "XLS"
            Me.Close()
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub cmdExpHTML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExpHTML.Click
        Try
            strOut = "HTML"
            Me.Close()
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub cmdExpCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExpCSV.Click
        Try
            strOut = "CSV"
            Me.Close()
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

End Class
