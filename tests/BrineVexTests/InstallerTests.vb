Imports System.Collections
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

Public Class InstallerTests
    Private Const AppPathsKey As String = "Software\Microsoft\Windows\CurrentVersion\App Paths\CEAppMgr.exe"

    <Fact>
    Public Sub AfterInstallAndAfterUninstallStartTheAppManager()
        ' The test runner may load CustomInstaller from a shadow copy: Setup.ini is looked for beside
        ' that copy, while the stand-in stays in the build folder.
        Dim setupIni As String = Path.Combine(Path.GetDirectoryName(GetType(CustomInstaller.Installer).Assembly.Location), "Setup.ini")
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim record As String = Path.Combine(dir, "CEAppMgr.log")
        File.Delete(record)
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey(AppPathsKey)
        Dim before As Object = key.GetValue("")
        key.SetValue("", Path.Combine(dir, "CEAppMgr.exe"))
        Try
            ' Mono's installutil runs an installer by invoking its protected On... methods; BeforeInstall's
            ' questions wait for a person and are left out.
            Dim host As New CustomInstaller.Installer()
            Dim hostCall = Sub(name As String) GetType(System.Configuration.Install.Installer).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(host, New Object() {New Hashtable()})
            hostCall("OnAfterInstall")
            Assert.Equal(New String() {setupIni}, RecordedStarts(record, 1))
            hostCall("OnAfterUninstall")
            Assert.Equal(New String() {setupIni, ""}, RecordedStarts(record, 2))
        Finally
            If before Is Nothing Then key.DeleteValue("", False) Else key.SetValue("", before)
            key.Close()
        End Try
    End Sub

    ' The app manager is started without waiting: read its record once it holds the expected starts.
    Private Shared Function RecordedStarts(ByVal record As String, ByVal count As Integer) As String()
        Dim lines As String() = New String() {}
        For i As Integer = 1 To 200
            If File.Exists(record) Then lines = File.ReadAllLines(record)
            If lines.Length >= count Then Exit For
            Thread.Sleep(100)
        Next
        Return lines
    End Function
End Class
