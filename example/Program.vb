' Does the setup host's part for Installer1: the install folder given as the first
' argument becomes arg1 of its Context, then it installs and raises AfterInstall.
Public Module Program

    Public Sub Main(ByVal args() As String)
        Dim setup As New ClsCustomeSetup.Installer1()
        setup.Context = New Configuration.Install.InstallContext(Nothing, New String() {"arg1=" & args(0)})
        Dim state As New Hashtable()
        setup.Install(state)
        GetType(Configuration.Install.Installer).GetMethod("OnAfterInstall", _
            Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(setup, New Object() {state})
    End Sub

End Module
