' Wraps Win32 display calls: reading and writing the gdi32 gamma ramp in signed and unsigned
' variants, building brightness ramps, posting monitor power commands, finding screens, reading a
' display's description and enabling DPI awareness. Every ramp goes to the API as one 768-entry
' buffer, with red in entries 0 to 255, green in 256 to 511 and blue in 512 to 767. The Get and
' Set functions split that buffer into three 256-entry arrays and join them back. The brightness
' builders first read the current ramp, which also sizes their arrays, then fill each channel with
' the same linear curve and write it back.
Imports System
Imports System.Management
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Module modDisplay

  Private Const WM_SYSCOMMAND As Int32 = &H112
  'http://msdn.microsoft.com/en-us/library/windows/desktop/ms646360(v=vs.85).aspx
  Private Const SC_MONITORPOWER As Int32 = &HF170

  Private Declare Function SetProcessDPIAware Lib "user32.dll" () As Boolean

  ''' <summary>
  ''' Primary defaults to 0 if no screen is marked primary. Secondary is the first non-primary
  ''' screen, or -1 when there is only one screen.
  ''' </summary>
  Public Sub Display_GetPrimaryAndSecondaryIndex(ByRef scrPrimaryIdx As Integer, ByRef scrSecondaryIdx As Integer)
    scrPrimaryIdx = 0
    scrSecondaryIdx = -1
    Dim tIdx As Integer
    For tIdx = 0 To Screen.AllScreens.Length - 1
      If Screen.AllScreens(tIdx).Primary Then
        scrPrimaryIdx = tIdx
      ElseIf scrSecondaryIdx = -1 Then
        scrSecondaryIdx = tIdx
      End If
    Next

  End Sub

  Public Function Display_SetProcessDPIaware() As Boolean
    Dim OsVer As Version = Environment.OSVersion.Version
    ' SetProcessDPIAware does not exist before major version 6, so older systems return False
    ' without calling it.
    If OsVer.Major < 6 Then Return False '    windows XP or lower
    Return SetProcessDPIAware()
  End Function

  Public Function Display_GetFriendlyName(screenDeviceName As String) As String
    Dim d As New DISPLAY_DEVICE()
    ' cb must hold the structure size before the call. With iDevNum 0 and a display device name,
    ' the call describes the first monitor on that display. Its return value is not checked, so
    ' the result is whatever DeviceString holds afterwards.
    d.cb = Marshal.SizeOf(d)
    EnumDisplayDevices(screenDeviceName, 0, d, 0)
    Return d.DeviceString
  End Function

  ''' <summary>
  ''' SC_MONITORPOWER takes 2 for off, 1 for low power and -1 for on. The message is posted, so
  ''' these return before the monitor changes.
  ''' </summary>
  Public Sub Display_SetMonitorState_Off(ctrlHandle As Int32)
    PostMessage(ctrlHandle, WM_SYSCOMMAND, SC_MONITORPOWER, 2)
  End Sub

  Public Sub Display_SetMonitorState_StandBy(ctrlHandle As Int32)
    PostMessage(ctrlHandle, WM_SYSCOMMAND, SC_MONITORPOWER, 1)
  End Sub

  Public Sub Display_SetMonitorState_On(ctrlHandle As Int32)
    PostMessage(ctrlHandle, WM_SYSCOMMAND, SC_MONITORPOWER, -1)
  End Sub

  ''' <summary>
  ''' The first element of the combined buffer is passed by reference, so the API receives the
  ''' address of all 768 contiguous entries. The Short and UShort pairs bind the same two exports;
  ''' only the element type differs.
  ''' </summary>
  Private Declare Function GetDeviceGammaRamp Lib "gdi32" (ByVal hDC As IntPtr, _
                                                       ByRef lpv As Short) As Integer
  Private Declare Function SetDeviceGammaRamp Lib "gdi32" (ByVal hDC As IntPtr, _
                                                       ByRef lpv As Short) As Integer

  Private Declare Function GetDeviceGammaRamp_USHORT Lib "gdi32" Alias "GetDeviceGammaRamp" (ByVal hDC As IntPtr, _
                                                       ByRef lpv As UShort) As Integer
  Private Declare Function SetDeviceGammaRamp_USHORT Lib "gdi32" Alias "SetDeviceGammaRamp" (ByVal hDC As IntPtr, _
                                                       ByRef lpv As UShort) As Integer

  Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Int32, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Integer

  Public Function Display_GetGammaRamp(hdc As IntPtr, ByRef rampRed() As Short, ByRef rampGreen() As Short, ByRef rampBlue() As Short) As Boolean

    ReDim rampRed(255)
    ReDim rampGreen(255)
    ReDim rampBlue(255)
    Dim tRampCombined(767) As Int16
    Dim i As Integer
    Dim Success As Boolean
    ' Only a result of 1 counts as success; on failure the three arrays are still resized to 256
    ' zero entries.
    Dim apiResult As Int32 = GetDeviceGammaRamp(hdc, tRampCombined(0))
    If apiResult = 1 Then
      For i = 0 To 255
        rampRed(i) = tRampCombined(i)
        rampGreen(i) = tRampCombined(i + 256)
        rampBlue(i) = tRampCombined(i + 512)
      Next
      Success = True
    Else
      Success = False
    End If
    Return Success

  End Function


  Public Function Display_GetGammaRamp_USHORT(hdc As IntPtr, ByRef rampRed() As UShort, ByRef rampGreen() As UShort, ByRef rampBlue() As UShort) As Boolean

    ReDim rampRed(255)
    ReDim rampGreen(255)
    ReDim rampBlue(255)
    Dim tRampCombined(767) As UInt16
    Dim i As Integer
    Dim Success As Boolean
    Dim apiResult As Int32 = GetDeviceGammaRamp_USHORT(hdc, tRampCombined(0))
    If apiResult = 1 Then
      For i = 0 To 255
        rampRed(i) = tRampCombined(i)
        rampGreen(i) = tRampCombined(i + 256)
        rampBlue(i) = tRampCombined(i + 512)
      Next
      Success = True
    Else
      Success = False
    End If
    Return Success

  End Function

  Public Function Display_SetGammaRamp(hDC As IntPtr, ByRef rampRed() As Short, ByRef rampGreen() As Short, ByRef rampBlue() As Short) As Boolean
    ' ReDim Preserve forces each channel to exactly 256 entries, padding shorter input with zeros
    ' and dropping extras, so the packing loop cannot run past an array.
    ReDim Preserve rampRed(255)
    ReDim Preserve rampGreen(255)
    ReDim Preserve rampBlue(255)

    Dim tRampCombined(767) As Int16
    Dim i As Integer
    Dim Success As Boolean
    Dim apiResult As Int32

    For i = 0 To 255
      tRampCombined(i) = rampRed(i)
      tRampCombined(i + 256) = rampGreen(i)
      tRampCombined(i + 512) = rampBlue(i)
    Next i

    apiResult = SetDeviceGammaRamp(hDC, tRampCombined(0))

    If apiResult = 0 Then  ' sometimes it fails first time, then success second try for
      ' unknown reason. I noticed this only when changing desktop color depth.
      Application.DoEvents()
      apiResult = SetDeviceGammaRamp(hDC, tRampCombined(0))
    End If

    If apiResult = 1 Then
      Success = True
    Else
      Success = False
    End If

    Return Success

  End Function

  Public Function Display_SetGammaRamp_USHORT(hDC As IntPtr, ByRef rampRed() As UShort, ByRef rampGreen() As UShort, ByRef rampBlue() As UShort) As Boolean
    ReDim Preserve rampRed(255)
    ReDim Preserve rampGreen(255)
    ReDim Preserve rampBlue(255)

    Dim tRampCombined(767) As UInt16
    Dim i As Integer
    Dim Success As Boolean
    Dim apiResult As Int32

    For i = 0 To 255
      tRampCombined(i) = rampRed(i)
      tRampCombined(i + 256) = rampGreen(i)
      tRampCombined(i + 512) = rampBlue(i)
    Next i

    apiResult = SetDeviceGammaRamp_USHORT(hDC, tRampCombined(0))

    If apiResult = 0 Then  ' sometimes it fails first time, then success second try for
      ' unknown reason. I noticed this only when changing desktop color depth.
      Application.DoEvents()
      apiResult = SetDeviceGammaRamp_USHORT(hDC, tRampCombined(0))
    End If

    If apiResult = 1 Then
      Success = True
    Else
      Success = False
    End If

    Return Success

  End Function


  ''' <summary>
  ''' Probes gamma support by reading the current ramp and writing it straight back, so a supporting
  ''' display looks unchanged; both calls must succeed.
  ''' </summary>
  Public Function Display_IsGammaControlAvailable(hDC As IntPtr) As Boolean
    Dim tRampRed(0) As UInt16
    Dim tRampGreen(0) As UInt16
    Dim tRampBlue(0) As UInt16
    Dim Success As Boolean
    Success = Display_GetGammaRamp_USHORT(hDC, tRampRed, tRampGreen, tRampBlue)
    If Success Then Success = Display_SetGammaRamp_USHORT(hDC, tRampRed, tRampGreen, tRampBlue)
    Return Success
  End Function


  ' gammaPercent: a value ranging from 0 to 100 percent
  ' A gamma of 0% results in a black screen , a gamma of 50% in a neutral screen
  ' and a gamma of 100% in a white screen ; 
  Public Function Display_SetGammaRampBrightness(hdc As IntPtr, gammaPercent As Double) As Boolean
    ' One-element arrays are enough because the read resizes them to 256 entries.
    Dim tRampRed(0) As Int16
    Dim tRampGreen(0) As Int16
    Dim tRampBlue(0) As Int16
    Dim i As Int32
    Dim Success As Boolean
    Dim x As Int32
    ' The write's result overwrites the read's, so the fill proceeds even when the read fails.
    Success = Display_GetGammaRamp(hdc, tRampRed, tRampGreen, tRampBlue)
    For i = 0 To 255
      ' Each entry is i × 256 scaled by gammaPercent / 50, so 50 gives the linear ramp i × 256 and
      ' 25 gives half of it. At 50, i = 200 gives 51200.
      x = CInt(i * 256 * (gammaPercent / 50.0))   ' 50% for gamma = no change
      x = x - (x Mod 256)          ' Mod 256 is not neccessary, but makes it faster
      If x > 65535 Then x = 65535 ' Above 50%, entries are capped at the WORD maximum.
      ' Values above 32767 are moved into the signed range with the same 16-bit pattern: 51200 −
      ' 65536 = −14336, which the API reads as 51200.
      If x > 32767 Then
        x = x - 65536
      End If
      tRampRed(i) = CShort(x)

      x = CInt(i * 256 * (gammaPercent / 50.0))   ' 50% for gamma = no change
      x = x - (x Mod 256)          ' Mod 256 is not neccessary, but makes it faster
      If x > 65535 Then x = 65535
      If x > 32767 Then
        x = x - 65536
      End If
      tRampGreen(i) = CShort(x)

      x = CInt(i * 256 * (gammaPercent / 50.0))   ' 50% for gamma = no change
      x = x - (x Mod 256)          ' Mod 256 is not neccessary, but makes it faster
      If x > 65535 Then x = 65535
      If x > 32767 Then
        x = x - 65536
      End If
      tRampBlue(i) = CShort(x)
    Next i

    Success = Display_SetGammaRamp(hdc, tRampRed, tRampGreen, tRampBlue)
    Return Success

  End Function

  Public Function Display_SetGammaRampBrightness_USHORT(hdc As IntPtr, gammaPercent As Double) As Boolean
    Dim tRampRed(0) As UInt16
    Dim tRampGreen(0) As UInt16
    Dim tRampBlue(0) As UInt16
    Dim i As Int32
    Dim Success As Boolean
    Dim x As Double
    Success = Display_GetGammaRamp_USHORT(hdc, tRampRed, tRampGreen, tRampBlue)
    ' The factor is rounded once and shared by all channels: 25 gives 128, 40 gives 204.8 rounded
    ' to 205, and 50 gives 256. CUShort raises OverflowException for a negative gammaPercent.
    Dim MyFactor As UInt16 = CUShort(256 * (gammaPercent / 50.0))
    For i = 0 To 255
      ' At 40, i = 255 gives 255 × 205 = 52275. Above 50 percent the product can pass 65535; at
      ' 100, 200 × 512 = 102400, so the entry is capped.
      x = i * MyFactor
      If x > 65535 Then x = 65535
      tRampRed(i) = CUShort(x)

      tRampGreen(i) = CUShort(x)

      tRampBlue(i) = CUShort(x)

    Next i

    Success = Display_SetGammaRamp_USHORT(hdc, tRampRed, tRampGreen, tRampBlue)
    Return Success

  End Function
  ''' <summary>
  ''' Restores through the signed builder at 50 percent, writing the linear ramp i × 256 rather than
  ''' any ramp saved earlier.
  ''' </summary>
  Public Function Display_RestoreGammaRamp(hdc As IntPtr) As Boolean
    Return Display_SetGammaRampBrightness(hdc, 50.0)
  End Function


  <DllImport("user32.dll", CharSet:=CharSet.Auto)>
  Private Function EnumDisplayDevices(lpDevice As String, iDevNum As UInt32, _
                                      ByRef lpDisplayDevice As DISPLAY_DEVICE, _
                                      dwFlags As UInt32) As Int32
  End Function

  ''' <summary>
  ''' Fixed-size string fields follow the Win32 DISPLAY_DEVICE layout. With CharSet Auto the strings
  ''' marshal as Unicode on NT-based Windows, and cb must match Marshal.SizeOf.
  ''' </summary>
  <StructLayoutAttribute(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
  Private Structure DISPLAY_DEVICE
    <MarshalAs(UnmanagedType.U4)>
    Public cb As Int32
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
    Public DeviceName As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)>
    Public DeviceString As String
    <MarshalAs(UnmanagedType.U4)>
    Public StateFlags As DisplayDeviceStateFlags
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)>
    Public DeviceID As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)>
    Public DeviceKey As String
  End Structure
  <Flags()>
  Private Enum DisplayDeviceStateFlags As Int32
    ''' <summary>The device is part of the desktop.</summary>
    AttachedToDesktop = &H1
    MultiDriver = &H2
    ''' <summary>The primary desktop is on the device.</summary>
    PrimaryDevice = &H4
    ''' <summary>Represent a pseudo device used to mirror application drawing for remoting or other purposes.</summary>
    MirroringDriver = &H8
    ''' <summary>The device is VGA compatible.</summary>
    VGACompatible = &H10
    ''' <summary>The device is removable; it cannot be the primary display.</summary>
    Removable = &H20
    ''' <summary>The device has more display modes than its output devices support.</summary>
    ModesPruned = &H8000000
    Remote = &H4000000
    ''' <summary>The device is disconnected.</summary>
    Disconnect = &H2000000
  End Enum

End Module
