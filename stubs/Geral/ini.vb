Imports System.IO

' Stand-in for the company library's ini reader: reads one key of one section of an ini file,
' with section and key names matched regardless of case.
Public Class ini

    Public Property FicheiroIni As String

    ''' <summary>
    ''' The key's value, or "" when the file, the section or the key is absent.
    ''' </summary>
    Public Function Ler(sSeccao As String, sChave As String) As String

        If Not File.Exists(FicheiroIni) Then Return ""

        Dim sSeccaoActual As String = ""
        For Each sLinha As String In File.ReadAllLines(FicheiroIni)
            sLinha = sLinha.Trim
            Dim iIgual As Integer = sLinha.IndexOf("=")
            If sLinha.StartsWith("[") AndAlso sLinha.EndsWith("]") Then
                sSeccaoActual = sLinha.Substring(1, sLinha.Length - 2).Trim
            ElseIf iIgual > 0 AndAlso String.Equals(sSeccaoActual, sSeccao, StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(sLinha.Substring(0, iIgual).Trim, sChave, StringComparison.OrdinalIgnoreCase) Then
                Return sLinha.Substring(iIgual + 1).Trim
            End If
        Next

        Return ""

    End Function

End Class
