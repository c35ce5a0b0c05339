Imports System.IO

' One UI thread for all tests: Windows Forms wants the thread that made the form.
<Assembly: CollectionBehavior(DisableTestParallelization:=True, MaxParallelThreads:=1)>

''' <summary>
''' Shows the program's own Form1 once for all tests, as the program's start does, and at the end
''' gives back what Exit gives back, less End.
''' </summary>
Public Class ShownForm1
  Implements IDisposable

  Public Shared ReadOnly Property Form1 As Form1
    Get
      Return Global.TrayBrightness.My.MyProject.Forms.Form1
    End Get
  End Property

  Public Sub New()
    Environment.SetEnvironmentVariable("WMI_BACKLIGHT_DIR", Nothing)
    Form1.Show()
    Dim waited As Integer = 0
    Do While Brightness_InvisFormDC = IntPtr.Zero AndAlso waited < 500
      Application.DoEvents()
      Threading.Thread.Sleep(10)
      waited += 1
    Loop
  End Sub

  ''' <summary>
  ''' A backlight folder with two displays at 70, probed as a display change does and followed as
  ''' the timer does.
  ''' </summary>
  Public Shared Function UseTwoDisplays() As String
    Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Directory.CreateDirectory(folder)
    File.WriteAllText(Path.Combine(folder, "DISPLAY1"), "70")
    File.WriteAllText(Path.Combine(folder, "DISPLAY2"), "70")
    Environment.SetEnvironmentVariable("WMI_BACKLIGHT_DIR", folder)
    Brightness_InitVariables()
    Brightness_CheckWMIbrightness()
    Return folder
  End Function

  ''' <summary>
  ''' The backlight levels of the two displays, as "DISPLAY1,DISPLAY2".
  ''' </summary>
  Public Shared Function Levels(folder As String) As String
    Return File.ReadAllText(Path.Combine(folder, "DISPLAY1")) & "," & File.ReadAllText(Path.Combine(folder, "DISPLAY2"))
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    Brightness_InvisFormGfx.ReleaseHdc(Brightness_InvisFormDC)
    Form1.Dispose()
  End Sub
End Class

<CollectionDefinition("Form1")>
Public Class Form1Collection
  Implements ICollectionFixture(Of ShownForm1)
End Class
