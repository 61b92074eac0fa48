' Stand-in for the desktop's "open this document" that Process.Start gives on Windows, which
' Mono does not do on Linux: compiled into the program, this class is found before the imported
' System.Diagnostics.Process, and hands the file to xdg-open, which takes the file alone.
Public Class Process

    Public Shared Function Start(sFicheiro As String, sArgumentos As String) As System.Diagnostics.Process
        Return System.Diagnostics.Process.Start("xdg-open", """" & sFicheiro & """")
    End Function

End Class
