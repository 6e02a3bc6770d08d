Imports System
Imports System.Configuration.Install
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports Microsoft.Win32
Imports System.Diagnostics

<System.ComponentModel.RunInstaller(True)> Public Class Installer1
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' Container created by InitializeComponent and released in Dispose only when disposing is
    ''' True.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Private Declare Function AddFontResource _
    Lib "gdi32" Alias "AddFontResourceA" ( _
    ByVal lpFileName As String) As Long

    Private Declare Function RemoveFontResource _
        Lib "gdi32" Alias "RemoveFontResourceA" ( _
        ByVal lpFileName As String) As Long

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in the Finally block so the base installer is disposed even if disposing the
            ' component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent

    End Sub

    Private Sub Installer_AfterInstall(ByVal sender As Object, _
      ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall

        ' The installer context parameter arg1 supplies the folder that gets its ACL widened and
        ' that holds MissedCallSMSManager.exe, so the exe path is always Folder plus that file
        ' name.
        Dim Folder As String = Context.Parameters("arg1")
        ' The Boolean result is ignored, so a failed ACL change does not stop the shortcut from
        ' being created.
        SetDirectoryAccessControl(Folder)

        ' ALLUSERDESKTOP is a marker that CreateShortCut replaces with a shared desktop path, and
        ' icon index 0 takes the first icon in the exe.
        CreateShortCut("Missed Call SMS Manager", "ALLUSERDESKTOP", _
                         Folder & "\MissedCallSMSManager.exe", Folder, _
                         Folder & "\MissedCallSMSManager.exe", 0)
        Try
            If Environment.OSVersion.Version.Major = 5 Then

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs a program with no window and waits up to Timeout milliseconds, so a Timeout of 5000
    ''' lets it run for five seconds before it is killed.
    ''' </summary>
    Public Shared Function ExecuteCommand(ByVal FileName As String, ByVal Arguments As String, ByVal Timeout As Integer) As Integer
        Dim ProcessInfo As New ProcessStartInfo(FileName, Arguments)
        ProcessInfo.CreateNoWindow = True
        ProcessInfo.UseShellExecute = False
        Dim proc As Process = Process.Start(ProcessInfo)
        If Not proc.WaitForExit(Timeout) Then
            proc.Kill()
            ' After Kill, this wait makes sure the process has fully exited, because reading
            ' ExitCode before that throws.
            proc.WaitForExit()
        End If
        Dim ExitCode As Integer = proc.ExitCode
        proc.Close()
        Return ExitCode
    End Function

    ''' <summary>
    ''' Grants Everyone (the World SID) ReadAndExecute on path, and the inheritance flags pass the
    ''' rule on to contained files and subfolders.
    ''' </summary>
    Public Function SetDirectoryAccessControl(ByVal path As String) As Boolean
        Try
            ' Get a DirectorySecurity object that represents 
            ' the current security settings. 
            Dim catDirAcl As DirectorySecurity = _
                     Directory.GetAccessControl(path)

            ' Get the SecurityIdentifier of the special 
            ' group that represents everyone.
            Dim Everyone As New SecurityIdentifier( _
                          WellKnownSidType.WorldSid, _
                          Nothing)

            ' Add a FileSystemAccessRule to the security settings.
            catDirAcl.AddAccessRule(New FileSystemAccessRule(Everyone, _
                           FileSystemRights.ReadAndExecute, _
                           InheritanceFlags.ObjectInherit Or InheritanceFlags.ContainerInherit, _
                           PropagationFlags.None, AccessControlType.Allow))

            ' Set the new access settings.
            Directory.SetAccessControl(path, catDirAcl)

            Return True

        Catch ex As System.Exception
            ' Any exception, such as a missing path or no right to change the ACL, is turned into
            ' False instead of being rethrown.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Builds the shortcut file as creationDir\shortcutName.lnk and returns False on any failure
    ''' instead of throwing.
    ''' </summary>
    Public Function CreateShortCut(ByVal shortcutName As String, ByVal creationDir As String, ByVal targetFullpath As String, ByVal workingDir As String, ByVal iconFile As String, ByVal iconNumber As Integer) As Boolean

        Dim shell As Object
        Dim shortcut As Object

        Try
            ' The current user's desktop is only a default: major version 5 switches to
            ' %ALLUSERSPROFILE%\Desktop, and version 6 or higher, for example 10, switches to
            ' %PUBLIC%\Desktop.
            If creationDir = "ALLUSERDESKTOP" Then
                creationDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                If Environment.OSVersion.Version.Major = 5 Then
                    creationDir = System.Environment.ExpandEnvironmentVariables("%ALLUSERSPROFILE%") & "\Desktop"
                End If
                If Environment.OSVersion.Version.Major >= 6 Then
                    creationDir = System.Environment.ExpandEnvironmentVariables("%PUBLIC%") & "\Desktop"
                End If
            End If

            ' The shortcut is never written into a folder that does not exist.
            If Not IO.Directory.Exists(creationDir) Then
                Return False
            End If
            ' Errors while deleting an old shortcut are swallowed, so creation still goes ahead.
            Try
                If My.Computer.FileSystem.FileExists(creationDir & "\" & shortcutName & ".lnk") Then
                    My.Computer.FileSystem.DeleteFile(creationDir & "\" & shortcutName & ".lnk")
                End If
            Catch ex As Exception

            End Try

            ' The WScript.Shell COM object is late-bound through Object, which needs Option Strict
            ' Off.
            shell = CreateObject("WScript.Shell")
            shortcut = shell.CreateShortcut(creationDir & "\" & shortcutName & ".lnk")
            shortcut.TargetPath = targetFullpath
            shortcut.WorkingDirectory = workingDir
            ' WindowStyle 1 opens the target in a normal window.
            shortcut.WindowStyle = 1
            ' IconLocation takes the form "file, index", for example
            ' "C:\App\MissedCallSMSManager.exe, 0".
            shortcut.IconLocation = iconFile & ", " & CStr(iconNumber)
            shortcut.Save()
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function


End Class
