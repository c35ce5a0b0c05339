''' <summary>
''' Checks the gamma ramp: slider positions map into gamma 25 to 50 through
''' Math_ScaleNumberByRanges, and the ramp written to Brightness_InvisFormDC is read back by
''' LastRampEntries. All tests share one Form1 with BacklightTests, so Dispose clears the backlight
''' folder, reinitialises state, returns the slider to 100 and hides the form.
''' </summary>
<Collection("Form1")>
Public Class GammaTests
  Implements IDisposable

  Private ReadOnly Form1 As Form1 = ShownForm1.Form1

  ''' <summary>
  ''' The one-element arrays are read at 1 and 255, so the call has to hand back full ramps; entry 1
  ''' is the per-step value and entry 255 the top.
  ''' </summary>
  Private Function LastRampEntries() As UShort()
    Dim red(0), green(0), blue(0) As UShort
    Assert.True(Display_GetGammaRamp_USHORT(Brightness_InvisFormDC, red, green, blue))
    Return New UShort() {red(1), red(255), green(255), blue(255)}
  End Function

  <Fact>
  Public Sub StartProbesGammaAndBacklightAndHidesThePopup()
    Assert.True(Brightness_MethodAvailable_Gamma)
    Assert.False(Brightness_MethodAvailable_WMI)
    Assert.False(Form1.Visible)
    Assert.Equal("Gamma: 100%    Backlight: N/A", Form1.trayIcon.Text)
  End Sub

  <Fact>
  Public Sub GammaSliderDimsTheRampAndTrayTextAndButtonsFollow()
    Form1.Show()
    Form1.TrackBarG.Value = 40
    ' Slider 40 is gamma 35: each entry is i * 179.
    Assert.Equal(New UShort() {179, 45645, 45645, 45645}, LastRampEntries())
    Assert.Equal("Gamma: 40%    Backlight: N/A", Form1.trayIcon.Text)
    Assert.True(Form1.ButtonG_Off.Visible)
    Assert.False(Form1.ButtonG_On.Visible)
    Assert.True(Brightness_IsDimmedG)
  End Sub

  <Fact>
  Public Sub QuickToggleGoesFrom100To50AndBack()
    Form1.Show()
    Form1.ButtonG_On.PerformClick()
    Assert.Equal(50, Form1.TrackBarG.Value)
    ' Slider 50 maps to gamma 37.5; the asserted steps fit gamma × 256 / 50 truncated, so 37.5
    ' gives 192, and 255 × 192 = 48960.
    Assert.Equal(New UShort() {192, 48960, 48960, 48960}, LastRampEntries())
    Form1.ButtonG_Off.PerformClick()
    Assert.Equal(100, Form1.TrackBarG.Value)
    Assert.True(Form1.ButtonG_On.Visible)
  End Sub

  <Fact>
  Public Sub ResetWritesTheNeutralRampAndPutsBackTheBacklightReadAtTheFirstInit()
    Dim folder As String = ShownForm1.UseTwoDisplays()
    Form1.TrackBarG.Value = 40
    Form1.TrackBarB.Value = 40
    Assert.True(Brightness_IsDimmedG And Brightness_IsDimmedB)
    ' Above 75%, the Short ramp is capped at the WORD maximum instead of overflowing.
    Assert.True(Display_SetGammaRampBrightness(Brightness_InvisFormDC, 100.0))
    ' 255 × 512 = 130560, well over 65535, so the top entries sit at the cap.
    Assert.Equal(New UShort() {512, 65535, 65535, 65535}, LastRampEntries())

    Brightness_Reset()

    ' The neutral ramp steps by 256, so its top is 255 × 256 = 65280, not 65535.
    Assert.Equal(New UShort() {256, 65280, 65280, 65280}, LastRampEntries())
    ' 70 is the level UseTwoDisplays wrote before Brightness_InitVariables and the first check,
    ' not the 40 set above.
    Assert.Equal("70,70", ShownForm1.Levels(folder))
    Assert.False(Brightness_IsDimmedG Or Brightness_IsDimmedB)
    ' After the reset to 70, full brightness is still sent.
    Form1.TrackBarB.Value = 100
    Assert.Equal("100,100", ShownForm1.Levels(folder))
  End Sub

  <Fact>
  Public Sub ScaleNumberByRanges_MapsReversesAndClamps()
    Assert.Equal(43.75, Math_ScaleNumberByRanges(75, 0, 100, 25, 50))
    Assert.Equal(35.0, Math_ScaleNumberByRanges(40, 0, 100, 25, 50))
    Assert.Equal(100.0, Math_ScaleNumberByRanges(50, 25, 50, 0, 100))
    ' A descending output range is mirrored.
    Assert.Equal(75.0, Math_ScaleNumberByRanges(25, 0, 100, 100, 0))
    ' Inputs outside the range pin to the ends.
    Assert.Equal(50.0, Math_ScaleNumberByRanges(120, 0, 100, 25, 50))
    Assert.Equal(25.0, Math_ScaleNumberByRanges(-10, 0, 100, 25, 50))
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Environment.SetEnvironmentVariable("WMI_BACKLIGHT_DIR", Nothing)
    Brightness_InitVariables()
    Form1.TrackBarG.Value = 100
    Form1.Hide()
  End Sub
End Class
