' CLE__APP and MsgBoxResp (part 005): the folders the session derives, the web message box round trip with the client (also of several sessions at once), the tax code check.
Imports System.IO
Imports System.Threading

Public Class CleAppTests

    ''' <summary>The context CLE__MENU.GetVarGlobali builds: reports under &lt;server&gt;/Rpt, programs in strNetDir.</summary>
    Public Shared Function NuovaApp(ByVal strServerDir As String, ByVal strNetDir As String) As CLE__APP
        Dim app As New CLE__APP
        app.InitVarGlobali(strServerDir, "DEMO", "", strServerDir & "/Rpt", "", "", "", "", "", "", "SQLite", "", "", "", "", "", "", "", "", "", "", "DATA SOURCE=x", "", False, strServerDir & "/ASC", "", strNetDir, "")
        Return app
    End Function

    <Fact>
    Public Sub InitVarGlobaliRicavaLeCartelle()
        Dim app As CLE__APP = NuovaApp("/srv/biz", "/srv/net")
        Assert.Equal("/srv/biz/", app.ServerDir)
        Assert.Equal("/srv/biz/Images", app.ImgDir)
        Assert.Equal("/srv/net", app.NetDir)
    End Sub

    ' The browser client of the web app polls MsgBoxResp (FN=session, RET=*ASK* or its answer).
    Private Shared Function Richiesta(ByVal strSessione As String, ByVal strRet As String) As String
        Dim asmWeb As Reflection.Assembly = Reflection.Assembly.Load("System.Web, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
        Dim sw As New StringWriter
        Dim req As Object = Activator.CreateInstance(asmWeb.GetType("System.Web.HttpRequest"), "", "http://127.0.0.1/MsgBoxResp.axd", "FN=" & strSessione & "&RET=" & Uri.EscapeDataString(strRet))
        Dim resp As Object = Activator.CreateInstance(asmWeb.GetType("System.Web.HttpResponse"), CObj(sw))
        Dim h As Object = New MsgBoxResp
        h.ProcessRequest(Activator.CreateInstance(asmWeb.GetType("System.Web.HttpContext"), req, resp))
        Return sw.ToString
    End Function

    <Fact>
    Public Sub MessaggioWebConRispostaDelClient()
        Dim app As New CLE__APP
        Dim strId As String = app.WebIDMsg
        Dim strRisposta As String = Nothing
        Dim t As New Thread(Sub() strRisposta = app.MyMsgBox("MSG_YESNO", "Salvare |le| modifiche?", "S")) With {.IsBackground = True}
        t.Start()
        Dim strDomanda As String = ""
        For i As Integer = 1 To 100
            strDomanda = Richiesta(strId, "*ASK*")
            If strDomanda <> "" Then Exit For
            Thread.Sleep(50)
        Next
        Assert.Equal("MSG=Salvare le modifiche?|TYE=MSG_YESNO|RET=|INP=S", strDomanda)
        Assert.Equal("", Richiesta(strId & "9", "*ASK*"))
        Richiesta(strId, "YES")
        Assert.True(t.Join(5000))
        Assert.Equal("YES", strRisposta)
        ' the answered prompt is gone
        Assert.Equal("", Richiesta(strId, "*ASK*"))
        ' the session the menu registers at login (CLE__MENU.4) is listed among the connected clients
        MsgBoxResp.MemorizzaClientConnessi(strId, "admin", "")
        Dim dtt As DataTable = Nothing
        Assert.True(MsgBoxResp.GetClientConnected(dtt))
        Assert.Equal("admin", dtt.Select("SESSIONID = " & strId)(0)("USERNAME"))
    End Sub

    ' Several web sessions post, wait for and take their prompts at the same time, as MyMsgBox does.
    <Fact>
    Public Sub MessaggiWebDiPiuSessioniInsieme()
        Dim oErr As Exception = Nothing
        Dim ts As New List(Of Thread)
        For n As Integer = 1 To 4
            Dim strId As String = MsgBoxResp.GetClientID.ToString
            ts.Add(New Thread(Sub()
                                  Try
                                      For i As Integer = 1 To 2000
                                          Dim d As Date = Date.Now
                                          MsgBoxResp.AddMessage(strId, d, "MSG_OK", "Fatto " & i, "")
                                          Assert.Equal(d, MsgBoxResp.GetTimeMessage(strId))
                                          Assert.Equal("", MsgBoxResp.GetMessage(strId))
                                      Next
                                  Catch ex As Exception
                                      oErr = ex
                                  End Try
                              End Sub))
        Next
        ts.ForEach(Sub(t) t.Start())
        ts.ForEach(Sub(t) t.Join())
        Assert.Null(oErr)
    End Sub

    <Fact>
    Public Sub ControlloCodiceFiscaleEPartitaIva()
        Dim app As New CLE__APP
        Assert.True(app.CheckCfpi(1, "RSSMRA85T10A562S"))
        Assert.False(app.CheckCfpi(1, "RSSMRA85T10A562T"))
        Assert.False(app.CheckCfpi(1, "rssmra85t10a562s"))
        Assert.False(app.CheckCfpi(1, "12345678903"))
        Assert.True(app.CheckCfpi(2, "12345678903"))
        Assert.False(app.CheckCfpi(2, "12345678904"))
        Assert.False(app.CheckCfpi(2, "RSSMRA85T10A562S"))
        ' generic: by length
        Assert.True(app.CheckCfpi(3, "RSSMRA85T10A562S"))
        Assert.True(app.CheckCfpi(3, "12345678903"))
        Assert.False(app.CheckCfpi(3, "1234567890"))
    End Sub

End Class
