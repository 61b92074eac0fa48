' Builds a cost-center and account summary in two SQL Server working tables and reads it back.
' isi_TempCC is created by SELECT INTO from the movement tables for a date range, which gives rows
' with Mov 'M'. Center rows ('O'), rows from GravaValores_C ('C') and class subtotals ('T') are
' then added to it. isi_TempCCFinal holds the output rows, which LerFinal reads ordered by Id. The
' only state shared between methods is the database: each method opens its own AcessoDados with
' the session's connection string. ApagaTabelaTemp must run before GravaTabelaTemp, because SELECT
' INTO cannot create a table that already exists. ExisteTabela and CriaTabela must run before
' anything that writes to isi_TempCCFinal.
Imports Geral

Public Class CL_Dados

#Region "M_Principal"
    Public Function ExisteTabela() As Boolean

        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados
        Try

            sSQL = "SELECT COUNT(TABLE_CATALOG) AS Contador "
            sSQL &= " FROM            INFORMATION_SCHEMA.TABLES "
            ' The filter checks only the table name, not the schema, so a base table with this
            ' name in any schema of the connected database counts.
            sSQL &= " WHERE        (TABLE_TYPE = 'BASE TABLE') AND (TABLE_NAME = 'isi_TempCCFinal')"

            oDados = New AcessoDados
            oDados.ConectionString = mySession.ConnectionString

            DtTemp = oDados.DataTable_Get(sSQL)

            ' Returns True when the table is absent (no row, or a count of 0), and also when the
            ' query throws, so that the table's creation is still tried. It returns False when the
            ' table exists.
            If DtTemp.Rows.Count = 0 Then
                Return True
            Else
                If DtTemp.Rows(0)("Contador") = 0 Then
                    Return True
                Else
                    Return False
                End If

            End If


        Catch ex As Exception
            DtTemp = Nothing
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Creates isi_TempCCFinal with no existence check. The result is the Boolean from
    ''' ExecutaSqlEmTransacao, so callers use ExisteTabela first.
    ''' </summary>
    Public Function CriaTabela() As Boolean
        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False

        Dim aSQL As New List(Of String)

        sSQL = " CREATE TABLE [dbo].[isi_TempCCFinal]("
        sSQL &= " [Centro_Conta] [nvarchar](20) NOT NULL,"
        sSQL &= " [Descr] [nvarchar](80) NOT NULL,"
        sSQL &= " [ValorD] [money] NULL,"
        sSQL &= " [ValorC] [money] NULL,"
        sSQL &= " [Saldo] [money] NULL,"
        sSQL &= " [Id] [int] NOT NULL,"
        ' Id is the clustered primary key with IGNORE_DUP_KEY OFF, so inserting an Id already in
        ' the table fails rather than being skipped.
        sSQL &= " CONSTRAINT [PK_isi_TempCCFinal] PRIMARY KEY CLUSTERED"
        sSQL &= " ("
        sSQL &= " [ID] Asc"
        sSQL &= " )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]"
        sSQL &= " ) ON [PRIMARY]"

        aSQL.Add(sSQL)
        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida

    End Function

    Public Function ApagaTabelaTemp() As Boolean

        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False

        Dim aSQL As New List(Of String)

        ' OBJECT_ID with type 'U' limits the drop to a user table, so the statement also succeeds
        ' when isi_TempCC does not exist yet.
        sSQL = " IF OBJECT_ID(N'dbo.isi_TempCC', N'U') IS NOT NULL "
        sSQL &= " DROP TABLE [dbo].[isi_TempCC] "

        aSQL.Add(sSQL)
        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida
    End Function

    ''' <summary>
    ''' Both dates are inclusive bounds on g.Data. The new table takes its column types from this
    ''' select list.
    ''' </summary>
    Public Function GravaTabelaTemp(sDataIn As String, sDataF As String) As Boolean
        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False

        Dim aSQL As New List(Of String)


        sSQL = " select a.CCeCu1,cc.Descr as DescrCC,a.CConta,c.Descr as DescrConta,"
        ' Each movement line adds ValM to only one side. For example, D_C 'D' with ValM 100 adds
        ' 100 to ValorD and 0 to ValorC. A D_C other than 'D' or 'C' adds to neither side.
        sSQL &= " sum(Case a.D_C"
        sSQL &= " when 'D'"
        sSQL &= " then (a.ValM)"
        sSQL &= " else 0"
        sSQL &= " end) ValorD ,"
        sSQL &= " sum(Case a.D_C"
        sSQL &= " when 'C'"
        sSQL &= " then (a.ValM)"
        sSQL &= " else 0"
        ' These literals fix Mov and Tipo as one-character text columns, so every later insert
        ' must use single-character codes such as 'O', 'C', 'T' or '9'.
        sSQL &= " end) ValorC, 'M' as Mov,'0' as Tipo"
        sSQL &= " Into isi_TempCC"
        sSQL &= " from lnMov as g"
        ' Inner joins drop any movement line whose account or cost center has no matching row in
        ' Conta or CenCu.
        sSQL &= " inner Join CCMov as a ON a.Nreg=g.NReg and a.Nlin=g.NLin"
        sSQL &= " inner join Conta as c ON c.CConta=a.CConta"
        sSQL &= " inner join CenCu as cc ON cc.CCeCu=a.CCeCu1"
        ' Style 102 makes Convert read the text in yyyy.mm.dd form, so the caller must pass dates
        ' in that layout.
        sSQL &= " where g.Data >= Convert(DateTime, '" & TextoSQL(sDataIn) & "', 102) and  g.Data <= Convert(DateTime, '" & TextoSQL(sDataF) & "', 102) "
        sSQL &= " Group By a.CCeCu1,cc.Descr,a.CConta,c.Descr"
        ' SELECT INTO does not keep this order in the stored table. Every reader whose order
        ' matters orders its own query.
        sSQL &= " order by a.CCeCu1,a.CConta"


        aSQL.Add(sSQL)

        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida

    End Function


    Public Function LerCCTempCC() As DataTable
        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados

        ' Grouping by CCeCu1 returns each cost center once, across all Mov kinds.
        sSQL = "Select CCeCu1 from isi_TempCC Group By CCeCu1"

        oDados = New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        DtTemp = oDados.DataTable_Get(sSQL)

        oDados = Nothing

        Return DtTemp
    End Function

    Public Function LerCC(sCC As String) As DataTable
        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados

        sSQL = "Select * from CenCu where CCeCu='" & TextoSQL(sCC) & "' "

        oDados = New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        DtTemp = oDados.DataTable_Get(sSQL)

        oDados = Nothing

        Return DtTemp
    End Function

    Public Function LerMov(sCC As String) As DataTable
        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados

        ' Returns every row of the center, whatever its Mov code.
        sSQL = "Select * from isi_TempCC where CCeCu1='" & TextoSQL(sCC) & "' "

        oDados = New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        DtTemp = oDados.DataTable_Get(sSQL)

        oDados = Nothing

        Return DtTemp
    End Function

    ''' <summary>
    ''' Adds one header row for a center, with Mov 'O', empty account fields and zero values.
    ''' GravaValores_O later fills in its totals.
    ''' </summary>
    Public Function GravaCCTemp(sCC As String, sDescr As String) As Boolean
        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False

        Dim aSQL As New List(Of String)


        sSQL = "Insert Into  isi_TempCC (CCeCu1,DescrCC,CConta,DescrConta,ValorD,ValorC,Mov,Tipo) "

        sSQL &= " Values('" & TextoSQL(sCC) & "','" & TextoSQL(sDescr) & "','','',0,0,'O','0') "

        aSQL.Add(sSQL)

        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida

    End Function

    Public Function LerValores_M() As DataTable
        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados

        ' Only Mov 'M' rows are summed, so header, total and class rows added later never count
        ' toward these totals.
        sSQL = "select  CCeCU1,sum(ValorD) as ValorD,sum(ValorC) as ValorC From isi_TempCC where Mov='M' group by CCeCu1"

        oDados = New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        DtTemp = oDados.DataTable_Get(sSQL)

        oDados = Nothing

        Return DtTemp
    End Function

    Public Function LerCC_O(sCC As String) As DataTable
        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados

        ' Used to find the center's header row. An empty result means GravaCCTemp has not yet
        ' written one for that center.
        sSQL = "Select * from isi_TempCC where CCeCu1='" & TextoSQL(sCC) & "' and Mov='O'"

        oDados = New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        DtTemp = oDados.DataTable_Get(sSQL)

        oDados = Nothing

        Return DtTemp
    End Function

    ''' <summary>
    ''' Overwrites the values of every 'O' row of the center. If no such row exists, the UPDATE
    ''' changes nothing.
    ''' </summary>
    Public Function GravaValores_O(sCC As String, dValorD As Decimal, dValorC As Decimal) As Boolean
        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False


        Dim aSQL As New List(Of String)

        sSQL = " UPDATE isi_TempCC "
        ' Decimal is turned into text using the current culture. Replacing the comma gives SQL a
        ' dot decimal, for example 1234,5 becomes 1234.5.
        sSQL &= " Set  ValorD=" & Replace(dValorD, ",", ".") & "  ,ValorC=" & Replace(dValorC, ",", ".") & ""
        sSQL &= " WHERE CCeCu1='" & TextoSQL(sCC) & "' and  Mov='O' "

        aSQL.Add(sSQL)
        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida
    End Function

    Public Function LerValoresTempTodos() As DataTable
        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados


        ' Gives the same per-center sums as LerValores_M, with the description added and rows
        ' ordered by center.
        sSQL = "select  CCeCU1,DescrCC,sum(ValorD) as ValorD,sum(ValorC) as ValorC From isi_TempCC "
        sSQL = sSQL & " where Mov='M'  group by CCeCu1,DescrCC order by CCeCu1"

        oDados = New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        DtTemp = oDados.DataTable_Get(sSQL)

        oDados = Nothing

        Return DtTemp
    End Function

    Public Function GravaValores_C(sCC As String, sDescr As String, dValorD As Decimal, dValorC As Decimal) As Boolean
        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False

        Dim aSQL As New List(Of String)


        sSQL = "Insert Into  isi_TempCC (CCeCu1,DescrCC,CConta,DescrConta,ValorD,ValorC,Mov,Tipo) "

        ' Stores a center-level row with Mov 'C' and empty account fields.
        sSQL &= " Values('" & TextoSQL(sCC) & "','" & TextoSQL(sDescr) & "','',''," & Replace(dValorD, ",", ".") & ", " & Replace(dValorC, ",", ".") & ",'C','0') "

        aSQL.Add(sSQL)

        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida

    End Function

    Public Function LerClasses() As DataTable
        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados

        ' The class is the first two characters of the account. For example, accounts 6221 and
        ' 6248 both add to class 62 of their center.
        sSQL = " select CCeCu1,subString(CConta,1,2) as Classe,sum(ValorD) as ValorD,sum(ValorC) as ValorC"
        sSQL &= " From isi_TempCC"
        sSQL &= " where Mov='M'"
        sSQL &= " Group by CCeCu1,subString(CConta,1,2)"
        sSQL &= " Order by CCeCu1"

        oDados = New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        DtTemp = oDados.DataTable_Get(sSQL)

        oDados = Nothing

        Return DtTemp
    End Function

    Public Function GravaClasse(sCC As String, sClasse As String, dValorD As Decimal, dValorC As Decimal) As Boolean
        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False

        Dim aSQL As New List(Of String)

        sSQL = "Insert Into  isi_TempCC (CCeCu1,DescrCC,CConta,DescrConta,ValorD,ValorC,Mov,Tipo) "

        ' The class code goes into CConta and Tipo is '9'. In LerTempTodos these subtotal rows
        ' therefore sort after the center's Tipo '0' rows.
        sSQL &= " Values('" & TextoSQL(sCC) & "','','" & TextoSQL(sClasse) & "',''," & Replace(dValorD, ",", ".") & " ," & Replace(dValorC, ",", ".") & ",'T','9') "

        aSQL.Add(sSQL)

        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida

    End Function

    Public Function ApagaTabelaFinal() As Boolean
        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False

        Dim aSQL As New List(Of String)

        ' Empties isi_TempCCFinal but keeps its definition, so the table must already exist.
        sSQL = " DELETE FROM [dbo].[isi_TempCCFinal] "


        aSQL.Add(sSQL)
        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida
    End Function

    Public Function LerTempTodos() As DataTable
        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados


        ' Ordering by CCeCu1, Tipo and CConta keeps each center's rows together. Within a center,
        ' Tipo '0' rows come before Tipo '9' class subtotals.
        sSQL = "Select * from isi_TempCC  order by CCeCu1,Tipo,CConta"

        oDados = New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        DtTemp = oDados.DataTable_Get(sSQL)

        oDados = Nothing

        Return DtTemp
    End Function

    ''' <summary>
    ''' ix becomes Id, which sets the order in LerFinal. It must be unique since the last
    ''' ApagaTabelaFinal and within the Short range of -32768 to 32767.
    ''' </summary>
    Public Function GravaFinal(sConta As String, sDescr As String, dValorD As Decimal, dValorC As Decimal, ix As Short) As Boolean
        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False

        Dim aSQL As New List(Of String)


        sSQL = "Insert Into  isi_TempCCFinal (Centro_Conta,Descr,ValorD,ValorC,Saldo,Id) "

        ' Saldo is computed by SQL from the two literals. For example, 150.00 and 40.00 become
        ' "150.00-(40.00)", which stores 110.00. The parentheses keep a negative credit from
        ' forming "--", which T-SQL reads as the start of a comment.
        sSQL &= " Values('" & TextoSQL(sConta) & "','" & TextoSQL(sDescr) & "'," & Replace(dValorD, ",", ".") & " ," & Replace(dValorC, ",", ".") & "," & Replace(dValorD, ",", ".") & "-(" & Replace(dValorC, ",", ".") & ") ," & ix & ") "

        aSQL.Add(sSQL)

        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida

    End Function

    Public Function LerFinal() As DataTable
        Dim DtTemp As DataTable
        Dim sSQL As String = String.Empty
        Dim oDados As AcessoDados


        ' The aliases give display headers. Order by Id returns rows in the sequence the ix values
        ' set.
        sSQL = "Select Centro_Conta as 'Centro/Conta',Descr as 'Descrição',ValorD as 'Débito',ValorC as 'Crédito',Saldo as Saldo from isi_TempCCFinal  order by Id"

        oDados = New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        DtTemp = oDados.DataTable_Get(sSQL)

        oDados = Nothing

        Return DtTemp
    End Function

    Public Function ApagaCC() As Boolean
        Dim sSQL As String = String.Empty
        Dim bValida As Boolean = False

        Dim aSQL As New List(Of String)

        ' Removes every final row whose Centro_Conta starts with a space. For example, " 62" is
        ' deleted and "62" is kept.
        sSQL = "delete isi_TempCCFinal where   SUBSTRING(Centro_Conta, 1, 1) = ' '"

        aSQL.Add(sSQL)
        Dim oDados As New AcessoDados
        oDados.ConectionString = mySession.ConnectionString

        bValida = oDados.ExecutaSqlEmTransacao(aSQL)

        oDados = Nothing

        Return bValida
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value stays inside one SQL string literal. For example, a'b
    ''' becomes a''b.
    ''' </summary>
    Private Function TextoSQL(sTexto As String) As String
        Return Replace(sTexto, "'", "''")
    End Function


#End Region

End Class
