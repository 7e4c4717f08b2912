' Stand-in for CEAppMgr.exe, the desktop application manager that installs packages onto the device
' (registered under HKLM\Software\Microsoft\Windows\CurrentVersion\App Paths\CEAppMgr.exe).
' It installs nothing: it appends the arguments it was started with, tab-separated, one line a start,
' to the file named by CEAPPMGR_LOG, or to CEAppMgr.log beside itself.
Imports System.IO

Module CEAppMgr
    Sub Main(ByVal args As String())
        Dim logFile As String = Environment.GetEnvironmentVariable("CEAPPMGR_LOG")
        If String.IsNullOrEmpty(logFile) Then
            logFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CEAppMgr.log")
        End If
        File.AppendAllText(logFile, String.Join(vbTab, args) & vbLf)
        Console.WriteLine("CEAppMgr stand-in started with {0} argument(s): {1}", args.Length, String.Join(" ", args))
    End Sub
End Module
