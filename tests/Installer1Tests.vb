''' <summary>
''' Runs Installer1's file and shortcut steps against temporary folders, checking outcomes through
''' return values and the Name=value lines that WshShortcut.Save writes into each .lnk file.
''' </summary>
Public Class Installer1Tests

    ''' <summary>
    ''' Gives each test its own empty folder under the temp path, so runs do not share files.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(path)
        Return path
    End Function

    <Fact> Public Sub ExecuteCommandReturnsTheExitCode()
        ' The shell exits with status 3, which ExecuteCommand is expected to pass back.
        Assert.Equal(3, Installer1.ExecuteCommand("sh", "-c ""exit 3""", 10000))
    End Sub

    <Fact> Public Sub SetDirectoryAccessControlFailsOnAMissingFolder()
        Assert.False(New Installer1().SetDirectoryAccessControl(IO.Path.Combine(NewFolder(), "missing")))
    End Sub

    <Fact> Public Sub CreateShortCutWritesTargetWorkingFolderAndIcon()
        Dim dir As String = NewFolder()
        Assert.True(New Installer1().CreateShortCut("Test", dir, dir & "/app.exe", dir, dir & "/app.exe", 0))
        Dim lines() As String = IO.File.ReadAllLines(dir & "/Test.lnk")
        Assert.Contains("TargetPath=" & dir & "/app.exe", lines)
        Assert.Contains("WorkingDirectory=" & dir, lines)
        ' The icon index, here 0, follows the icon path after a comma and space.
        Assert.Contains("IconLocation=" & dir & "/app.exe, 0", lines)
    End Sub

    <Fact> Public Sub CreateShortCutFailsOnAMissingFolder()
        Assert.False(New Installer1().CreateShortCut("Test", IO.Path.Combine(NewFolder(), "missing"), "a.exe", ".", "a.exe", 0))
    End Sub

    <Fact> Public Sub InstallPutsTheShortcutOnTheAllUsersDesktop()
        Dim profile As String = NewFolder()
        IO.Directory.CreateDirectory(profile & "/Desktop")
        ' Both variables point at the temp profile, whose Desktop folder the assertions read.
        Environment.SetEnvironmentVariable("PUBLIC", profile)
        Environment.SetEnvironmentVariable("ALLUSERSPROFILE", profile)
        Dim folder As String = NewFolder()
        ' The folder becomes args(0), which Main passes to the installer as arg1.
        InstallHost.Program.Main(New String() {folder})
        Dim links() As String = IO.Directory.GetFiles(profile & "/Desktop", "*.lnk")
        Assert.Single(links)
        Dim lines() As String = IO.File.ReadAllLines(links(0))
        Assert.Contains("TargetPath=" & folder & "\MissedCallSMSManager.exe", lines)
        Assert.Contains("WorkingDirectory=" & folder, lines)
    End Sub

End Class
