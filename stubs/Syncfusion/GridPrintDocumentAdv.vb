Imports System.Drawing.Printing
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping

' Stand-in for Syncfusion's GridPrintDocumentAdv: prints the rows bound to a GridGroupingControl as
' a table, one line per row with the column headers on each page, between a header band and a
' footer band that the caller draws in DrawGridPrintHeader and DrawGridPrintFooter.
Namespace Syncfusion.GridHelperClasses

    Public Class GridPrintHeaderFooterTemplateArgs
        Public Property Graphics As Graphics
        Public Property DrawRectangle As Rectangle
        Public Property PageNumber As Integer
        Public Property PageCount As Integer
    End Class

    Public Class GridPrintDocumentAdv
        Inherits PrintDocument

        Private ReadOnly oGrelha As GridGroupingControl
        Private iPagina As Integer
        Private iLinha As Integer

        Public Event DrawGridPrintHeader(sender As Object, e As GridPrintHeaderFooterTemplateArgs)
        Public Event DrawGridPrintFooter(sender As Object, e As GridPrintHeaderFooterTemplateArgs)

        Public Property HeaderHeight As Integer
        Public Property FooterHeight As Integer

        Public Sub New(oTabela As GridTableControl)
            oGrelha = oTabela.GroupingControl
        End Sub

        Protected Overrides Sub OnBeginPrint(e As PrintEventArgs)
            MyBase.OnBeginPrint(e)
            iPagina = 0
            iLinha = 0
        End Sub

        Protected Overrides Sub OnPrintPage(e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)

            ' The stub reads the rows straight from the bound DataTable, so any other source fails
            ' here, whereas Syncfusion's print document prints the table as the grid shows it.
            Dim dt As DataTable = oGrelha.DataSource
            Dim r As Rectangle = e.MarginBounds
            Dim iAltura As Integer = oGrelha.Table.DefaultRecordRowHeight
            ' The column headers take the first line of the body on every page.
            Dim iLinhasPagina As Integer = Math.Max(1, (r.Height - HeaderHeight - FooterHeight) \ iAltura - 1)
            Dim iPaginas As Integer = Math.Max(1, (dt.Rows.Count + iLinhasPagina - 1) \ iLinhasPagina)
            iPagina += 1

            RaiseEvent DrawGridPrintHeader(Me, New GridPrintHeaderFooterTemplateArgs With {
                .Graphics = e.Graphics, .DrawRectangle = New Rectangle(r.Left, r.Top, r.Width, HeaderHeight), .PageNumber = iPagina, .PageCount = iPaginas})

            Dim y As Integer = r.Top + HeaderHeight
            Using oNegrito As New Font(oGrelha.Font, FontStyle.Bold)
                DesenhaLinha(e.Graphics, oNegrito, r.Left, y, Function(c) c.HeaderText)
            End Using
            Dim iFim As Integer = Math.Min(dt.Rows.Count, iLinha + iLinhasPagina)
            Do While iLinha < iFim
                Dim oLinha As DataRow = dt.Rows(iLinha)
                y += iAltura
                DesenhaLinha(e.Graphics, oGrelha.Font, r.Left, y, Function(c) TextoCelula(oLinha(c.MappingName), c.Appearance.AnyRecordFieldCell.Format))
                iLinha += 1
            Loop

            RaiseEvent DrawGridPrintFooter(Me, New GridPrintHeaderFooterTemplateArgs With {
                .Graphics = e.Graphics, .DrawRectangle = New Rectangle(r.Left, r.Bottom - FooterHeight, r.Width, FooterHeight), .PageNumber = iPagina, .PageCount = iPaginas})

            e.HasMorePages = iLinha < dt.Rows.Count
        End Sub

        ''' <summary>
        ''' One line of cells from x, each as wide as its column and aligned as it.
        ''' </summary>
        Private Sub DesenhaLinha(g As Graphics, oLetra As Font, x As Integer, y As Integer, fTexto As Func(Of GridColumnDescriptor, String))
            For Each oColuna As GridColumnDescriptor In oGrelha.TableDescriptor.Columns
                Dim oCelula As New Rectangle(x, y, oColuna.Width, oGrelha.Table.DefaultRecordRowHeight)
                Using oFormato As New StringFormat(StringFormatFlags.NoWrap) With {
                        .Alignment = oColuna.Appearance.AnyRecordFieldCell.HorizontalAlignment,
                        .LineAlignment = oColuna.Appearance.AnyRecordFieldCell.VerticalAlignment,
                        .Trimming = StringTrimming.EllipsisCharacter}
                    g.DrawString(fTexto(oColuna), oLetra, Brushes.Black, oCelula, oFormato)
                End Using
                g.DrawRectangle(Pens.Gray, oCelula)
                x += oColuna.Width
            Next
        End Sub

        Private Shared Function TextoCelula(oValor As Object, sFormato As String) As String
            If sFormato <> "" AndAlso TypeOf oValor Is IFormattable Then
                Return DirectCast(oValor, IFormattable).ToString(sFormato, Globalization.CultureInfo.CurrentCulture)
            End If
            Return Convert.ToString(oValor)
        End Function

    End Class

End Namespace
