' Stand-in for the Windows Script Host's COM object "WScript.Shell", which does not exist
' outside Windows. CreateObject("WScript.Shell") finds it by its ProgId. It holds only what
' Installer1.CreateShortCut calls; Save() writes the shortcut's values as plain
' Name=value lines, not the .lnk binary format.
<Runtime.InteropServices.ProgId("WScript.Shell")> Public Class WshShell

    Public Function CreateShortcut(ByVal path As String) As WshShortcut
        Return New WshShortcut(path)
    End Function

End Class

Public Class WshShortcut

    Private ReadOnly FullName As String
    Public Property TargetPath As String
    Public Property WorkingDirectory As String
    Public Property WindowStyle As Integer
    Public Property IconLocation As String

    Public Sub New(ByVal path As String)
        FullName = path
    End Sub

    Public Sub Save()
        IO.File.WriteAllLines(FullName, New String() { _
            "TargetPath=" & TargetPath, _
            "WorkingDirectory=" & WorkingDirectory, _
            "WindowStyle=" & WindowStyle, _
            "IconLocation=" & IconLocation})
    End Sub

End Class
