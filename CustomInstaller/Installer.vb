' Runs the desktop's application manager at three install stages. Before install, it asks two
' yes/no questions, and each Yes starts the manager with an ini file from this assembly's folder.
' After install, it starts the manager with Setup.ini. After uninstall, it starts the manager with
' no argument. RunAppManager finds the manager's path in the registry and starts it without
' waiting for it to exit.
Imports Microsoft.Win32
Imports System.Configuration.Install
Imports System.Reflection
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' RunInstaller(True) lets installer tools, such as InstallUtil or setup custom actions, create
''' this class and raise its events.
''' </summary>
<RunInstaller(True)> Public Class Installer
    Inherits System.Configuration.Install.Installer

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Private Sub Installer_AfterInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall
        ' The ini path is built from the folder holding this assembly, not the current directory,
        ' so it works wherever the installer runs from.
        Dim setupIni As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Setup.ini")
        RunAppManager(setupIni)
    End Sub

    Private Sub Installer_AfterUninstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterUninstall
        RunAppManager(Nothing)
    End Sub

    Private Sub RunAppManager(ByVal arg As String)
        Dim regKey As RegistryKey
        Dim appPath As String = Nothing
        ' The unnamed default value of this App Paths key holds the manager's full path; a missing
        ' key leaves appPath as Nothing.
        regKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\CEAppMgr.exe")
        If regKey IsNot Nothing Then
            appPath = CStr(regKey.GetValue(""))
            regKey.Close()
        End If
        If Not appPath Is Nothing Then
            If arg Is Nothing Then
                Process.Start(appPath)
            Else
                ' Quoting keeps a path with spaces as one argument, e.g. "C:\Program
                ' Files\App\Setup.ini".
                Process.Start(appPath, String.Format("""{0}""", arg))
            End If
        Else
            ' Only a message is shown here, so the install event finishes without raising an
            ' error.
            System.Windows.Forms.MessageBox.Show("Could not find app manager")
        End If
    End Sub

    Private Sub Installer_BeforeInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.BeforeInstall
        If MsgBox("BriveNor requires that the .Net Compact Framework is installed on your device." + vbCrLf + _
               "If your device is running Windows Mobile 2003 or later, the .Net Compact Framework is installed on the ROM." + vbCrLf + _
               "Do you want to install the .Net Compact Framework now?", MsgBoxStyle.YesNo, "Install .Net Compact Framework?") = MsgBoxResult.Yes Then
            Dim setupIni As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "CFSetup.ini")
            RunAppManager(setupIni)
        End If

        ' This prompt appears whatever the first answer was; two Yes answers start two separate
        ' manager processes.
        If MsgBox("BriveNor requires that SQL Server CE is installed on your device." + vbCrLf + _
                  "Do you want to install SQL Server for Pocket PC now?", MsgBoxStyle.YesNo, "Install SQL Server CE?") = MsgBoxResult.Yes Then
            Dim setupIni As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "SQLCESetup.ini")
            RunAppManager(setupIni)
        End If
    End Sub
End Class
