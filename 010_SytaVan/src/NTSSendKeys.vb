' Sends keystrokes through Windows Forms SendKeys, which targets whichever window has focus, so
' neither method uses its hWnd parameter. CLN__STD.IsBis() gates every send.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System


Public Class NTSSendKeys
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByRef lParam As IntPtr) As IntPtr
    Private Declare Auto Function PostMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByRef lParam As IntPtr) As IntPtr

    Private Declare Auto Function SendMessageKeyUpDown Lib "user32" Alias "SendMessage" _
      (ByVal hwnd As IntPtr, _
       ByVal wMsg As Integer, _
       ByVal wParam As Integer, _
       ByVal lParam As IntPtr) As IntPtr

    Public Shared Sub Send(ByVal hWnd As Integer, ByVal strTesto As String)
        ' When IsBis() is true nothing is sent, and any exception from SendKeys is swallowed.
        If CLN__STD.IsBis() Then Exit Sub
        Try
            [SendKeys].Send(strTesto)
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub SendWait(ByVal hWnd As Integer, ByVal strTesto As String)
        ' The blocking SendWait runs only when IsBis() is false. Otherwise Send is called, which
        ' checks IsBis() again and sends nothing if it still returns true.
        If Not (CLN__STD.IsBis()) Then
            [SendKeys].SendWait(strTesto)
        Else
            Send(hWnd, strTesto)
        End If
    End Sub
End Class
