' Stand-in for WMI's root\WMI backlight classes, for machines without WMI: only the types and
' members that src/modWMI.vb calls. The displays with a backlight are the files in the folder
' named by the environment variable WMI_BACKLIGHT_DIR: one file a display, its name the display's
' InstanceName, its text the brightness from 0 to 100. The folder is read at every query; with the
' variable unset or the folder empty there are no instances.
Imports System.Collections
Imports System.IO

Public Class ManagementObjectSearcher
  Private ReadOnly className As String

  Public Sub New(scope As String, queryString As String)
    ' Only "SELECT * FROM WmiMonitorBrightness" and "... FROM WmiMonitorBrightnessMethods" are served.
    className = queryString.Substring(queryString.ToUpperInvariant().LastIndexOf(" FROM ") + 6).Trim()
    If className <> "WmiMonitorBrightness" AndAlso className <> "WmiMonitorBrightnessMethods" Then
      Throw New NotSupportedException("Class not served by this stand-in: " & className)
    End If
  End Sub

  Public Function [Get]() As ManagementObjectCollection
    Dim found As New List(Of ManagementObject)
    Dim folder As String = Environment.GetEnvironmentVariable("WMI_BACKLIGHT_DIR")
    If Not String.IsNullOrEmpty(folder) AndAlso Directory.Exists(folder) Then
      Dim files As String() = Directory.GetFiles(folder)
      Array.Sort(files, StringComparer.Ordinal)
      For Each displayFile As String In files
        found.Add(New ManagementObject(className, displayFile))
      Next
    End If
    Return New ManagementObjectCollection(found)
  End Function
End Class

Public Class ManagementObjectCollection
  Implements IEnumerable
  Private ReadOnly items As List(Of ManagementObject)

  Friend Sub New(items As List(Of ManagementObject))
    Me.items = items
  End Sub

  Public ReadOnly Property Count As Integer
    Get
      Return items.Count
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return items.GetEnumerator()
  End Function
End Class

Public Class ManagementObject
  Private ReadOnly className As String
  Private ReadOnly displayFile As String

  Friend Sub New(className As String, displayFile As String)
    Me.className = className
    Me.displayFile = displayFile
  End Sub

  Default Public ReadOnly Property Item(propertyName As String) As Object
    Get
      If propertyName = "InstanceName" Then Return Path.GetFileName(displayFile)
      If propertyName = "CurrentBrightness" AndAlso className = "WmiMonitorBrightness" Then
        Return Byte.Parse(File.ReadAllText(displayFile).Trim())
      End If
      Throw New ArgumentException("Not found: " & className & "." & propertyName)
    End Get
  End Property

  ''' <summary>
  ''' WmiSetBrightness(Timeout, Brightness) writes the Brightness byte to the display's file.
  ''' </summary>
  Public Function InvokeMethod(methodName As String, args As Object()) As Object
    If methodName <> "WmiSetBrightness" OrElse className <> "WmiMonitorBrightnessMethods" Then
      Throw New ArgumentException("Not found: " & className & "." & methodName)
    End If
    File.WriteAllText(displayFile, CByte(args(1)).ToString())
    Return Nothing
  End Function
End Class
