' Stand-in for Windows' COM class WScript.Shell, which exists only on Windows: CreateObject("WScript.Shell")
' finds this class by its ProgId. It holds only what SetShortCut calls, and Save writes the shortcut
' as a plain text file: its target and its working folder.
<System.Runtime.InteropServices.ProgId("WScript.Shell")> Public Class WshShell
    Public Function SpecialFolders(ByVal name As String) As String
        Return Environment.GetFolderPath(CType([Enum].Parse(GetType(Environment.SpecialFolder), name), Environment.SpecialFolder))
    End Function

    Public Function CreateShortcut(ByVal pathName As String) As WshShortcut
        Return New WshShortcut(pathName)
    End Function
End Class

Public Class WshShortcut
    Private ReadOnly pathName As String
    Public TargetPath As String
    Public WorkingDirectory As String

    Public Sub New(ByVal pathName As String)
        Me.pathName = pathName
    End Sub

    Public Sub Save()
        IO.File.WriteAllText(pathName, "TargetPath=" & TargetPath & vbCrLf & "WorkingDirectory=" & WorkingDirectory & vbCrLf)
    End Sub
End Class
