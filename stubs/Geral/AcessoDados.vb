Imports System.Text.RegularExpressions
Imports MySqlConnector

' Stand-in for the company library's data access on SQL Server: runs the program's statements on
' MariaDB through MySqlConnector, after rewriting the few T-SQL forms that MariaDB does not take.
Public Class AcessoDados

    ''' <summary>
    ''' T-SQL forms and their MariaDB forms, applied in this order outside the string literals.
    ''' </summary>
    Private Shared ReadOnly aFormas(,) As String = {
        {"\[(\w+)\]", "$1"},
        {"\bdbo\.", ""},
        {"\bmoney\b", "decimal(19,4)"},
        {"\s+CLUSTERED\b", ""},
        {"\)\s*WITH\s*\([^)]*\)", ")"},
        {"\s+ON\s+PRIMARY\b", ""},
        {"IF\s+OBJECT_ID\s*\([^)]*\)\s+IS\s+NOT\s+NULL\s+DROP\s+TABLE\b", "DROP TABLE IF EXISTS"},
        {"^\s*select\s+(.+?)\s+into\s+(\w+)\s+from\b", "CREATE TABLE $2 AS SELECT $1 FROM"},
        {"Convert\s*\(\s*DateTime\s*,\s*('\d+')\s*,\s*102\s*\)", "CONVERT($1, DATETIME)"},
        {"^\s*delete\s+(?!from\b)(\w+)", "DELETE FROM $1"},
        {"INFORMATION_SCHEMA\.TABLES\s+WHERE\b", "INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA = DATABASE() AND"}}

    Public Property ConectionString As String

    Public Function DataTable_Get(sSQL As String) As DataTable
        Dim dt As New DataTable
        Using oLigacao As New MySqlConnection(ConectionString), oAdaptador As New MySqlDataAdapter(SqlMariaDB(sSQL), oLigacao)
            oAdaptador.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Runs every statement in one transaction. On an error it rolls back and returns False.
    ''' </summary>
    Public Function ExecutaSqlEmTransacao(aSQL As List(Of String)) As Boolean
        Dim oTransacao As MySqlTransaction = Nothing
        Using oLigacao As New MySqlConnection(ConectionString)
            Try
                oLigacao.Open()
                oTransacao = oLigacao.BeginTransaction()
                For Each sSQL As String In aSQL
                    Using oComando As New MySqlCommand(SqlMariaDB(sSQL), oLigacao, oTransacao)
                        oComando.ExecuteNonQuery()
                    End Using
                Next
                oTransacao.Commit()
                Return True
            Catch ex As Exception
                oTransacao?.Rollback()
                Return False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' The statement with its T-SQL forms rewritten. Each literal is set aside as '0', '1', ...
    ''' while the forms are replaced, so that text inside quotes is never changed.
    ''' </summary>
    Private Shared Function SqlMariaDB(sSQL As String) As String
        Dim aLiterais As New List(Of String)
        Dim s As String = Regex.Replace(sSQL, "'(?:[^']|'')*'",
                                        Function(m)
                                            aLiterais.Add(m.Value)
                                            Return "'" & (aLiterais.Count - 1) & "'"
                                        End Function)
        For i As Integer = 0 To aFormas.GetUpperBound(0)
            s = Regex.Replace(s, aFormas(i, 0), aFormas(i, 1), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Next
        Return Regex.Replace(s, "'(\d+)'", Function(m) aLiterais(CInt(m.Groups(1).Value)))
    End Function

End Class
