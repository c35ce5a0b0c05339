Imports System
Imports System.Management

''' <summary>
''' Laptop backlight access through the WMI classes WmiMonitorBrightness and
''' WmiMonitorBrightnessMethods in the root\WMI namespace.
''' </summary>
Module modWMI

  Private Const WMI_NAMESPACE As String = "root\WMI"

  ''' <summary>
  ''' numScreens gets the number of displays whose backlight WMI offers. The result is True when
  ''' that covers every screen. Any WMI failure gives 0 and False.
  ''' </summary>
  Public Function WMI_Display_IsBrightnessAvailableForAllScreens(ByRef numScreens As Integer) As Boolean
    Try
      Dim searcher As New ManagementObjectSearcher(WMI_NAMESPACE, "SELECT * FROM WmiMonitorBrightness")
      numScreens = searcher.Get().Count
    Catch ex As Exception
      numScreens = 0
      Return False
    End Try
    Return numScreens >= Screen.AllScreens.Length
  End Function

  ''' <summary>
  ''' Returns CurrentBrightness of the first display, or of the one whose InstanceName is
  ''' screenDeviceName when that is not empty. -1 means no display answered.
  ''' </summary>
  Public Function WMI_Display_GetBrightnessPct(screenDeviceName As String) As Double
    Try
      Dim searcher As New ManagementObjectSearcher(WMI_NAMESPACE, "SELECT * FROM WmiMonitorBrightness")
      For Each mObj As ManagementObject In searcher.Get()
        If screenDeviceName = "" OrElse CStr(mObj("InstanceName")) = screenDeviceName Then
          Return CDbl(mObj("CurrentBrightness"))
        End If
      Next
    Catch ex As Exception
    End Try
    Return -1.0
  End Function

  ''' <summary>
  ''' Sets the backlight of every display that offers it. The level must fit a Byte, so the -1
  ''' 'never read' default fails. Returns True when at least one display was set.
  ''' </summary>
  Public Function WMI_Display_SetBrightnessPct(brightnessPct As Double) As Boolean
    Dim numSet As Integer = 0
    Try
      Dim searcher As New ManagementObjectSearcher(WMI_NAMESPACE, "SELECT * FROM WmiMonitorBrightnessMethods")
      For Each mObj As ManagementObject In searcher.Get()
        ' The arguments are Timeout (in seconds) and Brightness (a percentage, as a Byte).
        mObj.InvokeMethod("WmiSetBrightness", New Object() {CUInt(1), CByte(brightnessPct)})
        numSet += 1
      Next
    Catch ex As Exception
      Return False
    End Try
    Return numSet > 0
  End Function

End Module
