Imports System.IO

''' <summary>
''' Classes in the Form1 collection share one ShownForm1 and run one at a time, so Dispose must
''' reset what each test changes.
''' </summary>
<Collection("Form1")>
Public Class BacklightTests
  Implements IDisposable

  Private Const WM_POWERBROADCAST As Integer = &H218
  Private Const WM_DEVICECHANGE As Integer = &H219
  Private ReadOnly Form1 As Form1 = ShownForm1.Form1

  <Fact>
  Public Sub BacklightSliderSetsEveryDisplayAndTheTrayText()
    Dim folder As String = ShownForm1.UseTwoDisplays()
    Form1.TrackBarB.Value = 40
    ' 40 is written to both files, so the slider reaches every display WMI lists, not only the
    ' first.
    Assert.Equal("40,40", ShownForm1.Levels(folder))
    Assert.Equal("Gamma: 100%    Backlight: 40%", Form1.trayIcon.Text)
  End Sub

  <Fact>
  Public Sub QuickToggleGoesBelow70To80AndElseTo50()
    Dim folder As String = ShownForm1.UseTwoDisplays()
    ' Dispose hides the form, and PerformClick does nothing while a button cannot be selected, so
    ' the form is shown first.
    Form1.Show()
    ' At 75 the dim button shows, and it dims.
    Form1.TrackBarB.Value = 75
    Form1.ButtonB_On.PerformClick()
    Assert.Equal(50, Form1.TrackBarB.Value)
    Assert.Equal("50,50", ShownForm1.Levels(folder))
    Assert.True(Form1.ButtonB_Off.Visible)
    Form1.TrackBarB.Value = 65
    ' From 65, which is below 70, the toggle brightens to 80 rather than dimming to 50.
    Form1.ButtonB_Off.PerformClick()
    Assert.Equal("80,80", ShownForm1.Levels(folder))
  End Sub

  <Fact>
  Public Sub SliderFollowsALevelChangedElsewhere()
    Dim folder As String = ShownForm1.UseTwoDisplays()
    ' Get sorts the files ordinally, so DISPLAY1 is the first instance; changing only it moves the
    ' polled slider.
    File.WriteAllText(Path.Combine(folder, "DISPLAY1"), "55")
    Brightness_CheckWMIbrightness()
    Assert.Equal(55, Form1.TrackBarB.Value)
  End Sub

  <Fact>
  Public Sub ReprobeCountsTheDisplaysWithABacklight()
    Dim folder As String = ShownForm1.UseTwoDisplays()
    File.WriteAllText(Path.Combine(folder, "DISPLAY2"), "33")
    Brightness_WndProc(Message.Create(Form1.Handle, WM_DEVICECHANGE, IntPtr.Zero, IntPtr.Zero))
    Assert.Equal(2, Brightness_WMInumScreens)
    Assert.True(Brightness_MethodAvailable_WMI And Form1.Panel1.Enabled)
    Assert.Equal(33.0, WMI_Display_GetBrightnessPct("DISPLAY2"))
    ' No file is named DISPLAY9, so no InstanceName matches and the loop falls through to -1.
    Assert.Equal(-1.0, WMI_Display_GetBrightnessPct("DISPLAY9"))
    ' The 'never read' default is no level.
    Assert.False(WMI_Display_SetBrightnessPct(-1.0))

    ' An empty subfolder gives Get no files: the reprobe counts zero, and Set has nothing to
    ' invoke, so it returns False.
    Environment.SetEnvironmentVariable("WMI_BACKLIGHT_DIR", Directory.CreateDirectory(Path.Combine(folder, "none")).FullName)
    Brightness_WndProc(Message.Create(Form1.Handle, WM_POWERBROADCAST, IntPtr.Zero, IntPtr.Zero))
    Assert.Equal(0, Brightness_WMInumScreens)
    Assert.False(Brightness_MethodAvailable_WMI Or Form1.Panel1.Enabled)
    Assert.Equal(-1.0, WMI_Display_GetBrightnessPct(""))
    Assert.False(WMI_Display_SetBrightnessPct(50.0))
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Environment.SetEnvironmentVariable("WMI_BACKLIGHT_DIR", Nothing)
    Brightness_InitVariables()
    Form1.Hide()
  End Sub
End Class
