Imports System.IO
Imports System.Text

''' <summary>
''' Starts SBS.exe from the tests' output folder as the gateway does (five arguments, this process
''' or the given one as its parent) and speaks its framing: "&lt;length&gt;.&lt;payload&gt;" both ways.
''' </summary>
Public Class SbsProcess
    Implements IDisposable

    Public Shared ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Public Shared ReadOnly Versione As String = "2017.1"
    Public ReadOnly P As Process

    Shared Sub New()
        DbFixture.CreaDb(Dir)
    End Sub

    Public Sub New(Optional ByVal bConArgomenti As Boolean = True, Optional ByVal nPadre As Integer = 0)
        Dim psi As New ProcessStartInfo("mono", "SBS.exe" & If(bConArgomenti, " SBS_PID:" & If(nPadre = 0, Process.GetCurrentProcess.Id, nPadre) &
            " SOCK_IP:127.0.0.1 SOCK_PORT:8085 VISSTUDIO:0 WEBDIR:" & Dir, ""))
        psi.WorkingDirectory = Dir
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        psi.StandardOutputEncoding = New UTF8Encoding(False)
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        P = Process.Start(psi)
    End Sub

    ''' <summary>Writes raw text on SBS's input, as UTF-8.</summary>
    Public Sub Scrivi(ByVal strTesto As String)
        Dim b As Byte() = Encoding.UTF8.GetBytes(strTesto)
        P.StandardInput.BaseStream.Write(b, 0, b.Length)
        P.StandardInput.BaseStream.Flush()
    End Sub

    ''' <summary>Reads one framed reply and returns its payload.</summary>
    Public Function Leggi() As String
        Dim sbLen As New StringBuilder
        Do
            Dim c As Integer = P.StandardOutput.Read()
            If c = -1 Then Throw New EndOfStreamException("SBS ended: " & sbLen.ToString)
            If ChrW(c) = "."c Then Exit Do
            sbLen.Append(ChrW(c))
        Loop
        Dim buf(CInt(sbLen.ToString) - 1) As Char
        Dim n As Integer = 0
        While n < buf.Length
            n += P.StandardOutput.Read(buf, n, buf.Length - n)
        End While
        Return New String(buf)
    End Function

    ''' <summary>Sends one framed request and returns the payload of the reply.</summary>
    Public Function Richiesta(ByVal strRichiesta As String) As String
        Scrivi(strRichiesta.Length & "." & strRichiesta)
        Return Leggi()
    End Function

    ''' <summary>A LOGIN as the client builds it: version, device, user, password, profile|db|company, session id.</summary>
    Public Shared Function Login(ByVal strDevice As String, ByVal strProfDbDitta As String, Optional ByVal strVersione As String = "2017.1") As String
        Return "0|LOGIN|" & strVersione & " " & strDevice & "|admin|admin|" & strProfDbDitta & "|SBC_IP:127.0.0.1|7"
    End Function

    Public Function Termina(Optional ByVal nSecondi As Integer = 60) As Integer
        If Not P.WaitForExit(nSecondi * 1000) Then P.Kill() : Return -1
        Return P.ExitCode
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not P.HasExited Then P.Kill()
        P.Dispose()
    End Sub
End Class
