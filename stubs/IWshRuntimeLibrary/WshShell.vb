' Stand-in for Windows Script Host's WshShell (COM, IWshRuntimeLibrary), which can't be had here:
' only the shortcut members that PriviNex calls. A shortcut is a small text file.
Public Class WshShell
    Public Function CreateShortcut(ByVal PathLink As String) As Object
        Return New IWshShortcut With {.FullName = PathLink}
    End Function
End Class

Public Class IWshShortcut
    Public Property FullName As String
    Public Property TargetPath As String
    Public Property WorkingDirectory As String

    Public Sub Save()
        System.IO.File.WriteAllLines(FullName, {"TargetPath=" & TargetPath, "WorkingDirectory=" & WorkingDirectory})
    End Sub
End Class
