' Builds a cost-analysis report for a range of months in one year, either by cost centre alone or
' by cost centre and account, and shows it as a print preview or writes it to an Excel workbook.
' On load, the form reads or creates the SQL connection settings in an ini file and stores them in
' the shared Variaveis.mySession, then resets its selectors. The confirm and Excel buttons run the
' same steps in order: GravaTabelaTemp loads movements for the chosen dates, CCIntegradores adds
' parent-centre, centre-total and class-total rows, and GravaTabelaFinal flattens them into
' ordered report lines. Those lines are read into dtDetalheImp, which both the grid printout and
' the Excel writer use. After each run, the cancel handler resets the selectors, so anything that
' reads the combo texts must run before that reset.
Imports System.IO
Imports System.Drawing.Printing

Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.GridHelperClasses
Imports Syncfusion.Drawing
Imports Syncfusion.XlsIO


Public Class FrmMapaCCL50

    ''' <summary>
    ''' Data-access object used for every table read and write on this form; the report tables it
    ''' fills are shared state between the steps of one run.
    ''' </summary>
    Dim oDados As New CL_Dados
    ''' <summary>
    ''' Set by the cancel, exit and closing paths and never reset to False here.
    ''' </summary>
    Dim myQueroSair As Boolean = False
    Dim LstMeses_I As New DataTable
    ''' <summary>
    ''' Portuguese month names, indexed 0 to 11; Limpar fills them before the month combos are
    ''' rebuilt from them.
    ''' </summary>
    Dim sMeses(11) As String
    ''' <summary>
    ''' True only while a month combo list is being rebuilt, and cleared in a Finally block even if
    ''' the rebuild fails.
    ''' </summary>
    Dim mLoadingMeses As Boolean
    Dim mLoadingAnos As Boolean
    ''' <summary>
    ''' Final report lines read back from oDados.LerFinal; they feed both the grid used for printing
    ''' and the Excel export.
    ''' </summary>
    Dim dtDetalheImp As DataTable


    Private Sub FrmMapaCCL50_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' The connection must be set up first, because CriaTabela and every later oDados call
        ' depend on the session it fills.
        LigaBD()


        CriaTabela()

        ' Integer division centres the form in the screen's working area, for example a 1040-pixel
        ' area and a 600-pixel form give a top of 520 - 300 = 220.
        Me.Top = My.Computer.Screen.WorkingArea.Height \ 2 - Me.Height \ 2
        Me.Left = My.Computer.Screen.WorkingArea.Width \ 2 - Me.Width \ 2
        Call Limpar()

        Label5.Text = "Versão: " & My.Application.Info.Version.ToString

    End Sub

    Private Sub LigaBD()

        Dim sFicheiroIni As String = String.Empty

        ' Lets the form's KeyDown handler see Enter and Escape before the focused control does.
        Me.KeyPreview = True

        '---------------------------------------------------------------------
        'CRIAR DIRECTORIA DE SUPORTE DOS FICHEIROS LOCAIS, LOG'S E DEFINIÇÕES
        '---------------------------------------------------------------------
        Dim myBaseDirectoria As New Geral.Base
        ' Makes sure the per-user folder that holds the ini file exists before the ini path is
        ' used.
        Call myBaseDirectoria.Directoria_Criar(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Lorveno")
        myBaseDirectoria = Nothing

        'NOME DO FICHEIRO DE CONFIGURACAO
        sFicheiroIni = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\LORVENO\isiMapaCCL50.isi"

        'CRIAR A CLASSE DE SESSAO
        Variaveis.mySession = New cl_sessao

        With Variaveis.mySession
            'ESCREVER E GRAVAR A DIRECTORIA DE SUPORTE DOS FICHEIROS LOCAIS, LOG'S E DEFINIÇÕES
            .FicheiroIni = sFicheiroIni
        End With

        '-----------------------------------------------------------
        'GRAVAR A LIGACAO DO FICHEIRO INI
        '-----------------------------------------------------------

        Dim sConnectionString As String = String.Empty
        Dim sServidor As String = String.Empty
        Dim sSqlUser As String = String.Empty
        Dim sSqlPassword As String = String.Empty
        Dim sBaseDados As String = String.Empty

        Dim myIni As New Geral.ini

        myIni.FicheiroIni = sFicheiroIni
        ' Asks for the connection data when the ini file is missing, or when any one of the
        ' server, username, password or database keys is empty; if Ligacaodados_Criar returns
        ' False, End stops the whole application at once.
        If File.Exists(Variaveis.mySession.FicheiroIni) = False Then
            Dim myBaseLig As New Geral.Base
            If myBaseLig.Ligacaodados_Criar(Variaveis.mySession.FicheiroIni) = False Then
                myBaseLig = Nothing
                End
            End If
        Else
            If myIni.Ler("SQL", "Servidor") = "" Or myIni.Ler("Sql", "Username") = "" Or myIni.Ler("Sql", "Password") = "" Or myIni.Ler("Sql", "Empresa") = "" Then
                Dim myBaseLig As New Geral.Base
                If myBaseLig.Ligacaodados_Criar(Variaveis.mySession.FicheiroIni) = False Then
                    myBaseLig = Nothing
                    End
                End If
            End If
        End If


        Dim IBase As New Geral.Base
        ' LigacaoBaseDados fills the five strings by reference; only on success are they copied
        ' into the session, and the session's ini path is then replaced by a file under the PUBLIC
        ' folder.
        If IBase.LigacaoBaseDados(sConnectionString, sServidor, sSqlUser, sSqlPassword, sBaseDados, Variaveis.mySession.FicheiroIni) Then
            With Variaveis.mySession
                .ConnectionString = sConnectionString
                .Servidor = sServidor
                .SqlUser = sSqlUser
                .SqlPassword = sSqlPassword
                .NomeBaseDados = sBaseDados
                .FicheiroIni = Environment.GetEnvironmentVariable("PUBLIC") & "\LORVENO\isiSepaSlr.isi"
            End With
        End If
        IBase = Nothing

        Dim mySistema As New Geral.Sistema

        mySistema = Nothing

    End Sub

    Public Sub CriaTabela()
        ' CriaTabela runs only when ExisteTabela returns True.
        If oDados.ExisteTabela() Then
            oDados.CriaTabela()
        End If
    End Sub

    Public Sub Limpar()

        ' The month names must be set before the month combos are refreshed, because each refresh
        ' copies sMeses into its list.
        cb_Ano_Refresh()

        sMeses(0) = "Janeiro"
        sMeses(1) = "Fevereiro"
        sMeses(2) = "Março"
        sMeses(3) = "Abril"
        sMeses(4) = "Maio"
        sMeses(5) = "Junho"
        sMeses(6) = "Julho"
        sMeses(7) = "Agosto"
        sMeses(8) = "Setembro"
        sMeses(9) = "Outubro"
        sMeses(10) = "Novembro"
        sMeses(11) = "Dezembro"

        cb_Mes_I_Refresh()
        cb_Mes_F_Refresh()

        ' Unticking this box returns the report to centres and accounts, which also sets the
        ' header text used for the print and for Excel.
        Cb_CC.Checked = False

    End Sub

    Private Sub Bt_Conf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_Conf.Click

        ' The steps must run in this order, because each one reads the temporary table left by the
        ' step before it; bOk is False only when the first read of the temporary table finds no
        ' centres.
        GravaTabelaTemp()
        Dim bOk As Boolean
        CCIntegradores(bOk)
        If bOk Then
            GravaTabelaFinal()
            dtDetalheImp = oDados.LerFinal
            CarregaGrelhaImp()
            ' Mode 1 opens a modal preview, so printing ends before the reset below clears the
            ' year and month choices shown in the header.
            Call Print_MBA(1)

        Else
            MsgBox("Não existe informação para as condições solicitadas!", MsgBoxStyle.Information, sNomeAplicacao)
        End If

        ' Resets the year, months and the centre checkbox after every run, whether or not any data
        ' was found.
        Call Bt_cancelar_Click(sender, e)

    End Sub

    Private Sub Bt_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_cancelar.Click
        myQueroSair = True
        Call Limpar()
    End Sub

    Private Sub Bt_sair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_sair.Click
        myQueroSair = True

        Me.Close()
    End Sub

    Private Sub FrmMapaCCL50_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        myQueroSair = True
        ' Closing is never cancelled here.
        e.Cancel = False
    End Sub

    Private Sub FrmMapaCCL50_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Enter moves focus forward and Escape moves it back (Shift+Tab); SuppressKeyPress keeps
        ' the key itself from reaching the control.
        If e.KeyData = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send("{TAB}")
        End If

        If e.KeyData = Keys.Escape Then
            e.SuppressKeyPress = True
            SendKeys.Send("+{TAB}")
        End If

    End Sub

    Public Sub GravaTabelaTemp()

        Dim dData_IniI As Date
        Dim dData_FimI As Date

        Dim sData_IniI As String
        Dim sData_FimI As String

        Call oDados.ApagaTabelaTemp


        '####################################################
        '# CARREGA AS VARIAVEIS COM AS DATAS DE INICIO/FIM
        '####################################################

        dData_IniI = "01-" & Microsoft.VisualBasic.Right("00" & cb_Mes_I.SelectedIndex + 1, 2) & "-" & cb_Ano.SelectedItem

        ' December is written out as the 31st; any other month takes the first day of the next
        ' month and steps back one day, so May (index 4) gives "01-6-2024", which becomes 31 May
        ' 2024.
        If Cb_Mes_F.SelectedIndex + 1 = 12 Then
            dData_FimI = "31-12-" & cb_Ano.SelectedItem
        Else
            dData_FimI = "01-" & Microsoft.VisualBasic.Right(Cb_Mes_F.SelectedIndex + 2, 2) & "-" & cb_Ano.SelectedItem
            dData_FimI = DateAdd("d", -1, dData_FimI)
        End If

        '####################################################
        '# FORMATA EM TEXTO AS DATAS DE INICIO/FIM NO FORMATO POR EXTENSO
        '####################################################

        sData_IniI = Format(dData_IniI, "yyyy-MM-dd")
        ' The yyyy-MM-dd text form is passed to the data layer, which removes the old temporary
        ' rows before this call and then fills the table for the range.
        sData_FimI = Format(dData_FimI, "yyyy-MM-dd")

        Call oDados.GravaTabelaTemp(sData_IniI, sData_FimI)


    End Sub

    ''' <summary>
    ''' Works only on the temporary table: it first adds missing parent centres, then rolls amounts
    ''' up into them, and then writes centre totals and class totals; bOk reports whether there was
    ''' any data at all.
    ''' </summary>
    Public Sub CCIntegradores(ByRef bOk As Boolean)

        Dim sCC As String
        Dim sCItem As String

        Dim Rec_Temp As DataTable
        Dim Rec_CC As DataTable
        Dim Rec_Mov As DataTable

        Dim fValorD As Decimal
        Dim fValorC As Decimal

        bOk = True

        '''''''''''''''''''''''''''''''''''''''
        'necessário criar a CC de integração
        '2023-10-03
        '''''''''''''''''''''''''''''''''''''''

        Rec_Temp = oDados.LerCCTempCC

        If Rec_Temp.Rows.Count > 0 Then
            For Each row As DataRow In Rec_Temp.Rows

                sCC = row("CCeCu1")
                ' Each proper prefix of a centre code is tried as a parent centre, so "1234" tries
                ' "1", "12" and "123", while a one-character code tries none.
                For idx As Integer = 1 To Len(sCC) - 1

                    sCItem = Mid(sCC, 1, idx)

                    Rec_CC = oDados.LerCC(sCItem)
                    ' A prefix is added only if it exists as a centre and has no rows yet, so a
                    ' parent shared by many children is written once.
                    If Rec_CC.Rows.Count > 0 Then
                        Rec_Mov = oDados.LerMov(sCItem)
                        If Rec_Mov.Rows.Count = 0 Then
                            oDados.GravaCCTemp(sCItem, Rec_CC.Rows(0).Item("Descr"))
                        End If
                    End If
                Next
            Next
        Else
            bOk = False
            Exit Sub
        End If

        '==========================================================================
        Rec_Temp = oDados.LerValores_M

        If Rec_Temp.Rows.Count > 0 Then
            For Each row As DataRow In Rec_Temp.Rows

                sCC = row("CCeCu1")
                ' The same prefixes receive this row's amounts, which are added to whatever the
                ' parent row already holds and written back; for example, a parent with a debit of
                ' 100 and a child row with a debit of 50 becomes 150, and a later child adds more.
                For idx As Integer = 1 To Len(sCC) - 1

                    sCItem = Mid(sCC, 1, idx)

                    ' Prefixes with no parent row from the first pass are skipped, so their
                    ' amounts are not rolled up anywhere.
                    Rec_CC = oDados.LerCC_O(sCItem)
                    If Rec_CC.Rows.Count > 0 Then
                        fValorD = Rec_CC.Rows(0).Item("ValorD") + row("ValorD")
                        fValorC = Rec_CC.Rows(0).Item("ValorC") + row("ValorC")
                        oDados.GravaValores_O(sCItem, fValorD, fValorC)
                    End If
                Next
            Next
        End If

        '==========================================================================

        Rec_Temp = oDados.LerValoresTempTodos

        If Rec_Temp.Rows.Count > 0 Then
            For Each row As DataRow In Rec_Temp.Rows

                ' Each centre's summed movement rows become its total row ('C'), with its
                ' description and both amounts.
                oDados.GravaValores_C(row("CCeCU1"), row("DescrCC"), row("ValorD"), row("ValorC"))

            Next
        End If

        '====================================================================

        Rec_Temp = oDados.LerClasses

        If Rec_Temp.Rows.Count > 0 Then
            For Each row As DataRow In Rec_Temp.Rows

                ' Class totals are summed from the movement rows ('M') alone, so the roll-up and
                ' total rows written above are not counted in them.
                oDados.GravaClasse(row("CCeCU1"), row("Classe"), row("ValorD"), row("ValorC"))

            Next
        End If

    End Sub

    ''' <summary>
    ''' Rewrites the final table from the temporary rows in the order LerTempTodos returns them,
    ''' giving each written line the next Ordem number so that the print and Excel order match this
    ''' loop.
    ''' </summary>
    Public Sub GravaTabelaFinal()

        Dim Cc As String
        Dim Descricao As String

        Dim Rec As DataTable
        Dim fValorD As Decimal
        Dim fValorC As Decimal

        ' Ordem is a Short, so the numbering stops working above 32767 lines.
        Dim Ordem As Short = 0

        'chave que vai servir para a ordem do key da table final
        'servirá para totais de classe
        Dim LastKey As String = "AA"

        Call oDados.ApagaTabelaFinal

        Rec = oDados.LerTempTodos

        If Rec.Rows.Count > 0 Then
            For Each row As DataRow In Rec.Rows

                Dim Mov As Object = row("Mov")

                ' Centre rows ('O' roll-ups and 'C' totals) keep their code and description, cut
                ' to 20 and 80 characters for the final columns.
                If Mov = "O" OrElse Mov = "C" Then

                    fValorD = row("ValorD")
                    fValorC = row("ValorC")

                    Ordem = Ordem + 1

                    Dim CC1 As String
                    Dim DescrCC1 As String

                    CC1 = row("CCeCu1")
                    DescrCC1 = row("DescrCC")

                    oDados.GravaFinal(Mid(CC1, 1, 20), Mid(DescrCC1, 1, 80), fValorD, fValorC, Ordem)

                ElseIf Mov = "T" Then

                    Ordem = Ordem + 1

                    fValorD = 0
                    fValorC = 0

                    Cc = ""
                    Descricao = ""

                    oDados.GravaFinal(Mid(Cc, 1, 20), Mid(Descricao, 1, 80), fValorD, fValorC, Ordem)


                    fValorD = row("ValorD")
                    fValorC = row("ValorC")

                    Ordem = Ordem + 1

                    ' The five leading spaces indent accounts under their centre; because the
                    ' description reuses the padded code, account "62" gives "Total Classe"
                    ' followed by six spaces and then "62".
                    Cc = "     " & row("CConta")
                    Descricao = "Total Classe " & Cc

                    oDados.GravaFinal(Mid(Cc, 1, 20), Mid(Descricao, 1, 80), fValorD, fValorC, Ordem)

                    Ordem = Ordem + 1

                    fValorD = 0
                    fValorC = 0

                    Cc = ""
                    Descricao = ""

                    oDados.GravaFinal(Mid(Cc, 1, 20), Mid(Descricao, 1, 80), fValorD, fValorC, Ordem)

                ElseIf Mov = "M" Then

                    fValorD = row("ValorD")
                    fValorC = row("ValorC")

                    Ordem = Ordem + 1

                    Cc = "     " & row("CConta")
                    Descricao = row("DescrConta")

                    oDados.GravaFinal(Mid(Cc, 1, 20), Mid(Descricao, 1, 80), fValorD, fValorC, Ordem)

                End If

            Next

            'Remover CC com o nome de "CC de Integração"
            If Cb_CC.Checked Then
                Call oDados.ApagaCC
            End If

        End If


    End Sub

    Private Sub cb_Mes_I_Refresh()

        mLoadingMeses = True

        Try
            cb_Mes_I.Items.Clear()
            For idx As Short = 0 To 11
                Call cb_Mes_I.Items.Add(sMeses(idx))
            Next

            ' Both month combos start on the current month, so by default the report covers that
            ' single month.
            cb_Mes_I.SelectedIndex = Month(Now) - 1

        Catch ex As Exception

        Finally
            mLoadingMeses = False
        End Try

    End Sub

    Private Sub cb_Mes_F_Refresh()

        mLoadingMeses = True

        Try
            Cb_Mes_F.Items.Clear()
            For idx As Short = 0 To 11
                Call Cb_Mes_F.Items.Add(sMeses(idx))
            Next

            Cb_Mes_F.SelectedIndex = Month(Now) - 1

        Catch ex As Exception

        Finally
            mLoadingMeses = False
        End Try

    End Sub

    Private Sub cb_Ano_Refresh()

        mLoadingAnos = True

        Try

            cb_Ano.Items.Clear()
            ' The years run from 2018 to next year, and the index selects the current one; in 2025
            ' the list is 2018 to 2026 and index 7 picks 2025.
            For idx As Short = 2018 To Year(Now) + 1
                Call cb_Ano.Items.Add(idx)
            Next
            cb_Ano.SelectedIndex = Year(Now) - 2018


        Catch ex As Exception

        Finally
            mLoadingAnos = False
        End Try

    End Sub


    Public Sub CarregaGrelhaImp()
        Call ActGrelhaImp(True, True, True)
        Call ActGrelhaImpCampos()
    End Sub

    ''' <summary>
    ''' Only sets the grid's look and its edit, add and remove rights; the data and columns are set
    ''' in ActGrelhaImpCampos, which must run after it.
    ''' </summary>
    Public Sub ActGrelhaImp(ByVal bPodeAdicionar As Boolean, ByVal bPodeApagar As Boolean, ByVal bPodeEditar As Boolean)

        With Grid
            .GridVisualStyles = Syncfusion.Windows.Forms.GridVisualStyles.Office2016Colorful
            .EnableAutoSize = True
            .Table.DefaultRecordRowHeight = 20
            .AllowedOptimizations = Syncfusion.Grouping.EngineOptimizations.DisableCounters
            .TableOptions.AllowSortColumns = True
            .TableOptions.ListBoxSelectionMode = SelectionMode.One
            .TableDescriptor.AllowEdit = bPodeEditar
            .TableDescriptor.AllowNew = bPodeAdicionar
            .TableDescriptor.AllowRemove = bPodeApagar
            .TopLevelGroupOptions.ShowCaption = False
            .GridGroupDropArea.Visible = False
            .BorderStyle = BorderStyle.None

        End With

    End Sub

    Public Sub ActGrelhaImpCampos()

        With Grid
            ' The column names below must match those in the table from LerFinal, because
            ' Columns.Item looks each one up by name.
            .DataSource = dtDetalheImp

            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.Blue
            .TopLevelGroupOptions.ShowCaption = False
            .TableDescriptor.GroupedColumns = Nothing

            .TableDescriptor.Columns.Item("Centro/Conta").Width = 100
            .TableDescriptor.Columns.Item("Centro/Conta").HeaderText = "Centro/Conta"
            .TableDescriptor.Columns.Item("Centro/Conta").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns.Item("Centro/Conta").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns.Item("Descrição").Width = 300
            .TableDescriptor.Columns.Item("Descrição").HeaderText = "Descrição"
            .TableDescriptor.Columns.Item("Descrição").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns.Item("Descrição").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns.Item("Débito").Width = 110
            .TableDescriptor.Columns.Item("Débito").HeaderText = "Débito"
            .TableDescriptor.Columns.Item("Débito").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns.Item("Débito").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' In this .NET format the empty second section lets non-zero values use the first
            ' pattern, and the third section shows zero as a space, so blank separator lines and
            ' zero amounts print empty.
            .TableDescriptor.Columns.Item("Débito").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"

            .TableDescriptor.Columns.Item("Crédito").Width = 110
            .TableDescriptor.Columns.Item("Crédito").HeaderText = "Crédito"
            .TableDescriptor.Columns.Item("Crédito").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns.Item("Crédito").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns.Item("Crédito").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"

            .TableDescriptor.Columns.Item("Saldo").Width = 110
            .TableDescriptor.Columns.Item("Saldo").HeaderText = "Saldo"
            .TableDescriptor.Columns.Item("Saldo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns.Item("Saldo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns.Item("Saldo").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"

            .TableModel.Properties.BlackWhite = True
            .TableDescriptor.SummaryRows = Nothing

        End With
    End Sub

    ''' <summary>
    ''' Builds a print document from the grid's current contents, with 100 points reserved for the
    ''' header and 40 for the footer; mode 1 opens a maximised preview, and any other mode shows the
    ''' printer dialog and prints only on OK.
    ''' </summary>
    Public Sub Print_MBA(ByVal iModo As Integer)

        Dim pd As New GridPrintDocumentAdv(Grid.TableControl)

        pd.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(25, 25, 25, 25)

        ' The handlers are attached to a new document each time, so each print gets a single
        ' header and footer.
        AddHandler pd.DrawGridPrintHeader, AddressOf Pd_DrawGridPrintHeader
        AddHandler pd.DrawGridPrintFooter, AddressOf Pd_DrawGridPrintFooter

        pd.HeaderHeight = 100
        pd.FooterHeight = 40

        If iModo = 1 Then

            Dim oPrintView As PrintPreviewDialog = New PrintPreviewDialog
            oPrintView.Document = pd
            oPrintView.WindowState = FormWindowState.Maximized
            Call oPrintView.ShowDialog()
        Else

            Dim oPrintDia As PrintDialog = New PrintDialog
            oPrintDia.Document = pd

            If oPrintDia.ShowDialog = DialogResult.OK Then
                Call pd.Print()
            End If
        End If

    End Sub

    Private Sub Pd_DrawGridPrintHeader(ByVal sender As Object, ByVal e As GridPrintHeaderFooterTemplateArgs)

        'mapa de custos
        'de 2020-03 a 2020-05
        'por conta, por cc

        Dim rect As Rectangle = e.DrawRectangle

        Dim captionColor As Color = Color.Black

        Dim oBrush As SolidBrush = New SolidBrush(captionColor)

        Dim captionFontObj As Font = New Font("Arial", 14, FontStyle.Bold)

        Dim captionFormat As StringFormat = New StringFormat()

        Dim sTexto As String = ""
        Dim sTexto1 As String = ""
        captionFormat.Alignment = StringAlignment.Center
        captionFormat.LineAlignment = StringAlignment.Near

        ' The subtitle follows the centre-only checkbox, matching the rows that GravaTabelaFinal
        ' kept.
        If Cb_CC.Checked Then
            sTexto1 = "Mapa de Análise de Custos" & vbCrLf & "Centros de Custo" & vbCrLf
        Else
            sTexto1 = "Mapa de Análise de Custos" & vbCrLf & "Centros de Custo e Contas" & vbCrLf
        End If

        ' The year and month texts are read from the combos at draw time, so they show the choices
        ' in force when the preview is drawn.
        sTexto = sTexto1 & "Ano  " & cb_Ano.Text & vbCrLf & cb_Mes_I.Text & " a " & Cb_Mes_F.Text
        e.Graphics.DrawString(sTexto, captionFontObj, oBrush, New RectangleF(rect.Location.X + 10, rect.Location.Y + 10, e.DrawRectangle.Width, e.DrawRectangle.Height), captionFormat)
        captionFontObj.Dispose()
        captionFormat.Dispose()
        oBrush.Dispose()

    End Sub

    Private Sub Pd_DrawGridPrintFooter(ByVal sender As Object, ByVal e As GridPrintHeaderFooterTemplateArgs)

        Dim rect As Rectangle = e.DrawRectangle

        Dim footerFormat As StringFormat = New StringFormat()
        footerFormat.LineAlignment = StringAlignment.Center
        footerFormat.Alignment = StringAlignment.Center

        Dim fnt As Font = New Font("Arial", 8)

        Dim brush As SolidBrush = New SolidBrush(Color.Black)

        ' The page number and page count come from the print arguments for each page, giving a
        ' result such as "Pág. 2 de 5".
        e.Graphics.DrawString(String.Format("Pág. {0} de {1}", e.PageNumber, e.PageCount), fnt, brush, GridUtil.CenterPoint(rect), footerFormat)

        footerFormat.LineAlignment = StringAlignment.Far
        footerFormat.Alignment = StringAlignment.Far

        ' The print date and time are drawn at the bottom right, taken at the moment each page is
        ' drawn.
        e.Graphics.DrawString(String.Format("Data: {0}", Date.Now), fnt, brush, New Point(rect.Right - 100, rect.Bottom - 20), footerFormat)

        footerFormat.Dispose()
        fnt.Dispose()
        brush.Dispose()


    End Sub


    Private Sub bt_Excel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Excel.Click

        GravaTabelaTemp()

        Dim bOk As Boolean
        CCIntegradores(bOk)
        If bOk Then
            GravaTabelaFinal()
            dtDetalheImp = oDados.LerFinal

            Dim sFichExcel As String
            ' OpenFile_Excel returns Nothing when the dialog is cancelled, and in VB Nothing
            ' compares equal to "", so nothing is written or opened.
            sFichExcel = OpenFile_Excel()
            If sFichExcel <> "" Then
                Call GravaExcel(sFichExcel)
                ' Opens the saved file with the program the system links to it.
                Process.Start(sFichExcel, 1)
            End If
        Else
            MsgBox("Não existe informação para as condições solicitadas!", MsgBoxStyle.Information, sNomeAplicacao)
        End If

        Call Bt_cancelar_Click(sender, e)

    End Sub

    Public Function OpenFile_Excel() As String

        Dim fd As OpenFileDialog = New OpenFileDialog()

        With fd

            .AddExtension = True
            .Filter = "Excel |*.xls*"
            .Multiselect = False
            .Title = "Selecione um Ficheiro"
            ' CheckFileExists is False, so the user can type a new file name as well as pick an
            ' existing one.
            .CheckFileExists = False
            .CheckPathExists = True
            .FileName = ""

        End With

        If fd.ShowDialog = DialogResult.OK Then
            Return fd.FileName
        Else
            Return Nothing
        End If

    End Function

    Public Sub GravaExcel(ByVal sFicheiroExcel As String)

        Dim engine As ExcelEngine = New ExcelEngine()

        Dim application As Syncfusion.XlsIO.IApplication = engine.Excel

        Dim workbook As IWorkbook = application.Workbooks.Create(1)
        ' A new one-sheet workbook is saved over the chosen path first and then reopened, so any
        ' earlier content of that file is replaced.
        workbook.SaveAs(sFicheiroExcel)
        workbook.Close()
        workbook = application.Workbooks.Open(sFicheiroExcel)

        Dim worksheet As Syncfusion.XlsIO.IWorksheet = workbook.Worksheets(0)

        Dim iLastRownum As Long
        Dim iHeaderRow As Short

        Dim oRange As Syncfusion.XlsIO.IRange

        Dim sTipoCtaCC As String = ""

        If Cb_CC.Checked Then
            sTipoCtaCC = "Centros de Custo"
        Else
            sTipoCtaCC = "Centros de Custo e Contas"
        End If

        '--------
        'TITULO
        '--------
        worksheet.Range("A1:A1").Value = "Mapa de Análise de Custos"
        worksheet.Range("A1:E1").Merge()
        worksheet.Range("A1:E1").HorizontalAlignment = ExcelHAlign.HAlignCenter
        oRange = worksheet.Range("A1:E1")
        oRange.EntireRow.CellStyle.Font.Size = 20
        oRange.EntireRow.CellStyle.Font.Bold = True

        worksheet.Range("A2:A2").Value = sTipoCtaCC
        worksheet.Range("A2:E2").Merge()
        worksheet.Range("A2:E2").HorizontalAlignment = ExcelHAlign.HAlignCenter
        oRange = worksheet.Range("A2:E2")
        oRange.EntireRow.CellStyle.Font.Size = 18
        oRange.EntireRow.CellStyle.Font.Bold = True

        worksheet.Range("A3:A3").Value = "Ano  " & cb_Ano.Text
        worksheet.Range("A3:E3").Merge()
        worksheet.Range("A3:E3").HorizontalAlignment = ExcelHAlign.HAlignCenter
        oRange = worksheet.Range("A3:E3")
        oRange.EntireRow.CellStyle.Font.Size = 15
        oRange.EntireRow.CellStyle.Font.Bold = True

        worksheet.Range("A5:A5").Value = cb_Mes_I.Text & " a " & Cb_Mes_F.Text
        worksheet.Range("A5:E5").Merge()
        worksheet.Range("A5:E5").HorizontalAlignment = ExcelHAlign.HAlignCenter
        oRange = worksheet.Range("A5:E5")
        oRange.EntireRow.CellStyle.Font.Size = 15
        oRange.EntireRow.CellStyle.Font.Bold = True

        worksheet.Range("A6:A6").Value = "Data: " & Format(Now, "dd-MM-yyyy")
        ' Title rows 1 to 3 and 5 are merged across A to E and row 6 holds the date; the table
        ' header goes on row 8, so 40 report lines fill rows 9 to 48, which is the same as
        ' iLastRownum = 40 + 8.
        iHeaderRow = 8
        iLastRownum = (dtDetalheImp.Rows.Count + iHeaderRow)

        ' Columns A and B are set as text, so the leading spaces in indented account codes are
        ' kept.
        worksheet.Range("A" & iHeaderRow & ":A" & iLastRownum).NumberFormat = "@"
        worksheet.Range("A" & iHeaderRow & ":A" & iLastRownum).ColumnWidth = 15

        worksheet.Range("B" & iHeaderRow & ":B" & iLastRownum).NumberFormat = "@"
        worksheet.Range("B" & iHeaderRow & ":B" & iLastRownum).ColumnWidth = 45

        ' This Excel format has positive, negative, empty-zero and text sections, so zeros show as
        ' blank cells and any text in the column is shown as it is.
        worksheet.Range("C" & iHeaderRow & ":C" & iLastRownum).NumberFormat = "### ### ##0.00;-### ### ##0.00;;@"
        worksheet.Range("C" & iHeaderRow & ":C" & iLastRownum).ColumnWidth = 15

        worksheet.Range("D" & iHeaderRow & ":D" & iLastRownum).NumberFormat = "### ### ##0.00;-### ### ##0.00;;@"
        worksheet.Range("D" & iHeaderRow & ":D" & iLastRownum).ColumnWidth = 15

        worksheet.Range("E" & iHeaderRow & ":E" & iLastRownum).NumberFormat = "### ### ##0.00;-### ### ##0.00;;@"
        worksheet.Range("E" & iHeaderRow & ":E" & iLastRownum).ColumnWidth = 15

        ' True writes the table's column names as the header row at row 8, with the data starting
        ' in column A.
        worksheet.ImportDataTable(dtDetalheImp, True, iHeaderRow, 1)

        worksheet.Range("A" & iHeaderRow & ":E" & iHeaderRow).HorizontalAlignment = ExcelHAlign.HAlignCenter
        oRange = worksheet.Range("A" & iHeaderRow & ":E" & iHeaderRow)
        oRange.EntireRow.CellStyle.Font.Bold = True

        workbook.SaveAs(sFicheiroExcel)
        workbook.Close()

        engine.Dispose()

    End Sub


End Class
