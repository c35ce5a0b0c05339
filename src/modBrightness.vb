' Changes screen brightness in two independent ways: a gamma ramp written through a device context
' taken from Form1, and a backlight level set through the WMI helper functions. Callers pass a 0
' to 100 percent. Each setter maps that onto a 25 to 50 scale and skips the call when the result
' equals the stored level. On success it records both the scaled and the true percent, in the G
' fields for gamma and the B fields for backlight. Brightness_InitVariables must run before any
' setter because it obtains the device context; it reruns on display, power and device changes to
' re-probe both methods. Sorted string array helpers built on a binary search are kept here too.
Imports System
Imports System.Management
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Module modBrightness

  Private Const WM_POWERBROADCAST As Int32 = &H218
  Private Const WM_DEVICECHANGE As Int32 = &H219

  Public Declare Function GetForegroundWindow Lib "user32" () As IntPtr

  ''' <summary>
  ''' Bounds of the caller-facing percent scale; both setters map between this 0 to 100 range and
  ''' the internal 25 to 50 scale.
  ''' </summary>
  Public Const wmiMaxBrightness As Double = 100.0
  Public Const wmiMinBrightness As Double = 0.0

  ''' <summary>
  ''' Device context of Form1, obtained in Brightness_InitVariables. It stays zero until then, and
  ''' that zero is also the guard that makes the setup run only once.
  ''' </summary>
  Public Brightness_InvisFormDC As IntPtr
  ''' <summary>
  ''' Current gamma level on the 25 to 50 scale, where 50 means unchanged; the True field beside it
  ''' holds the same level on 0 to 100. The B pair below tracks the backlight the same way.
  ''' </summary>
  Public Brightness_CurrGammaPctG As Double = 50.0
  Public Brightness_CurrTruePctG As Double = 100.0
  Public Brightness_CurrGammaPctB As Double = 50.0
  Public Brightness_CurrTruePctB As Double = 100.0
  Public Brightness_MethodAvailable_Gamma As Boolean
  Public Brightness_MethodAvailable_WMI As Boolean
  Public mnuCloseClicked As Boolean = False
  Public Brightness_WMInumScreens As Integer = 0
  ''' <summary>
  ''' -1 means the starting backlight has not been read yet; Brightness_InitVariables stores the
  ''' first reading here and Brightness_Reset_WMI restores it.
  ''' </summary>
  Public Brightness_DefaultWMIvalue As Double = -1.0

  ''' <summary>
  ''' Set when the last requested level was below 50 on the internal scale, that is, under 100
  ''' percent.
  ''' </summary>
  Public Brightness_IsDimmedG As Boolean = False
  Public Brightness_IsDimmedB As Boolean = False

  Public Brightness_InvisFormGfx As Graphics = Nothing

  Public Brightness_ShownNotActivated As Boolean = False

  ''' <summary>
  ''' Copies the current backlight into TrackBarB; only a non-negative reading is applied, so a
  ''' negative result leaves the slider alone.
  ''' </summary>
  Public Sub Brightness_CheckWMIbrightness()
    Dim newLevel As Double = WMI_Display_GetBrightnessPct("")
    If newLevel >= 0 Then
      Form1.TrackBarB.Value = CInt(newLevel)
    End If
  End Sub

  ''' <summary>
  ''' Gamma is restored before backlight; each half updates its own state only if its own call
  ''' succeeds.
  ''' </summary>
  Public Sub Brightness_Reset()

    Brightness_Reset_GAMMA()
    Brightness_Reset_WMI()

  End Sub


  Public Sub Brightness_Reset_WMI()
    Dim success As Boolean = WMI_Display_SetBrightnessPct(Brightness_DefaultWMIvalue)
    If success Then
      Brightness_IsDimmedB = False
      ' The tracked level is the default just restored, so a later request for another level is sent.
      Brightness_CurrGammaPctB = Math_ScaleNumberByRanges(Brightness_DefaultWMIvalue, wmiMinBrightness, wmiMaxBrightness, 25.0, 50.0)
      Brightness_CurrTruePctB = Math_ScaleNumberByRanges(Brightness_CurrGammaPctB, 25.0, 50.0, wmiMinBrightness, wmiMaxBrightness)

    End If

  End Sub

  ''' <summary>
  ''' Restoring writes the 50 percent ramp, so the tracked level goes to 50, which maps back to a
  ''' true level of 100.
  ''' </summary>
  Public Sub Brightness_Reset_GAMMA()
    Dim success As Boolean = Display_RestoreGammaRamp(Brightness_InvisFormDC)
    If success Then
      Brightness_IsDimmedG = False
      Brightness_CurrGammaPctG = 50.0
      Brightness_CurrTruePctG = Math_ScaleNumberByRanges(Brightness_CurrGammaPctG, 25.0, 50.0, wmiMinBrightness, wmiMaxBrightness)
    End If
  End Sub

  ''' <summary>
  ''' Example: newGammaPct 60 maps to 25 + 0.6 × 25 = 40. If the stored level is 50, 40 maps back to
  ''' 60 and 60 is sent to the backlight. Asking again for 60 returns True at once without calling
  ''' WMI.
  ''' </summary>
  Public Function Brightness_SetSpecific_WMI(newGammaPct As Double) As Boolean
    newGammaPct = Math_ScaleNumberByRanges(newGammaPct, wmiMinBrightness, wmiMaxBrightness, 25.0, 50.0)
    If Brightness_CurrGammaPctB = newGammaPct Then Return True

    Dim newTrueLvl As Double = Math_ScaleNumberByRanges(newGammaPct, 25.0, 50.0, wmiMinBrightness, wmiMaxBrightness)
    Dim Success As Boolean = WMI_Display_SetBrightnessPct(newTrueLvl)
    If Success Then
      Brightness_CurrGammaPctB = newGammaPct
      Brightness_CurrTruePctB = Math_ScaleNumberByRanges(Brightness_CurrGammaPctB, 25.0, 50.0, wmiMinBrightness, wmiMaxBrightness)
    End If

    ' The dimmed flag follows the requested level whether or not the call succeeded.
    If newGammaPct < 50.0 Then
      Brightness_IsDimmedB = True
    Else
      Brightness_IsDimmedB = False
    End If

    Return Success
  End Function


  ''' <summary>
  ''' Uses the same mapping as the backlight setter, but the 25 to 50 value goes straight to the
  ''' ramp builder as its gamma percent: 50 gives the unchanged ramp and 25 halves every entry.
  ''' </summary>
  Public Function Brightness_SetSpecific_GAMMA(newGammaPct As Double) As Boolean
    newGammaPct = Math_ScaleNumberByRanges(newGammaPct, wmiMinBrightness, wmiMaxBrightness, 25.0, 50.0)
    If Brightness_CurrGammaPctG = newGammaPct Then Return True
    Dim Success As Boolean = Display_SetGammaRampBrightness_USHORT(Brightness_InvisFormDC, newGammaPct)

    If Success Then
      Brightness_CurrGammaPctG = newGammaPct
      Brightness_CurrTruePctG = Math_ScaleNumberByRanges(Brightness_CurrGammaPctG, 25.0, 50.0, wmiMinBrightness, wmiMaxBrightness)
    End If
    If newGammaPct < 50.0 Then
      Brightness_IsDimmedG = True
    Else
      Brightness_IsDimmedG = False
    End If

    Return Success
  End Function

  ''' <summary>
  ''' Linearly maps inpNum from one range to another, then clamps to the output range. Example: 40
  ''' from 0..100 into 25..50 gives a scale of 0.4 and 25 + 0.4 × 25 = 35.
  ''' </summary>
  Public Function Math_ScaleNumberByRanges(inpNum As Double, inpMin As Double, _
                                            inpMax As Double, outMin As Double, outMax As Double) As Double

    Dim inpRng, outRng, nOutScale As Double
    Dim bReversed As Boolean = False
    ' A reversed output range is swapped so the clamp works, and the result is mirrored back
    ' afterwards: for 40 into 50..25, 35 becomes 50 − 35 + 25 = 40.
    If outMax < outMin Then
      bReversed = True
      Dim nTempIt As Double = outMin
      outMin = outMax
      outMax = nTempIt
    End If

    inpRng = inpMax - inpMin
    outRng = outMax - outMin

    nOutScale = (inpNum - inpMin) / inpRng
    Math_ScaleNumberByRanges = outMin + (nOutScale * outRng)


    If bReversed Then Math_ScaleNumberByRanges = outMax - Math_ScaleNumberByRanges + outMin


    ' Out-of-range input lands on the output edges, so 120 into 25..50 yields 50.
    If Math_ScaleNumberByRanges > outMax Then Math_ScaleNumberByRanges = outMax
    If Math_ScaleNumberByRanges < outMin Then Math_ScaleNumberByRanges = outMin

  End Function

  ''' <summary>
  ''' Inserts into an array kept sorted and returns the new index. It returns -1 when the item is
  ''' empty, or when NoDupesAllowed is set and the item is already present. dstItemCount is the used
  ''' count and grows by one per insert.
  ''' </summary>
  Public Function ArraySsorted_AddItem(ByRef dstArray() As String, ByRef dstItemCount As Integer, _
                                           strItemToAdd As String, NoDupesAllowed As Boolean) As Integer
    If Len(strItemToAdd) = 0 Then Return -1
    If dstArray.Length < 1 Then
      ReDim dstArray(0)
      dstArray(0) = strItemToAdd
      dstItemCount = 1
      Return 0
    End If

    Dim nArrayLastItemPos As Integer = dstItemCount - 1I
    Dim nItemPosToAdd As Integer = ArraySsorted_FindItemPos(dstArray, dstItemCount, strItemToAdd)
    If NoDupesAllowed Then
      ' The search position equals the item count when the item belongs at the end, so the
      ' duplicate test only reads within the used items.
      If nItemPosToAdd <= nArrayLastItemPos And nItemPosToAdd >= 0I Then
        If StrComp(dstArray(nItemPosToAdd), strItemToAdd) = 0 Then Return -1
      End If
    End If


    ArrayS_ShiftItemsRight(dstArray, nItemPosToAdd)

    dstArray(nItemPosToAdd) = strItemToAdd
    dstItemCount = dstItemCount + 1I

    Return nItemPosToAdd

  End Function

  ''' <summary>
  ''' Removes by shifting later used items left one place. The array keeps its length, and the old
  ''' last item stays in its slot beyond the new count. For count 3 and index 0, items 1 and 2 move
  ''' to 0 and 1 and the count becomes 2.
  ''' </summary>
  Public Sub ArrayS_RemoveItemByIndex(ByRef strArray() As String, ByRef strArrayItemCount As Integer, idxToRemove As Integer)
    If strArrayItemCount < 1 Then Exit Sub
    If strArrayItemCount = 1 And idxToRemove = 0 Then
      strArray(0) = ""
      strArrayItemCount = 0
      Exit Sub
    End If
    Dim tArrIndx As Integer
    For tArrIndx = idxToRemove To strArrayItemCount - 2I
      strArray(tArrIndx) = strArray(tArrIndx + 1)
    Next
    strArrayItemCount = strArrayItemCount - 1I
  End Sub

  Public Function ArrayS_RemoveItems(ByRef strArray() As String, ByRef strArrayItemCount As Integer, _
                                        strToRemove As String, Optional removeAllOccurrences As Boolean = False) As Integer

    ' Compares case-insensitively through UCase on both sides. Builds a fresh array sized to the
    ' old count, copies the survivors into it and replaces the caller's array; returns how many
    ' items were removed.
    If strArrayItemCount < 1 Then Return 0
    strToRemove = UCase(strToRemove)
    Dim tmpArr(strArrayItemCount - 1I) As String
    Dim tmpArrCnt As Integer, nRemoveCount As Integer, tArrIndx As Integer
    tmpArrCnt = 0I
    nRemoveCount = 0I
    For tArrIndx = 0I To strArrayItemCount - 1I
      If Not removeAllOccurrences Then
        ' In single mode only the first match is dropped, since nRemoveCount is already 1 for any
        ' later match.
        If UCase(strArray(tArrIndx)) = strToRemove And nRemoveCount = 0I Then
          nRemoveCount = nRemoveCount + 1I
        Else
          tmpArr(tmpArrCnt) = strArray(tArrIndx)
          tmpArrCnt = tmpArrCnt + 1I
        End If
      Else
        If UCase(strArray(tArrIndx)) = strToRemove Then
          nRemoveCount = nRemoveCount + 1I
        Else
          tmpArr(tmpArrCnt) = strArray(tArrIndx)
          tmpArrCnt = tmpArrCnt + 1I
        End If
      End If
    Next
    strArrayItemCount = tmpArrCnt
    strArray = tmpArr
    Return nRemoveCount

  End Function

  ''' <summary>
  ''' Returns the index of an exact match, or -1 when the insertion position is past the end or
  ''' holds a different string.
  ''' </summary>
  Public Function ArraySsorted_FindItem(ByRef strArray() As String, strArrayItemCount As Integer, strToFindPos As String) As Integer
    Dim nItemPosToAdd As Integer = ArraySsorted_FindItemPos(strArray, strArrayItemCount, strToFindPos)
    If nItemPosToAdd = -1I Then Return -1I
    If nItemPosToAdd > strArrayItemCount - 1I Then Return -1I
    If StrComp(strArray(nItemPosToAdd), strToFindPos) = 0 Then Return nItemPosToAdd
    Return -1I
  End Function

  ''' <summary>
  ''' Binary search over the first strArrayItemCount items with a case-sensitive comparison. Returns
  ''' a matching index or the index where the item would go. On "b","d": "c" ends with nub = nlb = 1
  ''' and returns 1, "e" pushes nlb to 2 and returns 2, and "a" returns 0.
  ''' </summary>
  Public Function ArraySsorted_FindItemPos(ByRef strArray() As String, strArrayItemCount As Integer, strToFindPos As String) As Integer

    ' Given a sorted string array this finds matching item or
    ' position for an item
    Dim nlb As Integer
    Dim nub As Integer
    Dim Index As Integer
    Dim CompRes As Integer
    If strArray.Length < 1 Then Return 0I
    If strArrayItemCount < 1 Then Return 0I
    nlb = 0
    nub = strArrayItemCount - 1I
    Do
      Index = Fix((nub + nlb) / 2)
      CompRes = StrComp(strToFindPos, strArray(Index), CompareMethod.Binary)
      If CompRes = 1 Then
        nlb = Index + 1I
        If nlb > nub Then
          Index = nlb
          Exit Do
        End If
      ElseIf CompRes = -1I Then
        ' nub takes Index rather than Index − 1 because Index is still a possible insertion point
        ' for a smaller item.
        nub = Index
        If nub = nlb Then Exit Do
      ElseIf CompRes = 0 Then
        ' found it - return the index
        GoTo ASFIP_Exit
      End If
    Loop

ASFIP_Exit:

    Return Index

  End Function

  ''' <summary>
  ''' Grows the array by one beyond its current length, not its used count. Then it moves each entry
  ''' from firstItemToShift onward up one slot and blanks the opened slot.
  ''' </summary>
  Private Sub ArrayS_ShiftItemsRight(ByRef strArray() As String, firstItemToShift As Integer)

    If strArray.Length < 1 Then
      ReDim strArray(0)
      Exit Sub
    End If

    Dim intLastItemPos As Integer = strArray.Length - 1

    ReDim Preserve strArray(intLastItemPos + 1I)

    For i = intLastItemPos To firstItemToShift Step -1
      strArray(i + 1I) = strArray(i)
    Next

    strArray(firstItemToShift) = ""

  End Sub

  ''' <summary>
  ''' Gets the device context only on the first call, so the display-settings handler is registered
  ''' once; later calls just re-probe. Gamma counts as usable if the current ramp can be read and
  ''' written back. Backlight availability is decided by the screen count, which replaces the
  ''' helper's own result.
  ''' </summary>
  Public Sub Brightness_InitVariables()
    If Brightness_InvisFormDC = System.IntPtr.Zero Then
      Brightness_InvisFormGfx = Form1.CreateGraphics()
      Brightness_InvisFormDC = Brightness_InvisFormGfx.GetHdc()
      AddHandler SystemEvents.DisplaySettingsChanged, AddressOf Brightness_HandleDisplaySettingsChanged
    End If
    Brightness_MethodAvailable_Gamma = Display_IsGammaControlAvailable(Brightness_InvisFormDC)
    Brightness_MethodAvailable_WMI = WMI_Display_IsBrightnessAvailableForAllScreens(Brightness_WMInumScreens)
    Brightness_MethodAvailable_WMI = (Brightness_WMInumScreens > 0)
    ' The starting backlight is captured once, so later re-probes keep the level that
    ' Brightness_Reset_WMI restores.
    If Brightness_DefaultWMIvalue = -1 Then Brightness_DefaultWMIvalue = WMI_Display_GetBrightnessPct("")

    If Brightness_WMInumScreens < 1 Then
      Form1.Panel1.BackColor = Color.LightGray
      Form1.Panel1.Enabled = False
    Else
      Form1.Panel1.BackColor = Form1.BackColor
      Form1.Panel1.Enabled = True
    End If

    If Brightness_WMInumScreens > 0 Then
      Form1.trayIcon.Text = "Gamma: " & Form1.TrackBarG.Value & "%    Backlight: " & Form1.TrackBarB.Value & "%"

    Else
      Form1.trayIcon.Text = "Gamma: " & Form1.TrackBarG.Value & "%    Backlight: N/A"
    End If

  End Sub


  Public Sub Brightness_HandleDisplaySettingsChanged(ByVal sender As Object, ByVal e As EventArgs)
    Brightness_InitVariables()
  End Sub

  ''' <summary>
  ''' Power and device-change messages both re-probe brightness support; returns False for every
  ''' message, including those two.
  ''' </summary>
  Public Function Brightness_WndProc(ByRef m As Message) As Boolean
    Select Case m.Msg
      Case WM_POWERBROADCAST
        Brightness_InitVariables()
      Case WM_DEVICECHANGE
        Brightness_InitVariables()
    End Select
    Return False
  End Function

End Module
