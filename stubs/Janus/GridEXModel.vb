' Stand-in for the Janus grid (see README): the grid's tables, columns, groups, sort keys, filter
' conditions, rows, enumerations and event arguments.
Imports System.ComponentModel

Namespace Janus.Windows.GridEX

    Public Enum InheritableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum
    Public Enum TabKeyBehavior
        ControlNavigation
        NextCellOrControl
    End Enum
    Public Enum SelectionMode
        SingleSelection
        MultipleSelection
        MultipleSelectionSameTable
    End Enum
    Public Enum FilterMode
        None
        Automatic
        Manual
    End Enum
    Public Enum RowType
        Record
        GroupHeader
        FilterRow
    End Enum
    Public Enum FilterEditType
        TextBox
        CheckBox
        Combo
        DropDownList
    End Enum
    ''' <summary>
    ''' The numbers are the CNOP_Code values of the condition operator list.
    ''' </summary>
    Public Enum ConditionOperator
        Equal = 1
        NotEqual = 2
        GreaterThan = 3
        GreaterThanOrEqualTo = 4
        LessThan = 5
        LessThanOrEqualTo = 6
        Contains = 7
        NotContains = 8
        BeginsWith = 9
        Between = 10
        NotBetween = 11
    End Enum
    Public Enum LogicalOperator
        [And]
        [Or]
    End Enum
    Public Enum GroupChangeAction
        Group
        Ungroup
    End Enum
    Public Enum SortOrder
        Ascending = 0
        Descending = 1
    End Enum
    Public Enum AlphaMode
        UseBackColor
        UseAlpha
        None
        Transparent
        Background
    End Enum
    Public Enum BackgroundGradientMode
        None
        Vertical
        Horizontal
        ForwardDiagonal
    End Enum
    Public Enum FitColumnsMode
        NoFit
    End Enum
    Public Enum ButtonAppearance
        Regular
    End Enum
    Public Enum ImageVerticalAlignment
        Near
    End Enum

    Public Class GroupsChangedEventArgs
        Inherits EventArgs
    End Class
    Public Class ColumnActionEventArgs
        Inherits EventArgs
        Public ReadOnly Column As GridEXColumn
        Public Sub New(ByVal aoColumn As GridEXColumn)
            Column = aoColumn
        End Sub
    End Class
    Public Class GroupsChangingEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Action As GroupChangeAction
        Public ReadOnly Group As GridEXGroup
        Public Sub New(ByVal aeAction As GroupChangeAction, ByVal aoGroup As GridEXGroup)
            Action = aeAction
            Group = aoGroup
        End Sub
    End Class
    Public Class RowLoadEventArgs
        Inherits EventArgs
        Public ReadOnly Row As GridEXRow
        Public Sub New(ByVal aoRow As GridEXRow)
            Row = aoRow
        End Sub
    End Class
    Public Class EditingCellEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Column As GridEXColumn
        Public Sub New(ByVal aoColumn As GridEXColumn)
            Column = aoColumn
        End Sub
    End Class
    Public Class ComboDropDownHideEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Colours of a kind of row; kept for the designer, the stand-in draws plain rows.
    ''' </summary>
    Public Class GridEXFormatStyle
        Public BackColor As Color
        Public BackColorGradient As Color
        Public BackColorAlphaMode As AlphaMode
        Public BackgroundGradientMode As BackgroundGradientMode
        Public Alpha As Integer
    End Class

    ''' <summary>
    ''' A saved layout, as the designer writes it.
    ''' </summary>
    Public Class GridEXLayout
        Public LayoutString As String
    End Class

    ''' <summary>
    ''' One data table shown by the grid: its columns, groups, sort keys and filter.
    ''' </summary>
    Public Class GridEXTable
        Friend ReadOnly Grid As GridEX
        Public ReadOnly Key As String
        Public ReadOnly Columns As New GridEXColumnCollection
        Public ReadOnly Groups As GridEXGroupCollection
        Public ReadOnly SortKeys As GridEXSortKeyCollection
        Private moFilter As GridEXFilterCondition

        Friend Sub New(ByVal aoGrid As GridEX, ByVal asKey As String)
            Grid = aoGrid
            Key = asKey
            Groups = New GridEXGroupCollection(Me)
            SortKeys = New GridEXSortKeyCollection(Me)
        End Sub

        ''' <summary>
        ''' The rows shown are those the condition lets through; Nothing shows all.
        ''' </summary>
        Public Property FilterCondition() As GridEXFilterCondition
            Get
                Return moFilter
            End Get
            Set(ByVal Value As GridEXFilterCondition)
                moFilter = Value
                Grid.RefreshRows()
            End Set
        End Property

        ''' <summary>
        ''' Drops the filter and empties the filter row.
        ''' </summary>
        Public Sub RemoveFilter()
            Grid.FilterRow.Clear()
            FilterCondition = Nothing
        End Sub
    End Class

    Public Class GridEXTableCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridEXTable)
    End Class

    Public Class GridEXColumn
        Friend Table As GridEXTable
        Private ReadOnly msKey As String
        Private ReadOnly moType As Type
        Private ReadOnly miIndex As Integer
        Private msCaption As String
        Private mbVisible As Boolean = True
        Private miWidth As Integer = 100
        Private miPosition As Integer
        Private msFormatString As String = ""
        Public FilterEditType As FilterEditType

        Friend Sub New(ByVal aoTable As GridEXTable, ByVal asKey As String, ByVal aoType As Type, ByVal aiIndex As Integer)
            Table = aoTable
            msKey = asKey
            moType = aoType
            miIndex = aiIndex
            msCaption = asKey
            miPosition = aiIndex
        End Sub

        Public ReadOnly Property Key() As String
            Get
                Return msKey
            End Get
        End Property
        Public ReadOnly Property Type() As Type
            Get
                Return moType
            End Get
        End Property
        ''' <summary>
        ''' The ordinal of the data column.
        ''' </summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return miIndex
            End Get
        End Property
        Public Property Caption() As String
            Get
                Return msCaption
            End Get
            Set(ByVal Value As String)
                msCaption = If(Value, "")
                Table.Grid.RefreshView()
            End Set
        End Property
        Public Property Visible() As Boolean
            Get
                Return mbVisible
            End Get
            Set(ByVal Value As Boolean)
                mbVisible = Value
                Table.Grid.RefreshView()
            End Set
        End Property
        ''' <summary>
        ''' Width in pixels.
        ''' </summary>
        Public Property Width() As Integer
            Get
                Return miWidth
            End Get
            Set(ByVal Value As Integer)
                miWidth = Value
                Table.Grid.RefreshView()
            End Set
        End Property
        ''' <summary>
        ''' Display order among the table's columns.
        ''' </summary>
        Public Property Position() As Integer
            Get
                Return miPosition
            End Get
            Set(ByVal Value As Integer)
                miPosition = Value
                Table.Grid.RefreshView()
            End Set
        End Property
        Public Property FormatString() As String
            Get
                Return msFormatString
            End Get
            Set(ByVal Value As String)
                msFormatString = If(Value, "")
                Table.Grid.RefreshView()
            End Set
        End Property
        ''' <summary>
        ''' The group over this column, or Nothing.
        ''' </summary>
        Public ReadOnly Property Group() As GridEXGroup
            Get
                For Each loGroup As GridEXGroup In Table.Groups
                    If loGroup.Column Is Me Then Return loGroup
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The value as the grid shows it, with the column's format.
        ''' </summary>
        Friend Function Format(ByVal aoValue As Object) As String
            If aoValue Is Nothing OrElse IsDBNull(aoValue) Then Return ""
            If msFormatString <> "" AndAlso TypeOf aoValue Is IFormattable Then Return CType(aoValue, IFormattable).ToString(msFormatString, Nothing)
            Return aoValue.ToString()
        End Function
    End Class

    Public Class GridEXColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridEXColumn)

        ''' <summary>
        ''' The column of that key, or Nothing.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal asKey As String) As GridEXColumn
            Get
                For Each loColumn As GridEXColumn In Me
                    If String.Equals(loColumn.Key, asKey, StringComparison.OrdinalIgnoreCase) Then Return loColumn
                Next
                Return Nothing
            End Get
        End Property
    End Class

    Public Class GridEXGroup
        Public Column As GridEXColumn
        Public SortOrder As SortOrder
        Friend Collection As GridEXGroupCollection

        ''' <summary>
        ''' The position among the table's groups.
        ''' </summary>
        Public ReadOnly Property Index() As Integer
            Get
                If Collection Is Nothing Then Return -1
                Return Collection.IndexOf(Me)
            End Get
        End Property

        ''' <summary>
        ''' The text before each group's value: the column caption.
        ''' </summary>
        Public ReadOnly Property GroupPrefix() As String
            Get
                Return If(Column Is Nothing, "", Column.Caption & ": ")
            End Get
        End Property
    End Class

    Public Class GridEXGroupCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridEXGroup)
        Private ReadOnly moTable As GridEXTable

        Friend Sub New(ByVal aoTable As GridEXTable)
            moTable = aoTable
        End Sub

        ''' <summary>
        ''' Groups by each group of the array in turn; Nothing slots are passed over.
        ''' </summary>
        Public Sub AddRange(ByVal aoGroups() As GridEXGroup)
            If aoGroups Is Nothing Then Return
            For Each loGroup As GridEXGroup In aoGroups
                If loGroup IsNot Nothing AndAlso loGroup.Column IsNot Nothing Then Add(loGroup)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As GridEXGroup)
            item.Collection = Me
            MyBase.InsertItem(index, item)
            moTable.Grid.OnGroupsChanged()
        End Sub
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            moTable.Grid.OnGroupsChanged()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            moTable.Grid.OnGroupsChanged()
        End Sub
    End Class

    Public Class GridEXSortKey
        Public ReadOnly Column As GridEXColumn
        Public SortOrder As SortOrder
        Public Sub New(ByVal aoColumn As GridEXColumn)
            Column = aoColumn
        End Sub
    End Class

    Public Class GridEXSortKeyCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridEXSortKey)
        Private ReadOnly moTable As GridEXTable

        Friend Sub New(ByVal aoTable As GridEXTable)
            moTable = aoTable
        End Sub
        ''' <summary>
        ''' In this stub only adding or clearing sort keys re-sorts the rows; removing or replacing
        ''' one key leaves the rows as they were until the next refresh. Janus re-sorts on any
        ''' change to its sort keys.
        ''' </summary>
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As GridEXSortKey)
            MyBase.InsertItem(index, item)
            moTable.Grid.RefreshRows()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            moTable.Grid.RefreshRows()
        End Sub
    End Class

    ''' <summary>
    ''' A test on a column (an operator with one or two values), and child conditions joined to it.
    ''' One with neither lets every row through.
    ''' </summary>
    Public Class GridEXFilterCondition
        Implements ICloneable

        Private ReadOnly moColumn As GridEXColumn
        Private ReadOnly meOperator As ConditionOperator
        Private ReadOnly moValue1 As Object
        Private ReadOnly moValue2 As Object
        Private ReadOnly moChildren As New List(Of KeyValuePair(Of LogicalOperator, GridEXFilterCondition))

        Public Sub New()
        End Sub

        Public Sub New(ByVal aoColumn As GridEXColumn, ByVal aeOperator As ConditionOperator, ByVal aoValue As Object)
            Me.New(aoColumn, aeOperator, aoValue, Nothing)
        End Sub

        Public Sub New(ByVal aoColumn As GridEXColumn, ByVal aeOperator As ConditionOperator, ByVal aoValue1 As Object, ByVal aoValue2 As Object)
            moColumn = aoColumn
            meOperator = aeOperator
            moValue1 = aoValue1
            moValue2 = aoValue2
        End Sub

        ''' <summary>
        ''' The child conditions.
        ''' </summary>
        Public ReadOnly Property Conditions() As ICollection
            Get
                Return moChildren
            End Get
        End Property

        Public ReadOnly Property FilterCondition() As GridEXFilterCondition
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Joins a condition with And.
        ''' </summary>
        Public Sub AddCondition(ByVal aoCondition As GridEXFilterCondition)
            AddCondition(LogicalOperator.And, aoCondition)
        End Sub

        Public Sub AddCondition(ByVal aeOperator As LogicalOperator, ByVal aoCondition As GridEXFilterCondition)
            moChildren.Add(New KeyValuePair(Of LogicalOperator, GridEXFilterCondition)(aeOperator, aoCondition))
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim loCopy As New GridEXFilterCondition(moColumn, meOperator, moValue1, moValue2)
            For Each loChild As KeyValuePair(Of LogicalOperator, GridEXFilterCondition) In moChildren
                loCopy.AddCondition(loChild.Key, CType(loChild.Value.Clone(), GridEXFilterCondition))
            Next
            Return loCopy
        End Function

        ''' <summary>
        ''' Whether the row passes: its own test, then each child joined with its operator.
        ''' </summary>
        Friend Function Evaluate(ByVal aoRow As DataRowView) As Boolean
            Dim lbResult As Boolean = True
            If moColumn IsNot Nothing Then lbResult = Test(aoRow)
            Dim lbFirst As Boolean = moColumn Is Nothing
            For Each loChild As KeyValuePair(Of LogicalOperator, GridEXFilterCondition) In moChildren
                Dim lbChild As Boolean = loChild.Value.Evaluate(aoRow)
                If lbFirst Then
                    lbResult = lbChild
                    lbFirst = False
                ElseIf loChild.Key = LogicalOperator.Or Then
                    lbResult = lbResult OrElse lbChild
                Else
                    lbResult = lbResult AndAlso lbChild
                End If
            Next
            Return lbResult
        End Function

        Private Function Test(ByVal aoRow As DataRowView) As Boolean
            If Not aoRow.Row.Table.Columns.Contains(moColumn.Key) Then Return False
            Dim loCell As Object = aoRow(moColumn.Key)
            Select Case meOperator
                Case ConditionOperator.Contains, ConditionOperator.NotContains, ConditionOperator.BeginsWith
                    Dim lsCell As String = If(IsDBNull(loCell), "", CStr(loCell)).ToUpperInvariant()
                    Dim lsValue As String = If(moValue1 Is Nothing OrElse IsDBNull(moValue1), "", CStr(moValue1)).ToUpperInvariant()
                    If meOperator = ConditionOperator.BeginsWith Then Return lsCell.StartsWith(lsValue)
                    Return lsCell.Contains(lsValue) = (meOperator = ConditionOperator.Contains)
                Case ConditionOperator.Between
                    Return Compare(loCell, moValue1) >= 0 AndAlso Compare(loCell, moValue2) <= 0
                Case ConditionOperator.NotBetween
                    Return Not (Compare(loCell, moValue1) >= 0 AndAlso Compare(loCell, moValue2) <= 0)
            End Select
            If IsEmpty(loCell) OrElse IsEmpty(moValue1) Then
                If meOperator = ConditionOperator.Equal Then Return IsEmpty(loCell) AndAlso IsEmpty(moValue1)
                If meOperator = ConditionOperator.NotEqual Then Return IsEmpty(loCell) <> IsEmpty(moValue1)
                Return False
            End If
            Dim liCompare As Integer = Compare(loCell, moValue1)
            Select Case meOperator
                Case ConditionOperator.Equal : Return liCompare = 0
                Case ConditionOperator.NotEqual : Return liCompare <> 0
                Case ConditionOperator.GreaterThan : Return liCompare > 0
                Case ConditionOperator.GreaterThanOrEqualTo : Return liCompare >= 0
                Case ConditionOperator.LessThan : Return liCompare < 0
                Case Else : Return liCompare <= 0
            End Select
        End Function

        Private Shared Function IsEmpty(ByVal aoValue As Object) As Boolean
            Return aoValue Is Nothing OrElse IsDBNull(aoValue)
        End Function

        ''' <summary>
        ''' Compares a cell with a value taken to the cell's type; text ignores case. An empty
        ''' side, or a value that does not convert, sorts first.
        ''' </summary>
        Friend Shared Function Compare(ByVal aoCell As Object, ByVal aoValue As Object) As Integer
            If IsEmpty(aoCell) AndAlso IsEmpty(aoValue) Then Return 0
            If IsEmpty(aoCell) Then Return -1
            If IsEmpty(aoValue) Then Return 1
            Try
                aoValue = Convert.ChangeType(aoValue, aoCell.GetType())
            Catch ex As Exception
                Return String.Compare(aoCell.ToString(), aoValue.ToString(), StringComparison.OrdinalIgnoreCase)
            End Try
            If TypeOf aoCell Is String Then Return String.Compare(CStr(aoCell), CStr(aoValue), StringComparison.OrdinalIgnoreCase)
            Return System.Collections.Comparer.Default.Compare(aoCell, aoValue)
        End Function
    End Class

    ''' <summary>
    ''' A row of the grid: a record, a group header or the filter row.
    ''' </summary>
    Public Class GridEXRow
        Private ReadOnly moGrid As GridEX
        Private ReadOnly meRowType As RowType
        Private ReadOnly moDataRow As DataRowView
        Private ReadOnly msGroupCaption As String
        Friend Position_ As Integer
        Friend ReadOnly Level As Integer
        Friend ReadOnly FilterValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal aoGrid As GridEX, ByVal aeRowType As RowType, ByVal aoDataRow As DataRowView, ByVal asGroupCaption As String, ByVal aiLevel As Integer)
            moGrid = aoGrid
            meRowType = aeRowType
            moDataRow = aoDataRow
            msGroupCaption = asGroupCaption
            Level = aiLevel
        End Sub

        Public ReadOnly Property RowType() As RowType
            Get
                Return meRowType
            End Get
        End Property
        ''' <summary>
        ''' The header text of a group row; Nothing for other rows.
        ''' </summary>
        Public ReadOnly Property GroupCaption() As String
            Get
                Return msGroupCaption
            End Get
        End Property
        ''' <summary>
        ''' The bound row of a record.
        ''' </summary>
        Public ReadOnly Property DataRow() As DataRowView
            Get
                Return moDataRow
            End Get
        End Property
        Public ReadOnly Property GridEX() As GridEX
            Get
                Return moGrid
            End Get
        End Property
        ''' <summary>
        ''' The index of the row in the grid, which Row takes.
        ''' </summary>
        Public ReadOnly Property Position() As Integer
            Get
                Return Position_
            End Get
        End Property
        Public ReadOnly Property Cells() As GridEXCellCollection
            Get
                Return New GridEXCellCollection(Me)
            End Get
        End Property

        Friend Sub Clear()
            FilterValues.Clear()
            moGrid.RefreshView()
        End Sub
    End Class

    Public Class GridEXCellCollection
        Private ReadOnly moRow As GridEXRow
        Friend Sub New(ByVal aoRow As GridEXRow)
            moRow = aoRow
        End Sub
        Default Public ReadOnly Property Item(ByVal aoColumn As GridEXColumn) As GridEXCell
            Get
                Return New GridEXCell(moRow, aoColumn.Key)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal asKey As String) As GridEXCell
            Get
                Return New GridEXCell(moRow, asKey)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A cell: the record's field, or the text typed in the filter row.
    ''' </summary>
    Public Class GridEXCell
        Private ReadOnly moRow As GridEXRow
        Private ReadOnly msKey As String
        Friend Sub New(ByVal aoRow As GridEXRow, ByVal asKey As String)
            moRow = aoRow
            msKey = asKey
        End Sub
        Public Property Value() As Object
            Get
                If moRow.RowType = RowType.FilterRow Then
                    Dim loValue As Object = Nothing
                    moRow.FilterValues.TryGetValue(msKey, loValue)
                    Return loValue
                End If
                If moRow.DataRow Is Nothing OrElse Not moRow.DataRow.Row.Table.Columns.Contains(msKey) Then Return Nothing
                Return moRow.DataRow(msKey)
            End Get
            Set(ByVal Value As Object)
                If moRow.RowType = RowType.FilterRow Then
                    moRow.FilterValues(msKey) = Value
                    moRow.GridEX.RefreshView()
                ElseIf moRow.DataRow IsNot Nothing Then
                    moRow.DataRow(msKey) = If(Value, DBNull.Value)
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' In this stub the selected items are plain integers, unlike Janus, whose selected items are
    ''' objects that can give their row.
    ''' </summary>
    Public Class GridEXSelectedItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of Integer)
    End Class
End Namespace
