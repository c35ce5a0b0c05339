''' <summary>
''' A tray popup that adjusts screen gamma and backlight through two trackbars and otherwise stays
''' hidden. A left click on the tray icon, or the Open menu item, places the form near the cursor
''' and shows it. Deactivation or Escape hides it again. Each trackbar change goes to a
''' Brightness_SetSpecific_* call, then updates the tray tooltip and the On/Off button pair.
''' Brightness_IsBusy keeps those handlers from re-entering. Closing only succeeds after the Exit
''' menu sets mnuCloseClicked.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Shared by both ValueChanged handlers: while one is applying a value, any ValueChanged raised
    ''' meanwhile returns at once instead of applying a value again.
    ''' </summary>
    Private Brightness_IsBusy As Boolean = False

#Region "Window Messages"

    'Invisible window to capture messages
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Brightness_WndProc sees every message first; only when it returns False does the form's
        ' default handling run.
        If Not Brightness_WndProc(m) Then
            MyBase.WndProc(m)
        End If
    End Sub
#End Region

#Region "Events"

    Private Sub trayIcon_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trayIcon.MouseDoubleClick
        'unused event
    End Sub

    Private Sub trayIcon_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trayIcon.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Brightness_ShownNotActivated = True
            Dim MyPoint As Point = Cursor.Position
            ' Places the form's bottom edge 20 pixels above the cursor, centred on it; for
            ' example, cursor (1000, 1050) with a 300x200 form gives location (850, 830).
            MyPoint.Y = MyPoint.Y - Me.Height - 20
            MyPoint.X = MyPoint.X - (Me.Width \ 2)
            Me.Location = MyPoint
            Me.Show()
            Me.BringToFront()
            Me.Activate()
        End If
    End Sub

    '------------------------------------------------

    Private Sub Form1_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Hides, rather than closes, as soon as focus goes elsewhere, so the popup acts like a
        ' tray flyout.
        Me.Hide()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any close not started from the Exit menu is refused so the app stays in the tray.
        ' Otherwise brightness is reset and the icon removed before End, since End skips disposal
        ' and would leave the icon behind.
        If Not mnuCloseClicked Then
            e.Cancel = True
            Exit Sub
        End If
        Brightness_Reset()
        trayIcon.Visible = False
        End
    End Sub

    Private Sub Form1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' KeyPreview lets the form see the key before the focused control does.
        If e.KeyChar = ChrW(Keys.Escape) Then
            Me.Hide()
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub Form1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus

    End Sub

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Hides the form right after its first showing, so startup leaves only the tray icon.
        Me.Visible = False

        ' Must run before the next line reads Brightness_CurrTruePctG. Moving the trackbar to a
        ' different value raises ValueChanged, which applies it and sets the tooltip and buttons.
        Brightness_InitVariables()

        'Move gamma trackbar to current value
        TrackBarG.Value = CInt(Brightness_CurrTruePctG)

        Me.Activate()
    End Sub

    Private Sub tmrCheckWMI_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrCheckWMI.Tick
        ' Each tick re-polls the backlight through WMI.
        Brightness_CheckWMIbrightness()
    End Sub

    Private Sub TrackBarG_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarG.Scroll
    End Sub

    Private Sub TrackBarG_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarG.ValueChanged
        If Brightness_IsBusy = True Then Exit Sub

        Brightness_IsBusy = True
        ' The tooltip changes only if the gamma call succeeds; for example, "Gamma: 80%
        ' Backlight: 60%", with N/A when no WMI-controlled screen exists.
        If Brightness_SetSpecific_GAMMA(TrackBarG.Value) Then
            If Brightness_WMInumScreens > 0 Then
                trayIcon.Text = "Gamma: " & TrackBarG.Value & "%    Backlight: " & TrackBarB.Value & "%"
            Else
                trayIcon.Text = "Gamma: " & TrackBarG.Value & "%    Backlight: N/A"
            End If
        End If


        ' A value of 69 shows the Off button; 70 or more shows On.
        If TrackBarG.Value < 70 Then
            ButtonG_On.Visible = False
            ButtonG_Off.Visible = True
        Else
            ButtonG_On.Visible = True
            ButtonG_Off.Visible = False
        End If
        Brightness_IsBusy = False
    End Sub

#End Region

    Private Sub ContextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

    End Sub


    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Set first so that a FormClosing raised during shutdown is not cancelled.
        mnuCloseClicked = True
        Brightness_Reset()
        ' The device context taken at start is given back, or the Graphics finalizer fails at End.
        Brightness_InvisFormGfx.ReleaseHdc(Brightness_InvisFormDC)

        trayIcon.Visible = False

        End
    End Sub

    Private Sub ButtonG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonG_On.Click, ButtonG_Off.Click
        ' Toggles gamma between 100 and 50, so 60 becomes 100 and 85 becomes 50. The assignment
        ' raises ValueChanged, which applies the value.
        If TrackBarG.Value < 70 Then
            TrackBarG.Value = 100
            ButtonG_On.Visible = True
            ButtonG_Off.Visible = False
        Else
            TrackBarG.Value = 50
            ButtonG_On.Visible = False
            ButtonG_Off.Visible = True
        End If
    End Sub

    Private Sub ButtonB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonB_Off.Click, ButtonB_On.Click
        ' The switch point matches the buttons' (70). For example, 65 becomes 80 and 75 becomes 50.
        If TrackBarB.Value < 70 Then
            TrackBarB.Value = 80
            ButtonB_On.Visible = True
            ButtonB_Off.Visible = False
        Else
            TrackBarB.Value = 50
            ButtonB_On.Visible = False
            ButtonB_Off.Visible = True
        End If
    End Sub

    Private Sub OpenBrightnessControlToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenBrightnessControlToolStripMenuItem.Click
        ' Unlike the tray click, puts the form's bottom-left corner at the cursor, with no gap or
        ' centring.
        Brightness_ShownNotActivated = True
        Dim MyPoint As Point = Cursor.Position
        MyPoint.Y = MyPoint.Y - Me.Height
        Me.Location = MyPoint
        Me.Show()
        Me.BringToFront()
        Me.Activate()
    End Sub

    Private Sub ButtonInfoG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonInfoG.Click

        Dim InfoMessage As String = "TrayBrightness - Written by John Doe - www.sample-author.example" & vbCrLf & vbCrLf

        InfoMessage &= "Gamma Control Detected:  "
        If Brightness_MethodAvailable_Gamma = True Then
            InfoMessage &= "YES"
        Else
            InfoMessage &= "NO"
        End If
        InfoMessage &= vbCrLf & vbCrLf

        InfoMessage &= "Backlight Control Detected:  "
        If Brightness_MethodAvailable_WMI = True Then
            ' Reports partial support when WMI controls fewer screens than are attached; for
            ' example, 1 out of 2 displays.
            If Brightness_WMInumScreens < Screen.AllScreens.Count Then
                InfoMessage &= "Partial (" & Brightness_WMInumScreens & " out of " & Screen.AllScreens.Count & " displays)"
            Else
                InfoMessage &= "YES"
            End If
        Else
            InfoMessage &= "NO"
        End If
        InfoMessage &= vbCrLf & vbCrLf

        MsgBox(InfoMessage, MsgBoxStyle.Information, "TrayBrightness")


    End Sub

    Private Sub TrackBarB_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarB.Scroll

    End Sub

    Private Sub TrackBarB_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarB.ValueChanged
        If Brightness_IsBusy = True Then Exit Sub

        Brightness_IsBusy = True
        ' Mirrors the gamma handler, but sends the value through WMI to the backlight.
        If Brightness_SetSpecific_WMI(TrackBarB.Value) Then
            If Brightness_WMInumScreens > 0 Then
                trayIcon.Text = "Gamma: " & TrackBarG.Value & "%    Backlight: " & TrackBarB.Value & "%"
            Else
                trayIcon.Text = "Gamma: " & TrackBarG.Value & "%    Backlight: N/A"
            End If
        End If


        If TrackBarB.Value < 70 Then
            ButtonB_On.Visible = False
            ButtonB_Off.Visible = True
        Else
            ButtonB_On.Visible = True
            ButtonB_Off.Visible = False
        End If
        Brightness_IsBusy = False
    End Sub

    Private Sub ButtonInfoB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonInfoB.Click
        Try
            ' Opens the Windows Power Options control panel; any failure to launch is swallowed.
            System.Diagnostics.Process.Start("powercfg.cpl")
        Catch ex As Exception

        End Try
    End Sub
End Class
