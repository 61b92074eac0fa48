Imports System.IO
Imports MySqlConnector

' Stand-in for the company library's Base class: creates folders, and asks for, stores and opens
' the connection to the database, here a MariaDB server reached through MySqlConnector.
Public Class Base

    Private Shared ReadOnly aChaves() As String = {"Servidor", "Username", "Password", "Empresa"}

    Public Sub Directoria_Criar(sDirectoria As String)
        Directory.CreateDirectory(sDirectoria)
    End Sub

    ''' <summary>
    ''' Asks for server, user, password and database until they open a connection, then writes them
    ''' to section [SQL] of the ini file. True on OK, False on Cancel.
    ''' </summary>
    Public Function Ligacaodados_Criar(sFicheiroIni As String) As Boolean

        Dim aTitulos() As String = {"Servidor", "Utilizador", "Password", "Base de dados"}
        Dim oIni As New ini With {.FicheiroIni = sFicheiroIni}
        Dim aTextos(3) As TextBox

        Using frm As New Form With {.Text = "Ligação à base de dados", .FormBorderStyle = FormBorderStyle.FixedDialog,
                                    .StartPosition = FormStartPosition.CenterScreen, .MaximizeBox = False,
                                    .MinimizeBox = False, .ClientSize = New Size(310, 165)}
            For i As Integer = 0 To 3
                frm.Controls.Add(New Label With {.Text = aTitulos(i), .AutoSize = True, .Location = New Point(10, 15 + i * 30)})
                aTextos(i) = New TextBox With {.Name = aChaves(i), .Text = oIni.Ler("SQL", aChaves(i)),
                                               .Location = New Point(105, 12 + i * 30), .Width = 195}
                frm.Controls.Add(aTextos(i))
            Next
            aTextos(2).UseSystemPasswordChar = True

            Dim btOk As New Button With {.Text = "OK", .Location = New Point(144, 132)}
            Dim btCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel, .Location = New Point(225, 132)}
            frm.Controls.AddRange({btOk, btCancelar})
            frm.AcceptButton = btOk
            frm.CancelButton = btCancelar

            AddHandler btOk.Click,
                Sub()
                    Dim sErro As String = ErroLigacao(TextoLigacao(aTextos(0).Text, aTextos(1).Text, aTextos(2).Text, aTextos(3).Text))
                    If sErro <> "" Then
                        MsgBox("Não foi possível ligar à base de dados:" & vbCrLf & sErro, MsgBoxStyle.Exclamation, frm.Text)
                        Exit Sub
                    End If

                    Directory.CreateDirectory(Path.GetDirectoryName(sFicheiroIni))
                    File.WriteAllLines(sFicheiroIni, {"[SQL]"}.Concat(aTextos.Select(Function(t) t.Name & "=" & t.Text)))
                    frm.DialogResult = DialogResult.OK
                End Sub

            Return frm.ShowDialog() = DialogResult.OK
        End Using

    End Function

    ''' <summary>
    ''' Reads the connection settings from the ini file, hands them back with their connection
    ''' string, and tells whether that connection opens.
    ''' </summary>
    Public Function LigacaoBaseDados(ByRef sConnectionString As String, ByRef sServidor As String, ByRef sSqlUser As String,
                                     ByRef sSqlPassword As String, ByRef sBaseDados As String, sFicheiroIni As String) As Boolean

        Dim oIni As New ini With {.FicheiroIni = sFicheiroIni}
        sServidor = oIni.Ler("SQL", "Servidor")
        sSqlUser = oIni.Ler("SQL", "Username")
        sSqlPassword = oIni.Ler("SQL", "Password")
        sBaseDados = oIni.Ler("SQL", "Empresa")
        sConnectionString = TextoLigacao(sServidor, sSqlUser, sSqlPassword, sBaseDados)

        Return ErroLigacao(sConnectionString) = ""

    End Function

    ''' <summary>
    ''' "" when the connection opens, else the reason it does not.
    ''' </summary>
    Private Shared Function ErroLigacao(sConnectionString As String) As String
        Try
            Using oLigacao As New MySqlConnection(sConnectionString)
                oLigacao.Open()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Private Shared Function TextoLigacao(sServidor As String, sSqlUser As String, sSqlPassword As String, sBaseDados As String) As String
        Return New MySqlConnectionStringBuilder With {.Server = sServidor, .UserID = sSqlUser, .Password = sSqlPassword, .Database = sBaseDados}.ConnectionString
    End Function

End Class
