''' <summary>
''' Zoom engine of a form (FRM__CHIL.NTSZOOM). A zoom is a lookup program: the generic zoom child
''' BN__ZOOM.FRM__ZOOM, run modal through CLE__MENU.RunZoomNet with the zoom name, gets this
''' object as its parameter: it reads strIn (the starting value) and oParam (the CLE__PATB
''' filters) and leaves the chosen value in strIn. The management program behind a zoom is the
''' BS--CZOO/GESTIONE setting named like the zoom.
''' </summary>
Public Class CLE__CZOO

    Public strIn As String = ""
    Public oParam As CLE__PATB = Nothing
    Public oMenu As CLE__MENU = Nothing
    Public oScript As INT__SCRIPT = Nothing

    Public Function Init(ByRef Menu As CLE__MENU, Optional ByRef Script As INT__SCRIPT = Nothing) As Boolean
        oMenu = Menu
        oScript = Script
        Return True
    End Function

    ''' <summary>
    ''' Runs the zoom with strIn as it stands; the chosen value is left in strIn.
    ''' </summary>
    Public Function ZoomStrIn(ByVal strZoom As String, ByVal strDitta As String, ByRef oPar As CLE__PATB) As Boolean
        oParam = oPar
        If Not oParam Is Nothing AndAlso oParam.CANCELZOOM Then Return False
        Return oMenu.RunZoomNet("SytaVan", "FRM__ZOOM", "", "BN__ZOOM", strZoom, strDitta, Me)
    End Function

    ''' <summary>
    ''' Zoom on a control: starts from strValore, or from the control's text when it is empty, and
    ''' writes the chosen value back into the control.
    ''' </summary>
    Public Function Zoom(ByVal strZoom As String, ByRef oCtrl As Object, ByVal strDitta As String, ByVal strValore As String, ByRef oPar As CLE__PATB) As Boolean
        strIn = IIf(strValore = "", CLN__STD.NTSCStr(oCtrl.Text), strValore).ToString
        Dim strPrima As String = strIn
        If Not ZoomStrIn(strZoom, strDitta, oPar) Then Return False
        If strIn <> strPrima Then oCtrl.Text = strIn
        Return True
    End Function

    Public Function GetNomeProgForGest(ByVal strZoom As String) As String
        If strZoom.Trim = "" Then Return ""
        Return CLN__STD.NTSCStr(oMenu.GetSettingBus("BS--CZOO", "GESTIONE", ".", strZoom.Trim.ToUpper, "", " ", "")).Trim
    End Function

    ''' <summary>
    ''' Opens the management program of the zoom's entity on the control's value (a new record
    ''' with bNew). oPar, when given, is the CLE__CLDP handed to the program.
    ''' </summary>
    Public Function OpenChildGest(ByRef oCtrl As Object, ByVal strZoom As String, ByVal strDitta As String, ByVal bNew As Boolean, ByRef oPar As Object) As Boolean
        Dim strProg As String = GetNomeProgForGest(strZoom)
        Dim oCldp As CLE__CLDP = Nothing
        If strProg.Length < 3 Then
            Throw New NTSException("CLE__CZOO.OpenChildGest: *Nessun programma di gestione collegato allo zoom '" & strZoom & "'*")
        End If
        If TypeOf oPar Is CLE__CLDP Then oCldp = CType(oPar, CLE__CLDP) Else oCldp = New CLE__CLDP
        oCldp.Ditta = strDitta
        oCldp.bAddNew = bNew
        oCldp.strOpen = IIf(bNew, "", CLN__STD.NTSCStr(oCtrl.Text)).ToString
        oCldp.ctlPar1 = oCtrl
        Return oMenu.RunChild("SytaVan", "FRM" & strProg.Substring(2), "", strDitta, "", strProg, oCldp, "", True, True)
    End Function

End Class
