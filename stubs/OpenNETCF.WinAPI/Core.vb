' Stand-in for OpenNETCF.WinAPI.Core, the OpenNETCF wrapper of the Windows CE API.
' Only CreateProcess is called (to open the help viewer); it starts the program for real.
Public Class Core
    ' Starts imageName with the command line cmdLine, directly and not through a shell as the
    ' Win32 call does. Like that call it returns False when the program cannot be started.
    ' A bare name is looked for first in the calling program's folder, as the Win32 call does
    ' (Mono does not look there), and the command line reaches the program
    ' as given: Mono splits it like a shell, where a backslash escapes the next character.
    Public Shared Function CreateProcess(ByVal imageName As String, ByVal cmdLine As String) As Boolean
        Dim beside As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, imageName)
        If System.IO.File.Exists(beside) Then imageName = beside
        Dim psi As New System.Diagnostics.ProcessStartInfo(imageName, cmdLine.Replace("\", "\\"))
        psi.UseShellExecute = False
        Try
            System.Diagnostics.Process.Start(psi)
        Catch ex As System.ComponentModel.Win32Exception
            Return False
        End Try
        Return True
    End Function
End Class
