' Stand-in for peghelp.exe, the Pocket PC help viewer that the program starts on its help page
' (CreateProcess("peghelp.exe", "\Windows\Help\BriveNorHelp.htm")).
' It shows no window: it writes the page it was given, whether the file exists (the device path's
' backslashes read as slashes, so \Windows\Help\x.htm is /Windows/Help/x.htm here) and its <title>,
' and appends the page to the file named by PEGHELP_LOG, or to peghelp.log beside itself.
Imports System.IO
Imports System.Text.RegularExpressions

Module peghelp
    Sub Main(ByVal args As String())
        Dim page As String = String.Join(" ", args)
        Dim logFile As String = Environment.GetEnvironmentVariable("PEGHELP_LOG")
        If String.IsNullOrEmpty(logFile) Then
            logFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "peghelp.log")
        End If
        File.AppendAllText(logFile, page & vbLf)
        Dim localPath As String = page.Replace("\"c, "/"c)
        Console.WriteLine("Help page: {0}", page)
        If page <> "" AndAlso File.Exists(localPath) Then
            Dim m As Match = Regex.Match(File.ReadAllText(localPath), "<title>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Console.WriteLine("Title: {0}", If(m.Success, m.Groups(1).Value.Trim(), "(none)"))
        Else
            Console.WriteLine("The page does not exist.")
        End If
    End Sub
End Module
