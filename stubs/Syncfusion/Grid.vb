Imports System.Collections.ObjectModel
Imports System.ComponentModel

' Stand-in for Syncfusion's GridGroupingControl: it holds the bound DataTable and the column
' settings (width, header, alignment, format) that GridPrintDocumentAdv prints with. The other
' settings that the form makes are kept as plain values.
Namespace Syncfusion.Windows.Forms

    Public Enum GridVisualStyles
        Office2016Colorful
    End Enum

End Namespace

Namespace Syncfusion.Grouping

    Public Enum EngineOptimizations
        DisableCounters
    End Enum

End Namespace

Namespace Syncfusion.Windows.Forms.Grid

    Public Enum GridShowCurrentCellBorder
        GrayWhenLostFocus
    End Enum

    Public Enum GridHorizontalAlignment
        Left = StringAlignment.Near
        Right = StringAlignment.Far
    End Enum

    Public Enum GridVerticalAlignment
        Middle = StringAlignment.Center
    End Enum

    <Flags>
    Public Enum GridSelectionFlags
        Row = 1
        AlphaBlend = 2
    End Enum

    Public Class GridStyleInfo
        Public Property HorizontalAlignment As GridHorizontalAlignment
        Public Property VerticalAlignment As GridVerticalAlignment
        ''' <summary>
        ''' A .NET format string for the cell's value; "" shows the value as it is.
        ''' </summary>
        Public Property Format As String = ""
    End Class

    Public Class GridModelOptions
        Public Property AlphaBlendSelectionColor As Color
    End Class

    Public Class GridProperties
        Public Property BlackWhite As Boolean
    End Class

    Public Class GridModel
        Public ReadOnly Property Options As New GridModelOptions
        Public ReadOnly Property Properties As New GridProperties
    End Class

    Public NotInheritable Class GridUtil

        Public Shared Function CenterPoint(rect As Rectangle) As Point
            Return New Point(rect.Left + rect.Width \ 2, rect.Top + rect.Height \ 2)
        End Function

    End Class

End Namespace

Namespace Syncfusion.Windows.Forms.Grid.Grouping

    Public Class GridGroupingControl
        Inherits UserControl
        Implements ISupportInitialize

        Private oDataSource As Object

        Public Sub New()
            TableControl = New GridTableControl(Me)
        End Sub

        Public ReadOnly Property TableControl As GridTableControl
        Public ReadOnly Property Table As New GridTable
        Public ReadOnly Property TableDescriptor As New GridTableDescriptor
        Public ReadOnly Property TableOptions As New GridTableOptions
        Public ReadOnly Property TopLevelGroupOptions As New GridGroupOptions
        Public ReadOnly Property TableModel As New GridModel
        Public ReadOnly Property GridGroupDropArea As New Panel
        ''' <summary>
        ''' These settings are only stored here and change nothing the control shows or prints,
        ''' unlike Syncfusion's grid, where they set its look and behaviour.
        ''' </summary>
        Public Property AlphaBlendSelectionColor As Color
        Public Property ShowCurrentCellBorderBehavior As GridShowCurrentCellBorder
        Public Property UseRightToLeftCompatibleTextBox As Boolean
        Public Property VersionInfo As String
        Public Property GridVisualStyles As GridVisualStyles
        Public Property EnableAutoSize As Boolean
        Public Property AllowedOptimizations As Syncfusion.Grouping.EngineOptimizations

        ''' <summary>
        ''' Binding a DataTable gives the descriptor one column for each of its columns, in order.
        ''' </summary>
        Public Property DataSource As Object
            Get
                Return oDataSource
            End Get
            Set(value As Object)
                ' Any source other than a DataTable leaves the descriptor with no columns here,
                ' whereas Syncfusion's grid also binds lists and views.
                oDataSource = value
                TableDescriptor.Columns.Clear()
                If TypeOf value Is DataTable Then
                    For Each oColuna As DataColumn In DirectCast(value, DataTable).Columns
                        TableDescriptor.Columns.Add(New GridColumnDescriptor With {.MappingName = oColuna.ColumnName, .HeaderText = oColuna.ColumnName})
                    Next
                End If
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class GridTableControl

        Public Sub New(oGrelha As GridGroupingControl)
            GroupingControl = oGrelha
        End Sub

        Public ReadOnly Property GroupingControl As GridGroupingControl

    End Class

    Public Class GridTable
        Public Property DefaultRecordRowHeight As Integer = 20
    End Class

    Public Class GridTableOptions
        Public Property AllowSortColumns As Boolean
        Public Property ListBoxSelectionMode As SelectionMode
        Public Property AllowSelection As GridSelectionFlags
    End Class

    Public Class GridGroupOptions
        Public Property ShowAddNewRecordAfterDetails As Boolean
        Public Property ShowAddNewRecordBeforeDetails As Boolean
        Public Property ShowCaption As Boolean
    End Class

    Public Class GridTableDescriptor
        Public ReadOnly Property Columns As New GridColumnDescriptorCollection
        Public Property AllowEdit As Boolean
        Public Property AllowNew As Boolean
        Public Property AllowRemove As Boolean
        Public Property GroupedColumns As Object
        Public Property SummaryRows As Object
    End Class

    Public Class GridColumnDescriptor
        Public Property MappingName As String
        Public Property HeaderText As String
        Public Property Width As Integer = 100
        Public ReadOnly Property Appearance As New GridColumnAppearance
    End Class

    Public Class GridColumnAppearance
        Public ReadOnly Property AnyRecordFieldCell As New GridStyleInfo
    End Class

    ''' <summary>
    ''' The columns in order, each found by its name.
    ''' </summary>
    Public Class GridColumnDescriptorCollection
        Inherits KeyedCollection(Of String, GridColumnDescriptor)

        Protected Overrides Function GetKeyForItem(oColuna As GridColumnDescriptor) As String
            Return oColuna.MappingName
        End Function

    End Class

End Namespace
