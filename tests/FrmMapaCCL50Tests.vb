Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports ClosedXML.Excel
Imports MySqlConnector
Imports Syncfusion.GridHelperClasses
Imports Xunit

''' <summary>
''' The program's jobs, run through FrmMapaCCL50 on a database of the tests' own (contab_test on the
''' MariaDB server that stubs/services.sh starts), which the settings file points the form at.
''' </summary>
Public Class FrmMapaCCL50Tests

    ''' <summary>
    ''' No database is named here: Executa appends one, and an empty name lets CREATE DATABASE run
    ''' before the test database exists.
    ''' </summary>
    Private Const sLigacao As String = "Server=localhost;User ID=mapa;Password=mapa"
    Private Const sBaseDados As String = "contab_test"

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test starts from these same tables,
    ''' settings file and rows.
    ''' </summary>
    Public Sub New()
        Executa("", "CREATE DATABASE IF NOT EXISTS " & sBaseDados)
        For Each sTabela As String In File.ReadAllText(Path.Combine(RaizProjecto(), "stubs", "contab.sql")).Split(";"c)
            ' Only the pieces of contab.sql that hold a CREATE are run, one statement per piece
            ' split on semicolons.
            If sTabela.Contains("CREATE") Then Executa(sBaseDados, sTabela)
        Next
        ' Emptying the four tables first keeps rows from earlier tests, such as the 60 extra
        ' accounts, out of the next one.
        For Each sTabela As String In {"CCMov", "lnMov", "Conta", "CenCu"}
            Executa(sBaseDados, "DELETE FROM " & sTabela)
        Next

        ' The settings file that LigaBD reads, in the home folder that tests/run.sh gives the tests.
        Dim sIni As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\LORVENO\isiMapaCCL50.isi"
        Directory.CreateDirectory(Path.GetDirectoryName(sIni))
        File.WriteAllLines(sIni, {"[SQL]", "Servidor=localhost", "Username=mapa", "Password=mapa", "Empresa=" & sBaseDados})

        ' Centres 1 and 12 have no movements of their own; the report test expects them to carry
        ' the sums of centre 123, whose code begins with theirs.
        For Each sCentro As String In {"1", "12", "123", "2"}
            Executa(sBaseDados, "INSERT INTO CenCu VALUES (@p0, @p1)", sCentro, "Centro " & sCentro)
        Next
        For Each sConta As String In {"6221", "6222", "7111"}
            Executa(sBaseDados, "INSERT INTO Conta VALUES (@p0, @p1)", sConta, "Conta " & sConta)
        Next
        ' Movements 1 to 4 fall in March–April 2024 and movement 5 (1 May) does not, so for 3 to 4
        ' centre 123 has debits 100 + 50.50 = 150.50, credit 40 and balance 110.50, and centre 2
        ' has 30.
        Movimento(1, "2024-03-10", "123", "6221", "D", 100D)
        Movimento(2, "2024-03-20", "123", "6222", "D", 50.5D)
        Movimento(3, "2024-04-30", "123", "7111", "C", 40D)
        Movimento(4, "2024-04-05", "2", "6221", "D", 30D)
        Movimento(5, "2024-05-01", "123", "6221", "D", 999D)
    End Sub

    <Fact>
    Public Sub Arranque_LigaCriaATabelaFinalEPreencheOsSelectores()
        ' Dropping the table first makes the final assertion show that the form's load created it.
        Executa(sBaseDados, "DROP TABLE IF EXISTS isi_TempCCFinal")

        Using frm As FrmMapaCCL50 = AbreForm()
            Dim cbAno As ComboBox = Controlo(Of ComboBox)(frm, "cb_Ano")
            ' Range(2018, Year - 2016) runs from 2018 to the year after the current one: in 2024
            ' the count is 8, giving 2018 to 2025.
            Assert.Equal(Enumerable.Range(2018, Year(Now) - 2016).Select(Function(i) CStr(i)), cbAno.Items.Cast(Of Object).Select(Function(o) CStr(o)))
            Assert.Equal(CStr(Year(Now)), cbAno.Text)
            For Each sMes As String In {"cb_Mes_I", "Cb_Mes_F"}
                Assert.Equal(12, Controlo(Of ComboBox)(frm, sMes).Items.Count)
                ' Index 0 is January, so Month - 1 selects the current month.
                Assert.Equal(Month(Now) - 1, Controlo(Of ComboBox)(frm, sMes).SelectedIndex)
            Next
            Assert.StartsWith("Versão: ", Controlo(Of Label)(frm, "Label5").Text)
        End Using

        ' Throws when the load did not create the table.
        Executa(sBaseDados, "SELECT COUNT(*) FROM isi_TempCCFinal")
    End Sub

    <Fact>
    Public Sub Relatorio_SomaCentrosPorPrefixoContasEClasses()
        Using frm As FrmMapaCCL50 = AbreForm()
            Periodo(frm, 3, 4)
            ' The class totals sum the accounts sharing their first two digits: 62 is 6221 + 6222
            ' = 100 + 50.50 = 150.50, and 71 is 7111's credit of 40, balance -40. Rows of empty
            ' text and zeros separate the groups.
            Assert.Equal({"1|Centro 1|150.50|40.00|110.50",
                          "12|Centro 12|150.50|40.00|110.50",
                          "123|Centro 123|150.50|40.00|110.50",
                          "     6221|Conta 6221|100.00|0.00|100.00",
                          "     6222|Conta 6222|50.50|0.00|50.50",
                          "     7111|Conta 7111|0.00|40.00|-40.00",
                          "||0.00|0.00|0.00",
                          "     62|Total Classe      62|150.50|0.00|150.50",
                          "||0.00|0.00|0.00",
                          "||0.00|0.00|0.00",
                          "     71|Total Classe      71|0.00|40.00|-40.00",
                          "||0.00|0.00|0.00",
                          "2|Centro 2|30.00|0.00|30.00",
                          "     6221|Conta 6221|30.00|0.00|30.00",
                          "||0.00|0.00|0.00",
                          "     62|Total Classe      62|30.00|0.00|30.00",
                          "||0.00|0.00|0.00"}, Linhas(ConstroiRelatorio(frm)))
        End Using
    End Sub

    <Fact>
    Public Sub SoCentrosDeCusto_DeixaSoAsLinhasDosCentros()
        Using frm As FrmMapaCCL50 = AbreForm()
            Periodo(frm, 3, 4)
            ' The box is checked before the report is built, as ConstroiRelatorio runs every step
            ' again.
            Controlo(Of CheckBox)(frm, "Cb_CC").Checked = True
            Assert.Equal({"1|Centro 1|150.50|40.00|110.50",
                          "12|Centro 12|150.50|40.00|110.50",
                          "123|Centro 123|150.50|40.00|110.50",
                          "2|Centro 2|30.00|0.00|30.00"}, Linhas(ConstroiRelatorio(frm)))
        End Using
    End Sub

    <Fact>
    Public Sub PeriodoSemMovimentos_NaoDaRelatorio()
        Using frm As FrmMapaCCL50 = AbreForm()
            ' January to February holds no movements, which CCIntegradores reports by setting its
            ' argument to False.
            Periodo(frm, 1, 2)
            frm.GravaTabelaTemp()
            Dim bOk As Boolean = True
            frm.CCIntegradores(bOk)
            Assert.False(bOk)
        End Using
    End Sub

    <Fact>
    Public Sub Imprimir_PaginaORelatorioComCabecalhoERodapeEmCadaPagina()
        ' Sixty accounts, 6301 to 6360, with debits 1 to 60 on centre 123 in March, make the
        ' report longer than one printed page.
        For i As Integer = 1 To 60
            Executa(sBaseDados, "INSERT INTO Conta VALUES (@p0, @p1)", "63" & i.ToString("00"), "Conta extra " & i)
            Movimento(100 + i, "2024-03-15", "123", "63" & i.ToString("00"), "D", i)
        Next
        Dim aCabecalhos As New List(Of GridPrintHeaderFooterTemplateArgs)
        Dim aRodapes As New List(Of GridPrintHeaderFooterTemplateArgs)

        ' This Timer's Tick runs on the UI thread, so it fires inside the preview dialog's message
        ' loop while PerformClick is still waiting for that dialog to close.
        Using frm As FrmMapaCCL50 = AbreForm(), oRelogio As New Timer With {.Interval = 200}
            Periodo(frm, 3, 4)
            ' Imprimir opens its preview as a modal dialog: while it is open, its document is printed
            ' once more with handlers that note every page, and the dialog is closed.
            AddHandler oRelogio.Tick,
                Sub()
                    Dim dlg As PrintPreviewDialog = Application.OpenForms.OfType(Of PrintPreviewDialog).FirstOrDefault
                    ' The dialog may not be open yet; the timer keeps ticking until it is.
                    If dlg Is Nothing Then Return
                    oRelogio.Stop()
                    Dim pd As GridPrintDocumentAdv = dlg.Document
                    AddHandler pd.DrawGridPrintHeader, Sub(s, e) aCabecalhos.Add(e)
                    AddHandler pd.DrawGridPrintFooter, Sub(s, e) aRodapes.Add(e)
                    ' A PreviewPrintController renders the pages in memory, so this second Print
                    ' sends nothing to a printer.
                    pd.PrintController = New PreviewPrintController
                    ' Print raises OnBeginPrint again, so the page numbers noted here start from
                    ' 1.
                    pd.Print()
                    dlg.Close()
                End Sub
            oRelogio.Start()
            Controlo(Of Button)(frm, "Bt_Conf").PerformClick()
        End Using

        Dim iPaginas As Integer = aCabecalhos.Count
        Assert.True(iPaginas > 1)
        Assert.Equal(Enumerable.Range(1, iPaginas), aCabecalhos.Select(Function(e) e.PageNumber))
        Assert.Equal(Enumerable.Range(1, iPaginas), aRodapes.Select(Function(e) e.PageNumber))
        Assert.All(aCabecalhos.Concat(aRodapes), Sub(e) Assert.Equal(iPaginas, e.PageCount))
        ' The 100 and 40 are the header and footer heights that the form sets on the print
        ' document, from which the band rectangles are built.
        Assert.All(aCabecalhos, Sub(e) Assert.Equal(100, e.DrawRectangle.Height))
        Assert.All(aRodapes, Sub(e) Assert.Equal(40, e.DrawRectangle.Height))
    End Sub

    <Fact>
    Public Sub Excel_GravaTitulosColunasELinhasComFormatoAteAUltima()
        ' A new GUID name keeps runs from overwriting one another's workbooks.
        Dim sFicheiro As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xlsx")

        Using frm As FrmMapaCCL50 = AbreForm()
            Periodo(frm, 3, 4)
            Dim dt As DataTable = ConstroiRelatorio(frm)
            ' GravaExcel writes the table that ConstroiRelatorio stored in the form's
            ' dtDetalheImp.
            frm.GravaExcel(sFicheiro)

            Using oLivro As New XLWorkbook(sFicheiro)
                Dim oFolha As IXLWorksheet = oLivro.Worksheet(1)
                Assert.Equal("Mapa de Análise de Custos", oFolha.Cell("A1").GetString)
                Assert.Equal("Centros de Custo e Contas", oFolha.Cell("A2").GetString)
                Assert.Equal("Ano  2024", oFolha.Cell("A3").GetString)
                Assert.Equal("Março a Abril", oFolha.Cell("A5").GetString)
                ' The column headers sit on row 8 and the data starts on row 9, so the last data
                ' row is 8 + the row count.
                Assert.Equal({"Centro/Conta", "Descrição", "Débito", "Crédito", "Saldo"}, Enumerable.Range(1, 5).Select(Function(c) oFolha.Cell(8, c).GetString))
                Assert.Equal(Linhas(dt), Enumerable.Range(9, dt.Rows.Count).Select(
                    Function(r) String.Join("|", oFolha.Cell(r, 1).GetString, oFolha.Cell(r, 2).GetString,
                                            oFolha.Cell(r, 3).GetDouble.ToString("0.00", CultureInfo.InvariantCulture),
                                            oFolha.Cell(r, 4).GetDouble.ToString("0.00", CultureInfo.InvariantCulture),
                                            oFolha.Cell(r, 5).GetDouble.ToString("0.00", CultureInfo.InvariantCulture))))
                Dim iUltima As Integer = 8 + dt.Rows.Count
                For Each sColuna As String In {"C", "D", "E"}
                    ' The format is checked on the last row so that formatting is known to reach
                    ' the end of the data.
                    Assert.Equal("### ### ##0.00;-### ### ##0.00;;@", oFolha.Cell(sColuna & iUltima).Style.NumberFormat.Format)
                Next
            End Using

            ' Rebuilding with only the centres and saving over the same file must change the
            ' subtitle in A2.
            Controlo(Of CheckBox)(frm, "Cb_CC").Checked = True
            ConstroiRelatorio(frm)
            frm.GravaExcel(sFicheiro)
            Using oLivro As New XLWorkbook(sFicheiro)
                Assert.Equal("Centros de Custo", oLivro.Worksheet(1).Cell("A2").GetString)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The form as the program shows it: its Load reads the settings file and connects.
    ''' </summary>
    Private Shared Function AbreForm() As FrmMapaCCL50
        Dim frm As New FrmMapaCCL50
        ' Show raises the form's Load, which reads the settings file written in the constructor;
        ' callers dispose the form through Using.
        frm.Show()
        Return frm
    End Function

    Private Shared Function Controlo(Of T As Control)(frm As Form, sNome As String) As T
        ' Find searches nested containers too; Single throws when the name is missing or appears
        ' more than once.
        Return DirectCast(frm.Controls.Find(sNome, True).Single, T)
    End Function

    Private Shared Sub Periodo(frm As FrmMapaCCL50, iMesInicio As Integer, iMesFim As Integer)
        ' The year is given as a Short, because a boxed Integer 2024 would not equal a boxed Short
        ' item.
        Controlo(Of ComboBox)(frm, "cb_Ano").SelectedItem = CShort(2024)
        Controlo(Of ComboBox)(frm, "cb_Mes_I").SelectedIndex = iMesInicio - 1
        Controlo(Of ComboBox)(frm, "Cb_Mes_F").SelectedIndex = iMesFim - 1
    End Sub

    ''' <summary>
    ''' The steps that Imprimir and Excel take to build the report, which the form then keeps for
    ''' printing and for GravaExcel.
    ''' </summary>
    Private Shared Function ConstroiRelatorio(frm As FrmMapaCCL50) As DataTable
        ' The order matters: the temporary table feeds CCIntegradores, whose flag must come back
        ' True before the final table is written and read back.
        frm.GravaTabelaTemp()
        Dim bOk As Boolean
        frm.CCIntegradores(bOk)
        Assert.True(bOk)
        frm.GravaTabelaFinal()
        Dim dt As DataTable = New CL_Dados().LerFinal
        ' The private field is set through reflection; if it were renamed, GetField would return
        ' Nothing and SetValue would throw.
        GetType(FrmMapaCCL50).GetField("dtDetalheImp", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frm, dt)
        Return dt
    End Function

    Private Shared Function Linhas(dt As DataTable) As IEnumerable(Of String)
        ' Amounts are printed as "0.00" in the invariant culture so the expected strings do not
        ' depend on the machine's culture.
        Return dt.Rows.Cast(Of DataRow).Select(
            Function(r) String.Join("|", r(0), r(1), CDec(r(2)).ToString("0.00", CultureInfo.InvariantCulture),
                                    CDec(r(3)).ToString("0.00", CultureInfo.InvariantCulture), CDec(r(4)).ToString("0.00", CultureInfo.InvariantCulture))).ToList
    End Function

    Private Shared Sub Movimento(iReg As Integer, sData As String, sCentro As String, sConta As String, sDC As String, dValor As Decimal)
        ' Each movement is one lnMov row carrying the date and one CCMov row with the same
        ' register number holding centre, account, side and value.
        Executa(sBaseDados, "INSERT INTO lnMov VALUES (@p0, 1, @p1)", iReg, sData)
        Executa(sBaseDados, "INSERT INTO CCMov VALUES (@p0, 1, @p1, @p2, @p3, @p4)", iReg, sCentro, sConta, sDC, dValor)
    End Sub

    Private Shared Sub Executa(sBase As String, sSQL As String, ParamArray aValores() As Object)
        Using oLigacao As New MySqlConnection(sLigacao & ";Database=" & sBase), oComando As New MySqlCommand(sSQL, oLigacao)
            For i As Integer = 0 To aValores.Length - 1
                ' Values bind in order to @p0, @p1, ..., matching the names used in the
                ' statements.
                oComando.Parameters.AddWithValue("@p" & i, aValores(i))
            Next
            oLigacao.Open()
            oComando.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function RaizProjecto() As String
        Dim sPasta As String = AppDomain.CurrentDomain.BaseDirectory
        ' The search climbs from the build output folder to the first folder that holds stubs,
        ' which is taken as the project root.
        Do Until Directory.Exists(Path.Combine(sPasta, "stubs"))
            sPasta = Path.GetDirectoryName(sPasta.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return sPasta
    End Function

End Class
