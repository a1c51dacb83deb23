Option Strict Off
Option Explicit On

''' <summary>
''' Registry of the child windows opened by the menu (CLE__MENU.oCld), and bridge to the COM menu
''' of the VB6 programs when InitMenuNet is given one. A child is known by file, class and instance
''' number; file and class compare without case and trailing blanks, since RunChild pads the class
''' to 3 characters for AddChild only. ThreadProcess reads the registry from a timer thread, hence
''' the locks.
''' </summary>
Public Class CLE__GESC

    Private oMenuCom As Object = Nothing
    Private strParamCom As String = ""
    Private dttChild As New DataTable("CHILD")

    Public Sub New()
        dttChild.Columns.Add("nomefile", GetType(String))
        dttChild.Columns.Add("classe", GetType(String))
        dttChild.Columns.Add("istanza", GetType(Integer))
        dttChild.Columns.Add("child", GetType(Object))
    End Sub

    ''' <summary>
    ''' strParam is the menu's start line "user pwd db profile . . . company"; COM calls are
    ''' refused from CloseMenuCom until the next InitMenuNet.
    ''' </summary>
    Public Sub InitMenuNet(ByVal strParam As String, ByRef App As CLE__APP, Optional ByRef oMenu6 As Object = Nothing)
        strParamCom = strParam
        If Not oMenu6 Is Nothing Then oMenuCom = oMenu6
    End Sub

    Public Sub CloseMenuCom()
        strParamCom = ""
    End Sub

    Public Function RunChildCom(ByVal strServer As String, ByVal strClasse As String, ByRef ComParam As String, ByVal bModal As Boolean) As Boolean
        If oMenuCom Is Nothing OrElse strParamCom = "" Then Return False
        Return CBool(oMenuCom.RunChildCom(strServer, strClasse, ComParam, bModal))
    End Function

    Public Function RunIeImex(ByVal strDitta As String, ByVal lProfilo As Integer, ByVal strTabellaIN As String, ByVal strTabellaOU As String, ByVal strPath As String, ByVal strWHERE As String, ByVal lTimeOut As Integer) As Boolean
        If oMenuCom Is Nothing OrElse strParamCom = "" Then Return False
        Return CBool(oMenuCom.RunIeImex(strDitta, lProfilo, strTabellaIN, strTabellaOU, strPath, strWHERE, lTimeOut))
    End Function

    Public Function RunAlertProced(ByRef strDitta() As String, ByVal lProcedura As Integer, ByRef strMsg() As String, ByRef strCodLead() As String, ByRef strParam1() As String, ByRef strParam2() As String, ByRef strParam3() As String, ByRef strParam4() As String, ByRef strParam5() As String, ByRef strParam6() As String, ByRef strParam7() As String, ByRef strParam8() As String, ByRef strParam9() As String, ByRef strParam10() As String, ByRef strParam11() As String, ByRef strParam12() As String, ByRef strParam13() As String, ByRef strParam14() As String, ByRef strParam15() As String, ByRef strParam16() As String, ByRef strParam17() As String, ByRef strParam18() As String, ByRef strParam19() As String, ByRef strParam20() As String, ByRef strConto() As String, ByVal strCodditt As String) As Boolean
        If oMenuCom Is Nothing OrElse strParamCom = "" Then Return False
        Return CBool(oMenuCom.RunAlertProced(strDitta, lProcedura, strMsg, strCodLead, strParam1, strParam2, strParam3, strParam4, strParam5, strParam6, strParam7, strParam8, strParam9, strParam10, strParam11, strParam12, strParam13, strParam14, strParam15, strParam16, strParam17, strParam18, strParam19, strParam20, strConto, strCodditt))
    End Function

    Private Function TrovaChild(ByVal strNomeFile As String, ByVal strClasse As String, ByVal nInstance As Integer) As DataRow
        For Each dtr As DataRow In dttChild.Rows
            If CStr(dtr!nomefile) = strNomeFile.Trim.ToUpper AndAlso CStr(dtr!classe) = strClasse.Trim.ToUpper AndAlso CInt(dtr!istanza) = nInstance Then Return dtr
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' nInstance 0 opens a new instance, numbered with the lowest free number from 1, and returns
    ''' 0. A given nInstance returns 1 when that instance is already open, else it is registered
    ''' under that number and 0 is returned.
    ''' </summary>
    Public Function AddChild(ByVal strNomeFile As String, ByVal strClasse As String, ByVal bNet As Boolean, ByRef nInstance As Integer, ByVal bModal As Boolean, ByVal bAddRecent As Boolean) As Integer
        SyncLock dttChild
            If nInstance > 0 Then
                If Not TrovaChild(strNomeFile, strClasse, nInstance) Is Nothing Then Return 1
            Else
                nInstance = 1
                Do While Not TrovaChild(strNomeFile, strClasse, nInstance) Is Nothing
                    nInstance += 1
                Loop
            End If
            dttChild.Rows.Add(strNomeFile.Trim.ToUpper, strClasse.Trim.ToUpper, nInstance, Nothing)
            Return 0
        End SyncLock
    End Function

    Public Sub CloseChild(ByVal strNomeFile As String, ByVal strClasse As String, ByVal nInstance As Integer)
        SyncLock dttChild
            Dim dtr As DataRow = TrovaChild(strNomeFile, strClasse, nInstance)
            If Not dtr Is Nothing Then dttChild.Rows.Remove(dtr)
        End SyncLock
    End Sub

    Public Sub SetObjChild(ByVal strNomeFile As String, ByVal strClasse As String, ByVal oChild As Object, ByVal nInstance As Integer)
        SyncLock dttChild
            Dim dtr As DataRow = TrovaChild(strNomeFile, strClasse, nInstance)
            If Not dtr Is Nothing Then dtr!child = oChild
        End SyncLock
    End Sub

    Public Function GetNChildOpen() As Integer
        SyncLock dttChild
            Return dttChild.Rows.Count
        End SyncLock
    End Function

    ''' <summary>
    ''' One "file.class" entry per open child.
    ''' </summary>
    Public Function GetChildsOpen(ByRef listChildOpen As ArrayList) As Boolean
        listChildOpen = New ArrayList
        SyncLock dttChild
            For Each dtr As DataRow In dttChild.Rows
                listChildOpen.Add(CStr(dtr!nomefile) & "." & CStr(dtr!classe))
            Next
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Brings the open instance forward, as RunChild does for a child just opened.
    ''' </summary>
    Public Sub PassaAChild(ByVal strNomeFile As String, ByVal strClasse As String, ByVal nInstance As Integer)
        Dim oChild As Object = Nothing
        SyncLock dttChild
            Dim dtr As DataRow = TrovaChild(strNomeFile, strClasse, nInstance)
            If Not dtr Is Nothing Then oChild = dtr!child
        End SyncLock
        If Not oChild Is Nothing AndAlso Not oChild Is DBNull.Value Then oChild.Activate()
    End Sub

End Class
