' Stand-in for OpenNETCF.WinAPI.Core, the OpenNETCF wrapper of the Windows CE API.
' Only CreateProcess is called (to open the help viewer); it starts the program for real.
Public Class Core
    ' Starts imageName with the command line cmdLine, directly and not through a shell as the
    ' Win32 call does. Like that call it returns False when the program cannot be started.
    Public Shared Function CreateProcess(ByVal imageName As String, ByVal cmdLine As String) As Boolean
        Dim psi As New System.Diagnostics.ProcessStartInfo(imageName, cmdLine)
        psi.UseShellExecute = False
        Try
            System.Diagnostics.Process.Start(psi)
        Catch ex As System.ComponentModel.Win32Exception
            Return False
        End Try
        Return True
    End Function
End Class
