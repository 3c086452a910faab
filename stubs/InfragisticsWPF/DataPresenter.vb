' Stand-in for the Infragistics WPF data grid, which no registry serves: XamDataGrid and its records and fields over the framework's DataGrid.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://infragistics.com/DataPresenter", "Infragistics.Windows.DataPresenter")>
<Assembly: XmlnsDefinition("http://schemas.infragistics.com/xaml", "Infragistics.Windows.DataPresenter")>
<Assembly: XmlnsDefinition("http://infragistics.com/Windows", "Infragistics.Windows.Editors")>
<Assembly: XmlnsDefinition("http://infragistics.com/Editors", "Infragistics.Windows.Editors")>
<Assembly: XmlnsDefinition("http://schemas.infragistics.com/xaml", "Infragistics.Windows.Editors")>

Namespace DataPresenter

    ''' <summary>
    ''' A read-only grid of single records. The fields of its FieldLayouts give the columns; with
    ''' none, a column is made for each property of the data items.
    ''' </summary>
    Public Class XamDataGrid
        Inherits DataGrid

        Public Shared ReadOnly FieldLayoutsProperty As DependencyProperty = DependencyProperty.Register("FieldLayouts", GetType(FieldLayoutCollection), GetType(XamDataGrid))
        Public Shared ReadOnly CellValuePresenterStyleProperty As DependencyProperty = DependencyProperty.Register("CellValuePresenterStyle", GetType(Style), GetType(XamDataGrid))
        Public Shared ReadOnly RecordSelectorLocationProperty As DependencyProperty = DependencyProperty.Register("RecordSelectorLocation", GetType(String), GetType(XamDataGrid))
        Public Shared ReadOnly DefaultFieldLayoutModeProperty As DependencyProperty = DependencyProperty.Register("DefaultFieldLayoutMode", GetType(String), GetType(XamDataGrid))

        Public Property FieldLayoutSettings As FieldLayoutSettings
        Public Property FieldSettings As FieldSettings
        Public Property ViewSettings As GridViewSettings
        Public Property GroupByAreaLocation As String

        Public Sub New()
            IsReadOnly = True
            SelectionMode = DataGridSelectionMode.Single
            ' A style may still give the grid its own layouts.
            SetCurrentValue(FieldLayoutsProperty, New FieldLayoutCollection)
        End Sub

        Public Property FieldLayouts As FieldLayoutCollection
            Get
                Return CType(GetValue(FieldLayoutsProperty), FieldLayoutCollection)
            End Get
            Set(value As FieldLayoutCollection)
                SetValue(FieldLayoutsProperty, value)
            End Set
        End Property

        Public Property CellValuePresenterStyle As Style
            Get
                Return CType(GetValue(CellValuePresenterStyleProperty), Style)
            End Get
            Set(value As Style)
                SetValue(CellValuePresenterStyleProperty, value)
            End Set
        End Property

        Public Property RecordSelectorLocation As String
            Get
                Return CStr(GetValue(RecordSelectorLocationProperty))
            End Get
            Set(value As String)
                SetValue(RecordSelectorLocationProperty, value)
            End Set
        End Property

        Public Property DefaultFieldLayoutMode As String
            Get
                Return CStr(GetValue(DefaultFieldLayoutModeProperty))
            End Get
            Set(value As String)
                SetValue(DefaultFieldLayoutModeProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' The data items; Nothing clears the grid.
        ''' </summary>
        Public Property DataSource As IEnumerable
            Get
                Return ItemsSource
            End Get
            Set(value As IEnumerable)
                ItemsSource = value
            End Set
        End Property

        Public ReadOnly Property Records As IList(Of DataRecord)
            Get
                ' Each read builds new DataRecord objects, so two reads never give the same object
                ' for one item, unlike Infragistics, whose records persist; compare records by
                ' IsActive rather than by reference.
                Return Items.Cast(Of Object).Select(Function(item) New DataRecord(Me, item)).ToList()
            End Get
        End Property

        ''' <summary>
        ''' The selected record, or Nothing.
        ''' </summary>
        Public Property ActiveRecord As DataRecord
            Get
                Return If(SelectedItem Is Nothing, Nothing, New DataRecord(Me, SelectedItem))
            End Get
            Set(value As DataRecord)
                SelectedItem = value?.DataItem
            End Set
        End Property

        Public Sub BringRecordIntoView(record As DataRecord)
            ScrollIntoView(record.DataItem)
        End Sub

        ''' <summary>
        ''' RecordFirstDisplayed activates the first record.
        ''' </summary>
        Public Function ExecuteCommand(command As RoutedCommand) As Boolean
            ' Only RecordFirstDisplayed is handled here; every other command returns False and
            ' does nothing, whereas Infragistics carries out the whole DataPresenterCommands set.
            If command IsNot DataPresenterCommands.RecordFirstDisplayed OrElse Items.Count = 0 Then Return False
            SelectedIndex = 0
            Return True
        End Function

        Protected Overrides Sub OnInitialized(e As EventArgs)
            MyBase.OnInitialized(e)
            ' Fields are read once, at initialization, and only their Name, Label, Visibility and
            ' Width are used; later layout changes, the other Field properties,
            ' FieldLayoutSettings, FieldSettings and CellValuePresenterStyle have no effect in
            ' this stub, unlike Infragistics.
            Dim fields As List(Of Field) = FieldLayouts.SelectMany(Function(layout) layout.Fields).ToList()
            AutoGenerateColumns = (fields.Count = 0)
            For Each fld As Field In fields
                Columns.Add(New DataGridTextColumn With {.Header = If(fld.Label, fld.Name), .Binding = New Binding(fld.Name),
                                                         .Visibility = fld.Visibility, .Width = fld.Width})
            Next
        End Sub
    End Class

    ''' <summary>
    ''' One data item of the grid.
    ''' </summary>
    Public Class DataRecord
        Private ReadOnly m_grid As XamDataGrid
        Friend ReadOnly DataItem As Object

        Friend Sub New(grid As XamDataGrid, item As Object)
            m_grid = grid
            DataItem = item
        End Sub

        ''' <summary>
        ''' The cell of the data item's property of that name.
        ''' </summary>
        Public ReadOnly Property Cells(name As String) As Cell
            Get
                ' Reads a CLR property of the item by reflection, so an item without that
                ' property, such as a DataRowView from a bound DataTable, throws here, where
                ' Infragistics reads the field's value.
                Return New Cell With {.Value = DataItem.GetType().GetProperty(name).GetValue(DataItem)}
            End Get
        End Property

        ''' <summary>
        ''' True makes this record the grid's ActiveRecord.
        ''' </summary>
        Public Property IsActive As Boolean
            Get
                Return m_grid.SelectedItem Is DataItem
            End Get
            Set(value As Boolean)
                If value Then m_grid.ActiveRecord = Me
            End Set
        End Property
    End Class

    Public Class Cell
        Public Property Value As Object
    End Class

    Public NotInheritable Class DataPresenterCommands
        Public Shared ReadOnly RecordFirstDisplayed As New RoutedCommand("RecordFirstDisplayed", GetType(DataPresenterCommands))
    End Class

    <ContentProperty("Fields")>
    Public Class FieldLayout
        Public Property Fields As New FieldCollection
        Public Property SortedFields As New FieldCollection
    End Class

    Public Class FieldLayoutCollection
        Inherits Collection(Of FieldLayout)
    End Class

    Public Class FieldCollection
        Inherits Collection(Of Field)
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Label As String
        Public Property Visibility As Visibility
        Public Property Width As DataGridLength = DataGridLength.Auto
        Public Property MinWidth As Double
        Public Property SortDirection As ListSortDirection
        Public Property Settings As FieldSettings
        Public Property EditorStyle As Style
    End Class

    Public Class FieldLayoutSettings
        Public Property AutoGenerateFields As Boolean
        Public Property AllowAddNew As Boolean
        Public Property AllowDelete As Boolean
        Public Property AllowFieldMoving As String
        Public Property AllowFieldSorting As String
        Public Property AllowRecordFiltering As Boolean
        Public Property SelectionTypeField As String
        Public Property SelectionTypeRecord As String
        Public Property SelectedItemHighlightingMode As String
        Public Property FixedFieldUnpinningAction As String
        Public Property RowMinHeight As Double
        Public Property RowMaxHeight As Double
    End Class

    Public Class FieldSettings
        Public Property AllowEdit As Boolean
        Public Property AllowResize As Boolean
        Public Property AllowSort As Boolean
        Public Property AllowAutoSort As Boolean
        Public Property AllowRecordFiltering As Boolean
        Public Property AllowRowSummaries As Boolean
        Public Property CellClickAction As String
        Public Property ValueCannotBeEmpty As Boolean
    End Class

    Public Class GridViewSettings
    End Class

    Public Class CellValuePresenter
        Inherits ContentControl

        Public Shared ReadOnly TextAlignmentProperty As DependencyProperty = DependencyProperty.Register("TextAlignment", GetType(TextAlignment), GetType(CellValuePresenter))

        Public Property TextAlignment As TextAlignment
            Get
                Return CType(GetValue(TextAlignmentProperty), TextAlignment)
            End Get
            Set(value As TextAlignment)
                SetValue(TextAlignmentProperty, value)
            End Set
        End Property
    End Class

    Public Class RecordPresenter
        Inherits ContentControl
    End Class

End Namespace
