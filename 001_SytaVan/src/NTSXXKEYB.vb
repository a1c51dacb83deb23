' An on-screen QWERTY touch keyboard drawn as a picture. Click positions on the picture are mapped
' to key strings, which NTSSendKeys sends to this control's handle. NTSSetparam must run before
' any click, because it sets oApp, and every image load and error report reads oApp. Clicks on the
' main picture are scaled to a 993x282 reference grid. Special zones (collapse, move data area,
' caps, shift, ctrl, alt) are checked first; anything else goes through TrovaTasto and gets
' modifier prefixes. Collapsing leaves a narrow strip (pcBack, pcWin) with its own fixed pixel
' zones, one of which expands the keyboard again.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Public Class NTSXXKEYB
  Inherits NTSUserControl

  ''' <summary>
  ''' Caps stays on across keystrokes until its key is clicked again; turning shift on clears it.
  ''' </summary>
  Dim bCaps As Boolean = False
  ''' <summary>
  ''' Shift, ctrl and alt are one-shot: pcImage_MouseClick clears all three after the next click
  ''' that reaches key lookup.
  ''' </summary>
  Dim bShift As Boolean = False
  Dim bCtrl As Boolean = False
  Dim bAlt As Boolean = False

  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
  End Sub

  ''' <summary>
  ''' Loads every keyboard picture from the child image directory and hides the modifier overlays
  ''' and the collapsed strip, so the control starts expanded with no modifier shown.
  ''' </summary>
  Public Sub NTSSetparam(ByRef Menu As CLE__MENU)
    oMenu = Menu
    oApp = Menu.App
    Me.pcImage.Image = Image.FromFile(oApp.ChildImageDir & "\qwerty.jpg")
    Me.pcAlt.Image = Image.FromFile(oApp.ChildImageDir & "\qwerty_alt.jpg")
    Me.pcCtrl.Image = Image.FromFile(oApp.ChildImageDir & "\qwerty_ctrl.jpg")
    ' FRIENDLY chooses a different collapsed-strip picture; AbbassaTastiera repeats the same
    ' choice for non-modal forms.
    If CLN__STD.FRIENDLY = True Then
      Me.pcBack.Image = Image.FromFile(oApp.ChildImageDir & "\qwerty_back_f.jpg")
    Else
      Me.pcBack.Image = Image.FromFile(oApp.ChildImageDir & "\qwerty_back.jpg")
    End If
    Me.pcWin.Image = Image.FromFile(oApp.ChildImageDir & "\qwerty_win.jpg")

    Me.pcAlt.Visible = False
    Me.pcCtrl.Visible = False
    Me.pcBack.Visible = False
    Me.pcWin.Visible = False

  End Sub

  ''' <summary>
  ''' pcAlt only shows while alt is armed and lies over the main picture, so clicking it disarms alt
  ''' without sending a key.
  ''' </summary>
  Private Sub pcAlt_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pcAlt.MouseClick
    bAlt = False
    Me.pcAlt.Visible = False
  End Sub

  Private Sub pcCtrl_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pcCtrl.MouseClick
    bCtrl = False
    Me.pcCtrl.Visible = False
  End Sub

  Private Sub pcBack_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pcBack.MouseClick

    ' Raw pixel zones on the collapsed strip, not scaled: up to 35 comma, 36-71 left, 72-105
    ' right, 106-144 the form's menu, anything wider expands the keyboard.
    If e.X <= 35 Then
      NTSSendKeys.Send(Me.Handle, ",")
    ElseIf e.X > 35 And e.X <= 71 Then
      NTSSendKeys.Send(Me.Handle, "{LEFT}")
    ElseIf e.X > 71 And e.X <= 105 Then
      NTSSendKeys.Send(Me.Handle, "{RIGHT}")
    ElseIf e.X > 105 And e.X < 145 Then
      ' Needs the hosting form to be a FRM__CHIL; the cast fails on any other form.
      CType(Me.FindForm(), FRM__CHIL).oMenu.ShowMenu()
    Else
      AlzaTastiera()
    End If

    ' The click beep is skipped in remote desktop sessions.
    If SystemInformation.TerminalServerSession = False Then
      Console.Beep(1000, 100)
    End If

  End Sub

  Private Sub pcWin_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pcWin.MouseClick
    CLN__STD.ShowWindowsTaskBar()

    If SystemInformation.TerminalServerSession = False Then
      Console.Beep(1000, 100)
    End If

  End Sub

  ''' <summary>
  ''' Translates a click on the full keyboard into either a layout action or a SendKeys string, then
  ''' resets one-shot modifiers.
  ''' </summary>
  Private Sub pcImage_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pcImage.MouseClick
    Dim ctlFocus As Control = Nothing
    Dim X As Integer = e.X
    Dim Y As Integer = e.Y
    Dim Tasto As String = ""

    Try
      ctlFocus = CType(Me.FindForm(), FRM__CHIL).NTSFindControlFocused(Me.FindForm())

      ' The X scale assumes a 784-pixel-wide picture, while Y uses the real height. For example,
      ' e.X=392 gives 993*0.5=496.5, and Integer conversion rounds that to 496. With height 141
      ' and e.Y=70, 282*0.496 gives 140, which falls in the third row band (111-167).
      X = CType(993 * (X / 784), Integer)
      Y = CType(282 * (Y / Me.pcImage.Height), Integer)

      ' The bottom-right corner collapses the keyboard; this check runs before the arrow zones to
      ' its left.
      If X > 935 And X < 990 And Y > 225 Then
        AbbassaTastiera()
        If SystemInformation.TerminalServerSession = False Then
          Console.Beep(1000, 100)
        End If
        Return

      ElseIf X >= 874 And X < 935 And Y > 225 Then

        ' While frmAuto is hidden, this key moves pnTouch up instead of sending an arrow key.
        If CType(Me.FindForm(), FRM__CHIL).frmAuto.Visible = False Then
          'sposto il datarea
          If Me.Parent.Parent.Controls("pnTouch").Top = Me.Parent.Parent.Controls("pnTouch").Tag Then Me.Parent.Parent.Controls("pnTouch").Top -= 180

          Dim Ctlx As Control
          ' The DevExpress bar dock controls are brought to the front so toolbars stay above the
          ' moved panel.
          For Each Ctlx In Me.Parent.Parent.Controls
            If Ctlx.GetType.ToString.IndexOf("DevExpress.XtraBars.BarDockControl") > -1 Then
              Ctlx.BringToFront()
            End If
          Next
        Else
          NTSSendKeys.Send(Me.Handle, "{UP}")
        End If

        If SystemInformation.TerminalServerSession = False Then
          Console.Beep(1000, 100)
        End If
        Return

      ElseIf X > 812 And X < 874 And Y > 225 Then

        If CType(Me.FindForm(), FRM__CHIL).frmAuto.Visible = False Then
          'sposto il datarea
          If Me.Parent.Parent.Controls("pnTouch").Top <> Me.Parent.Parent.Controls("pnTouch").Tag Then Me.Parent.Parent.Controls("pnTouch").Top = Me.Parent.Parent.Controls("pnTouch").Tag

          Dim Ctlx As Control
          For Each Ctlx In Me.Parent.Parent.Controls
            If Ctlx.GetType.ToString.IndexOf("DevExpress.XtraBars.BarDockControl") > -1 Then
              Ctlx.BringToFront()
            End If
          Next
        Else
          NTSSendKeys.Send(Me.Handle, "{DOWN}")
        End If

        If SystemInformation.TerminalServerSession = False Then
          Console.Beep(1000, 100)
        End If
        Return
        '**************************************
        '      CAPS SHIFT E TOGGLE SHIFT
        '**************************************
      ElseIf X < 137 And (Y >= 111 And Y < 168) Then
        bShift = False       'annullo lo shift
        bCaps = Not bCaps    'e lo swiches caps
        If bCaps Then
          CaricaImmagine("\qwerty_C.jpg")
        Else
          CaricaImmagine("\qwerty.jpg")
        End If
        Return
      ElseIf (X < 114 And (Y >= 168 And Y < 225)) Or (X >= 856 And X < 990 And (Y >= 168 And Y < 225)) Then
        bCaps = False         'annullo il caps
        bShift = Not bShift   'e lo toggle shift
        If bShift Then
          CaricaImmagine("\qwerty_S.jpg")
        Else
          CaricaImmagine("\qwerty.jpg")
        End If
        Return
      ElseIf X < 91 And Y > 225 Then
        bCtrl = Not bCtrl
        Me.pcCtrl.Visible = bCtrl
        Return
      ElseIf X >= 158 And X < 227 And Y > 225 Then
        bAlt = Not bAlt
        Me.pcAlt.Visible = bAlt
        Return
      End If


      ' SendKeys prefixes are applied in order shift, alt, ctrl. For example, shift plus ctrl on
      ' "a": TrovaTasto already returns "A", which becomes "+A" and then "^+A". Enter is never
      ' shift-prefixed.
      Tasto = TrovaTasto(X, Y)
      If Not Tasto Is Nothing Then
        If bShift And Not Tasto = "{ENTER}" Then Tasto = "+" & Tasto
        If bAlt Then Tasto = "%" & Tasto
        If bCtrl Then Tasto = "^" & Tasto
        Try
          ' These symbols are already the shifted character of their key, so the extra shift
          ' prefix is removed. This only matches when alt and ctrl are off.
          If Tasto = "+{^}" Then Tasto = "{^}"
          If Tasto = "+€" Then Tasto = "€"
          If Tasto = "+#" Then Tasto = "#"
          NTSSendKeys.Send(Me.Handle, Tasto)

          If SystemInformation.TerminalServerSession = False Then
            Console.Beep(1000, 100)
          End If

        Catch
        End Try
      End If

      ' The reset also happens when TrovaTasto found no key, so a click on empty space disarms the
      ' modifiers as well.
      If bShift Or bAlt Or bCtrl Then
        bShift = False
        bAlt = False
        bCtrl = False
        If bCaps Then
          CaricaImmagine("\qwerty_C.jpg")
        Else
          CaricaImmagine("\qwerty.jpg")
        End If
        Me.pcAlt.Visible = False
        Me.pcCtrl.Visible = False
      End If

    Catch ex As Exception
      ' The pending key string is passed along so the error report shows which key was being
      ' handled.
      CLN__STD.GestError(ex, Me, Tasto, oApp.InfoError, oApp.ErrorLogFile, True)
    End Try
  End Sub

  ''' <summary>
  ''' Image.FromFile keeps its file open until the image is disposed. The old picture is released
  ''' only after the new one is assigned, so the box never points at a disposed image.
  ''' </summary>
  Private Sub CaricaImmagine(ByVal strFile As String)
    Dim imgOld As Image = Me.pcImage.Image
    Me.pcImage.Image = Image.FromFile(oApp.ChildImageDir & strFile)
    If Not imgOld Is Nothing Then imgOld.Dispose()
  End Sub

  ''' <summary>
  ''' Shrinks the host panel to a 42-pixel strip and shows the collapsed-strip pictures. Modal forms
  ''' get their own strip picture.
  ''' </summary>
  Sub AbbassaTastiera()
    Me.Parent.Height = 42
    If Me.FindForm.Modal Then
      Me.pcBack.Image = Image.FromFile(oApp.ChildImageDir & "\qwerty_back_modal.jpg")
    Else
      If CLN__STD.FRIENDLY Then
        Me.pcBack.Image = Image.FromFile(oApp.ChildImageDir & "\qwerty_back_f.jpg")
      Else
        Me.pcBack.Image = Image.FromFile(oApp.ChildImageDir & "\qwerty_back.jpg")
      End If
    End If

    Me.pcBack.Visible = True
    Me.pcWin.Visible = True

    'sposto il datarea
    If Me.Parent.Parent.Controls("pnTouch").Top <> Me.Parent.Parent.Controls("pnTouch").Tag Then Me.Parent.Parent.Controls("pnTouch").Top = Me.Parent.Parent.Controls("pnTouch").Tag
  End Sub

  ''' <summary>
  ''' Hides the collapsed strip and restores the host panel to this control's full height.
  ''' </summary>
  Sub AlzaTastiera()
    Me.pcBack.Visible = False
    Me.pcWin.Visible = False
    Me.Parent.Height = Me.Height
  End Sub

#Region " TROVA TASTO PREMUTO "

  ''' <summary>
  ''' Expects coordinates already scaled to the 993x282 grid. Rows are y bands: below 55, 55-110,
  ''' 111-167, 168-224, and 225 up. Keys are about 67 units wide. Returns SendKeys syntax, with
  ''' braces around characters SendKeys treats as special. Letters follow shift or caps, while most
  ''' symbols follow shift only. Returns Nothing where no key matches.
  ''' </summary>
  Private Function TrovaTasto(ByVal x As Single, ByVal y As Single) As String
    If (y < 55) Then 'PRIMA RIGA
      If x < 70 Then
        If bShift Then Return "|" Else Return "\"
      ElseIf x < 137 Then
        If bShift Then Return "!" Else Return "1"
      ElseIf x < 204 Then
        If bShift Then Return """" Else Return "2"
      ElseIf x < 271 Then
        If bShift Then Return "£" Else Return "3"
      ElseIf x < 339 Then
        If bShift Then Return "$" Else Return "4"
      ElseIf x < 407 Then
        If bShift Then Return "{%}" Else Return "5"
      ElseIf x < 474 Then
        If bShift Then Return "&" Else Return "6"
      ElseIf x < 542 Then
        If bShift Then Return "/" Else Return "7"
      ElseIf x < 609 Then
        If bShift Then Return "{(}" Else Return "8"
      ElseIf x < 678 Then
        If bShift Then Return "{)}" Else Return "9"
      ElseIf x < 745 Then
        If bShift Then Return "=" Else Return "0"
      ElseIf x < 812 Then
        If bShift Then Return "?" Else Return "'"
      ElseIf x < 880 Then
        If bShift Then Return "{^}" Else Return "ì"
      ElseIf x < 990 Then
        Return "{BACKSPACE}"

      ElseIf x > 1001 Then
        If x < 1065 Then
          Return "{DELETE}"
        ElseIf x < 1134 Then
          Return "/"
        ElseIf x < 1202 Then
          Return "*"
        ElseIf x < 1265 Then
          Return "-"
        End If
      End If

    ElseIf (y >= 55 And y < 111) Then
      If x < 114 Then                '2° RIGA
        Return "{TAB}"
      ElseIf x < 181 Then
        If bShift Or bCaps Then Return "Q" Else Return "q"
      ElseIf x < 248 Then
        If bShift Or bCaps Then Return "W" Else Return "w"
      ElseIf x < 317 Then
        If bShift Or bCaps Then Return "E" Else Return "e"
      ElseIf x < 384 Then
        If bShift Or bCaps Then Return "R" Else Return "r"
      ElseIf x < 452 Then
        If bShift Or bCaps Then Return "T" Else Return "t"
      ElseIf x < 519 Then
        If bShift Or bCaps Then Return "Y" Else Return "y"
      ElseIf x < 586 Then
        If bShift Or bCaps Then Return "U" Else Return "u"
      ElseIf x < 655 Then
        If bShift Or bCaps Then Return "I" Else Return "i"
      ElseIf x < 722 Then
        If bShift Or bCaps Then Return "O" Else Return "o"
      ElseIf x < 790 Then
        If bShift Or bCaps Then Return "P" Else Return "p"
      ElseIf x < 856 Then
        If bShift Then Return "é" Else Return "è"
      ElseIf x < 925 Then
        If bShift Then Return "*" Else Return "{+}"
      ElseIf x < 990 Then
        If bShift Then Return "§" Else Return "ù"

      ElseIf x > 1001 Then
        If x < 1065 Then
          Return "7"
        ElseIf x < 1134 Then
          Return "8"
        ElseIf x < 1202 Then
          Return "9"
        ElseIf x < 1265 Then
          Return "{+}"
        End If
      End If

    ElseIf (y >= 111 And y < 168) Then   '3° RIGA
      ' x below 137 is the caps zone, already handled by the caller.
      If x >= 137 Then
        If x < 204 Then
          If bShift Or bCaps Then Return "A" Else Return "a"
        ElseIf x < 271 Then
          If bShift Or bCaps Then Return "S" Else Return "s"
        ElseIf x < 339 Then
          If bShift Or bCaps Then Return "D" Else Return "d"
        ElseIf x < 407 Then
          If bShift Or bCaps Then Return "F" Else Return "f"
        ElseIf x < 474 Then
          If bShift Or bCaps Then Return "G" Else Return "g"
        ElseIf x < 542 Then
          If bShift Or bCaps Then Return "H" Else Return "h"
        ElseIf x < 609 Then
          If bShift Or bCaps Then Return "J" Else Return "j"
        ElseIf x < 678 Then
          If bShift Or bCaps Then Return "K" Else Return "k"
        ElseIf x < 745 Then
          If bShift Or bCaps Then Return "L" Else Return "l"
        ElseIf x < 812 Then
          If bShift Then Return "ç" Else Return "ò"
        ElseIf x < 880 Then
          If bShift Then Return "°" Else Return "à"
        ElseIf x < 990 Then
          Return "{ENTER}"
        ElseIf x > 1001 Then
          If x < 1065 Then
            Return "4"
          ElseIf x < 1134 Then
            Return "5"
          ElseIf x < 1202 Then
            Return "6"
          ElseIf x < 1265 Then
            Return "{+}"
          End If
        End If
      End If

    ElseIf (y >= 168 And y < 225) Then   '4° RIGA
      ' x below 114, and 856 to 1001, are the shift zones handled by the caller, so nothing in
      ' this row returns a key there.
      If x >= 114 Then
        If x < 181 Then
          If bShift Then Return ">" Else Return "<"
        ElseIf x < 248 Then
          If bShift Or bCaps Then Return "Z" Else Return "z"
        ElseIf x < 317 Then
          If bShift Or bCaps Then Return "X" Else Return "x"
        ElseIf x < 384 Then
          If bShift Or bCaps Then Return "C" Else Return "c"
        ElseIf x < 452 Then
          If bShift Or bCaps Then Return "V" Else Return "v"
        ElseIf x < 519 Then
          If bShift Or bCaps Then Return "B" Else Return "b"
        ElseIf x < 586 Then
          If bShift Or bCaps Then Return "N" Else Return "n"
        ElseIf x < 655 Then
          If bShift Or bCaps Then Return "M" Else Return "m"
        ElseIf x < 722 Then
          If bShift Or bCaps Then Return ";" Else Return ","
        ElseIf x < 790 Then
          If bShift Or bCaps Then Return ":" Else Return "."
        ElseIf x < 856 Then
          If bShift Or bCaps Then Return "_" Else Return "-"
        ElseIf x > 1001 Then
          If x < 1065 Then
            Return "1"
          ElseIf x < 1134 Then
            Return "2"
          ElseIf x < 1202 Then
            Return "3"
          ElseIf x < 1265 Then
            Return "{ENTER}"
          End If
        End If
      End If

    Else
      ' Bottom row. x up to 91 is ctrl and 158-226 is alt, both handled by the caller. The wide
      ' 158-608 range therefore only yields a space for x from 227 on.
      If x > 91 Then
        If x < 158 Then
          If bShift Then Return "€" Else Return "{F5}"
        ElseIf x < 609 Then
          Return " "
        ElseIf x < 678 Then
          If bShift Then Return "{{}" Else Return "{[}"
        ElseIf x < 745 Then
          If bShift Then Return "{}}" Else Return "{]}"
        ElseIf x < 812 Then
          If bShift Then Return "#" Else Return "@"
        ElseIf x > 1001 Then
          ' Two adjacent zones both return "0", which makes the keypad zero a double-width key.
          If x < 1065 Then
            Return "0"
          ElseIf x < 1134 Then
            Return "0"
          ElseIf x < 1202 Then
            Return "."
          ElseIf x < 1265 Then
            Return "{ENTER}"
          End If
        End If
      End If

    End If

    Return Nothing
  End Function

#End Region


End Class
