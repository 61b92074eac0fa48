Imports System.IO
Imports ClosedXML.Excel

' Stand-in for Syncfusion XlsIO: the workbook, sheet and range calls that GravaExcel makes, which
' read and write .xlsx files through ClosedXML. The types keep the names that GravaExcel uses.
Namespace Syncfusion.XlsIO

    Public Enum ExcelHAlign
        HAlignCenter = XLAlignmentHorizontalValues.Center
    End Enum

    Public Class ExcelEngine
        Implements IDisposable

        Public ReadOnly Property Excel As New IApplication

        ''' <summary>
        ''' Nothing to release here: each workbook's Close releases it.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class IApplication
        Public ReadOnly Property Workbooks As New IWorkbooks
    End Class

    Public Class IWorkbooks

        Public Function Create(iFolhas As Integer) As IWorkbook
            Dim oLivro As New XLWorkbook
            For i As Integer = 1 To iFolhas
                oLivro.AddWorksheet("Sheet" & i)
            Next
            Return New IWorkbook(oLivro)
        End Function

        Public Function Open(sFicheiro As String) As IWorkbook
            ' The workbook reads its source again when saved, so it keeps a copy in memory.
            Return New IWorkbook(New XLWorkbook(New MemoryStream(File.ReadAllBytes(sFicheiro))))
        End Function

    End Class

    Public Class IWorkbook

        Private ReadOnly oLivro As XLWorkbook

        Friend Sub New(oLivro As XLWorkbook)
            Me.oLivro = oLivro
        End Sub

        ''' <summary>
        ''' The sheets are counted from 0.
        ''' </summary>
        Public ReadOnly Property Worksheets(iFolha As Integer) As IWorksheet
            Get
                Return New IWorksheet(oLivro.Worksheet(iFolha + 1))
            End Get
        End Property

        ''' <summary>
        ''' Writes .xlsx whatever the file's extension, as the file dialog takes any name.
        ''' </summary>
        Public Sub SaveAs(sFicheiro As String)
            Using oFicheiro As FileStream = File.Create(sFicheiro)
                oLivro.SaveAs(oFicheiro)
            End Using
        End Sub

        Public Sub Close()
            oLivro.Dispose()
        End Sub

    End Class

    Public Class IWorksheet

        Private ReadOnly oFolha As IXLWorksheet

        Friend Sub New(oFolha As IXLWorksheet)
            Me.oFolha = oFolha
        End Sub

        Public ReadOnly Property Range(sEndereco As String) As IRange
            Get
                Return New IRange(oFolha.Range(sEndereco))
            End Get
        End Property

        ''' <summary>
        ''' Writes the table from the given row and column, its column names first when asked, each
        ''' value with its own type. Returns the number of data rows written.
        ''' </summary>
        Public Function ImportDataTable(dt As DataTable, bNomesColunas As Boolean, iLinha As Integer, iColuna As Integer) As Integer
            If bNomesColunas Then
                For c As Integer = 0 To dt.Columns.Count - 1
                    oFolha.Cell(iLinha, iColuna + c).Value = dt.Columns(c).ColumnName
                Next
                iLinha += 1
            End If
            For r As Integer = 0 To dt.Rows.Count - 1
                For c As Integer = 0 To dt.Columns.Count - 1
                    oFolha.Cell(iLinha + r, iColuna + c).Value = XLCellValue.FromObject(dt.Rows(r)(c))
                Next
            Next
            Return dt.Rows.Count
        End Function

    End Class

    Public Class IRange

        Private ReadOnly oIntervalo As IXLRangeBase

        Friend Sub New(oIntervalo As IXLRangeBase)
            Me.oIntervalo = oIntervalo
        End Sub

        Public Property Value As String
            Get
                Return oIntervalo.FirstCell().GetString()
            End Get
            Set(value As String)
                oIntervalo.Value = value
            End Set
        End Property

        Public Property HorizontalAlignment As ExcelHAlign
            Get
                Return oIntervalo.Style.Alignment.Horizontal
            End Get
            Set(value As ExcelHAlign)
                oIntervalo.Style.Alignment.Horizontal = value
            End Set
        End Property

        Public Property NumberFormat As String
            Get
                Return oIntervalo.Style.NumberFormat.Format
            End Get
            Set(value As String)
                oIntervalo.Style.NumberFormat.Format = value
            End Set
        End Property

        Public Property ColumnWidth As Double
            Get
                Return oIntervalo.Worksheet.Column(oIntervalo.RangeAddress.FirstAddress.ColumnNumber).Width
            End Get
            Set(value As Double)
                oIntervalo.Worksheet.Columns(oIntervalo.RangeAddress.FirstAddress.ColumnNumber, oIntervalo.RangeAddress.LastAddress.ColumnNumber).Width = value
            End Set
        End Property

        ''' <summary>
        ''' The whole row of the range's first row: GravaExcel asks it of one-row ranges.
        ''' </summary>
        Public ReadOnly Property EntireRow As IRange
            Get
                Return New IRange(oIntervalo.Worksheet.Row(oIntervalo.RangeAddress.FirstAddress.RowNumber))
            End Get
        End Property

        Public ReadOnly Property CellStyle As IStyle
            Get
                Return New IStyle(oIntervalo.Style)
            End Get
        End Property

        Public Sub Merge()
            oIntervalo.Merge()
        End Sub

    End Class

    Public Class IStyle

        Friend Sub New(oEstilo As IXLStyle)
            Font = New IFont(oEstilo.Font)
        End Sub

        Public ReadOnly Property Font As IFont

    End Class

    Public Class IFont

        Private ReadOnly oLetra As IXLFont

        Friend Sub New(oLetra As IXLFont)
            Me.oLetra = oLetra
        End Sub

        Public Property Size As Double
            Get
                Return oLetra.FontSize
            End Get
            Set(value As Double)
                oLetra.FontSize = value
            End Set
        End Property

        Public Property Bold As Boolean
            Get
                Return oLetra.Bold
            End Get
            Set(value As Boolean)
                oLetra.Bold = value
            End Set
        End Property

    End Class

End Namespace
