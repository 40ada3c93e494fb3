' Stand-in for the Janus grid (see README): a grid over a data set's table, shown through a
' DataGridView, with a filter row, groups, sort keys, a layout string, a field chooser and a print
' document.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace Janus.Windows.GridEX
    Public Class GridEX
        Inherits System.Windows.Forms.Control
        Implements ISupportInitialize

        ''' <summary>
        ''' The Row value that makes the filter row current.
        ''' </summary>
        Friend Const FilterRowPosition As Integer = -2

        Friend ReadOnly View As New GridView(Me)
        Private ReadOnly moGroupByBox As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 28, .Visible = False, .BackColor = SystemColors.ControlDark}
        Private moDataSource As Object
        Private msDataMember As String = ""
        Private moDataView As DataView
        Private ReadOnly moRows As New List(Of GridEXRow)
        Private miRow As Integer = -3
        Private meFilterMode As FilterMode = FilterMode.None
        Private mbGroupsExpanded As Boolean = True
        Private mbGroupByBoxVisible As Boolean
        Private meAllowEdit As InheritableBoolean = InheritableBoolean.Default
        Private msGroupByBoxInfoText As String = "Drag a column header here to group by that column"
        Private moFieldChooser As Form
        Private miUpdating As Integer

        Public ReadOnly Tables As New GridEXTableCollection
        Public ReadOnly FilterRow As GridEXRow
        Public ReadOnly SelectedItems As New GridEXSelectedItemCollection
        Public ReadOnly RowFormatStyle As New GridEXFormatStyle
        Public ReadOnly FilterRowFormatStyle As New GridEXFormatStyle
        Public ReadOnly SelectedFormatStyle As New GridEXFormatStyle
        Public SelectionMode As SelectionMode
        Public RowHeaders As InheritableBoolean
        Public ContinuousScroll As Boolean
        Public RecordNavigator As Boolean
        Public TabKeyBehavior As TabKeyBehavior
        Public AllowRemoveColumns As InheritableBoolean

        Public Event GroupsChanging As EventHandler(Of GroupsChangingEventArgs)
        Public Event GroupsChanged As EventHandler(Of GroupsChangedEventArgs)
        Public Event ColumnMoved As EventHandler(Of ColumnActionEventArgs)
        Public Event SortKeysChanged As EventHandler
        Public Event FormattingRow As EventHandler(Of RowLoadEventArgs)
        Public Event EditingCell As EventHandler(Of EditingCellEventArgs)

        Public Sub New()
            FilterRow = New GridEXRow(Me, RowType.FilterRow, Nothing, Nothing, 0)
            FilterRow.Position_ = FilterRowPosition
            View.Dock = DockStyle.Fill
            Me.Controls.Add(View)
            Me.Controls.Add(moGroupByBox)
            Me.Size = New Size(300, 200)
            ShowGroupByBox()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            miUpdating += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            miUpdating -= 1
            RefreshView()
        End Sub

#Region " Binding and structure "
        ''' <summary>
        ''' The bound data set; setting it with a DataMember builds the structure.
        ''' </summary>
        Public Property DataSource() As Object
            Get
                Return moDataSource
            End Get
            Set(ByVal Value As Object)
                SetDataBinding(Value, msDataMember)
            End Set
        End Property

        Public Property DataMember() As String
            Get
                Return msDataMember
            End Get
            Set(ByVal Value As String)
                SetDataBinding(moDataSource, Value)
            End Set
        End Property

        Public Sub SetDataBinding(ByVal aoDataSource As Object, ByVal asDataMember As String)
            moDataSource = aoDataSource
            msDataMember = If(asDataMember, "")
            If moDataView IsNot Nothing Then RemoveHandler moDataView.ListChanged, AddressOf DataView_ListChanged
            moDataView = Nothing
            Dim loTable As DataTable = BoundTable()
            If loTable IsNot Nothing Then
                moDataView = New DataView(loTable)
                AddHandler moDataView.ListChanged, AddressOf DataView_ListChanged
                RetrieveStructure(False)
            Else
                ClearStructure()
            End If
        End Sub

        Private Function BoundTable() As DataTable
            Dim loSet As DataSet = TryCast(moDataSource, DataSet)
            If loSet Is Nothing OrElse Not loSet.Tables.Contains(msDataMember) Then Return Nothing
            Return loSet.Tables(msDataMember)
        End Function

        Public ReadOnly Property RootTable() As GridEXTable
            Get
                If Tables.Count = 0 Then Return Nothing
                Return Tables(0)
            End Get
        End Property

        Public Sub RetrieveStructure()
            RetrieveStructure(False)
        End Sub

        ''' <summary>
        ''' One column per data column in ordinal order; with abHierarchical, a table for each
        ''' child relation as well, depth first.
        ''' </summary>
        Public Sub RetrieveStructure(ByVal abHierarchical As Boolean)
            Tables.Clear()
            Dim loTable As DataTable = BoundTable()
            If loTable IsNot Nothing Then AddTable(loTable, abHierarchical)
            RefreshRows()
        End Sub

        Private Sub AddTable(ByVal aoTable As DataTable, ByVal abHierarchical As Boolean)
            Dim loGridTable As New GridEXTable(Me, aoTable.TableName)
            For Each loColumn As DataColumn In aoTable.Columns
                loGridTable.Columns.Add(New GridEXColumn(loGridTable, loColumn.ColumnName, loColumn.DataType, loColumn.Ordinal))
                ' Decimal (money) columns start with the currency format.
                If loColumn.DataType Is GetType(Decimal) Then loGridTable.Columns(loColumn.Ordinal).FormatString = "c"
            Next
            Tables.Add(loGridTable)
            If abHierarchical Then
                For Each loRelation As DataRelation In aoTable.ChildRelations
                    AddTable(loRelation.ChildTable, True)
                Next
            End If
        End Sub

        Public Sub ClearStructure()
            Tables.Clear()
            RefreshRows()
        End Sub

        Private Sub DataView_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If e.ListChangedType <> ListChangedType.ItemChanged Then RefreshRows() Else View.Invalidate()
        End Sub
#End Region

#Region " Rows "
        ''' <summary>
        ''' Builds the shown rows: the records the root filter lets through, ordered by the groups
        ''' and then the sort keys, with a header row before each group.
        ''' </summary>
        Friend Sub RefreshRows()
            moRows.Clear()
            If moDataView IsNot Nothing AndAlso RootTable IsNot Nothing Then
                Dim loRecords As New List(Of DataRowView)
                Dim loFilter As GridEXFilterCondition = RootTable.FilterCondition
                For Each loRow As DataRowView In moDataView
                    If loFilter Is Nothing OrElse loFilter.Evaluate(loRow) Then loRecords.Add(loRow)
                Next
                Dim loOrder As New List(Of KeyValuePair(Of GridEXColumn, SortOrder))
                For Each loGroup As GridEXGroup In RootTable.Groups
                    loOrder.Add(New KeyValuePair(Of GridEXColumn, SortOrder)(loGroup.Column, loGroup.SortOrder))
                Next
                For Each loKey As GridEXSortKey In RootTable.SortKeys
                    loOrder.Add(New KeyValuePair(Of GridEXColumn, SortOrder)(loKey.Column, loKey.SortOrder))
                Next
                Dim loSorted As List(Of DataRowView) = loRecords.Select(Function(r, i) New KeyValuePair(Of DataRowView, Integer)(r, i)).
                    OrderBy(Function(p) p, New RowComparer(loOrder)).Select(Function(p) p.Key).ToList()
                AddGroupRows(loSorted, 0)
                For i As Integer = 0 To moRows.Count - 1
                    moRows(i).Position_ = i
                    If moRows(i).RowType = RowType.Record Then RaiseEvent FormattingRow(Me, New RowLoadEventArgs(moRows(i)))
                Next
            End If
            If miRow >= moRows.Count OrElse (miRow < 0 AndAlso miRow <> FilterRowPosition) Then miRow = FirstRow()
            If miRow = FilterRowPosition AndAlso meFilterMode = FilterMode.None Then miRow = FirstRow()
            RefreshView()
        End Sub

        Private Sub AddGroupRows(ByVal aoRows As List(Of DataRowView), ByVal aiLevel As Integer)
            If aiLevel >= RootTable.Groups.Count Then
                For Each loRow As DataRowView In aoRows
                    moRows.Add(New GridEXRow(Me, RowType.Record, loRow, Nothing, aiLevel))
                Next
                Return
            End If
            Dim loColumn As GridEXColumn = RootTable.Groups(aiLevel).Column
            Dim liStart As Integer = 0
            Do While liStart < aoRows.Count
                Dim loValue As Object = aoRows(liStart)(loColumn.Key)
                Dim liEnd As Integer = liStart
                Do While liEnd < aoRows.Count AndAlso GridEXFilterCondition.Compare(aoRows(liEnd)(loColumn.Key), loValue) = 0
                    liEnd += 1
                Loop
                moRows.Add(New GridEXRow(Me, RowType.GroupHeader, Nothing, RootTable.Groups(aiLevel).GroupPrefix & loColumn.Format(loValue), aiLevel))
                If mbGroupsExpanded Then AddGroupRows(aoRows.GetRange(liStart, liEnd - liStart), aiLevel + 1)
                liStart = liEnd
            Loop
        End Sub

        Private Class RowComparer
            Implements IComparer(Of KeyValuePair(Of DataRowView, Integer))
            Private ReadOnly moOrder As List(Of KeyValuePair(Of GridEXColumn, SortOrder))
            Public Sub New(ByVal aoOrder As List(Of KeyValuePair(Of GridEXColumn, SortOrder)))
                moOrder = aoOrder
            End Sub
            Public Function Compare(ByVal x As KeyValuePair(Of DataRowView, Integer), ByVal y As KeyValuePair(Of DataRowView, Integer)) As Integer Implements IComparer(Of KeyValuePair(Of DataRowView, Integer)).Compare
                For Each loKey As KeyValuePair(Of GridEXColumn, SortOrder) In moOrder
                    Dim liCompare As Integer = GridEXFilterCondition.Compare(x.Key(loKey.Key.Key), y.Key(loKey.Key.Key))
                    If liCompare <> 0 Then Return If(loKey.Value = SortOrder.Descending, -liCompare, liCompare)
                Next
                Return x.Value.CompareTo(y.Value)
            End Function
        End Class

        ''' <summary>
        ''' The number of rows shown, group headers included.
        ''' </summary>
        Public ReadOnly Property RowCount() As Integer
            Get
                Return moRows.Count
            End Get
        End Property

        ''' <summary>
        ''' The current row's index; FilterRow.Position for the filter row, -3 for none.
        ''' </summary>
        Public Property Row() As Integer
            Get
                Return miRow
            End Get
            Set(ByVal Value As Integer)
                miRow = Value
                View.ShowCurrentRow()
            End Set
        End Property

        Public Function GetRow() As GridEXRow
            If miRow = FilterRowPosition Then Return FilterRow
            Return GetRow(miRow)
        End Function

        Public Function GetRow(ByVal aiPosition As Integer) As GridEXRow
            If aiPosition < 0 OrElse aiPosition >= moRows.Count Then Return Nothing
            Return moRows(aiPosition)
        End Function

        ''' <summary>
        ''' The records shown, without group headers.
        ''' </summary>
        Public Function GetRows() As GridEXRow()
            Return moRows.Where(Function(r) r.RowType = RowType.Record).ToArray()
        End Function

        ''' <summary>
        ''' The first row's index, or -3 when no row is shown.
        ''' </summary>
        Private Function FirstRow() As Integer
            Return If(moRows.Count > 0, 0, -3)
        End Function

        Public Sub MoveFirst()
            Row = FirstRow()
        End Sub

        ''' <summary>
        ''' Moves to the first record, from the top, that the condition lets through.
        ''' </summary>
        Public Function Find(ByVal aoCondition As GridEXFilterCondition, ByVal aiStartRow As Integer, ByVal aiDirection As Integer) As Boolean
            ' aiStartRow and aiDirection are never read here, so the scan always starts at row 0
            ' and runs downward. The Janus grid's Find starts at the given row and searches in the
            ' given direction.
            For i As Integer = 0 To moRows.Count - 1
                If moRows(i).RowType = RowType.Record AndAlso aoCondition.Evaluate(moRows(i).DataRow) Then
                    Row = i
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' A field of the current record; Nothing without one.
        ''' </summary>
        Public Function GetValue(ByVal asColumnKey As String) As Object
            Dim loRow As GridEXRow = GetRow()
            If loRow Is Nothing OrElse loRow.DataRow Is Nothing Then Return Nothing
            Return loRow.Cells(asColumnKey).Value
        End Function

        ''' <summary>
        ''' The shown columns of the selected rows (or the current one), tab separated, a line each.
        ''' </summary>
        Public Function GetClipString() As String
            Dim loIndexes As IEnumerable(Of Integer) = If(SelectedItems.Count > 0, SelectedItems, New Integer() {miRow})
            Dim loColumns As List(Of GridEXColumn) = ShownColumns()
            Dim loText As New System.Text.StringBuilder
            For Each liIndex As Integer In loIndexes
                Dim loRow As GridEXRow = GetRow(liIndex)
                If loRow Is Nothing Then Continue For
                If loRow.RowType = RowType.GroupHeader Then
                    loText.AppendLine(loRow.GroupCaption)
                Else
                    loText.AppendLine(String.Join(vbTab, loColumns.Select(Function(c) c.Format(loRow.DataRow(c.Key)))))
                End If
            Next
            Return loText.ToString()
        End Function
#End Region

#Region " Filter row "
        Public Property FilterMode() As FilterMode
            Get
                Return meFilterMode
            End Get
            Set(ByVal Value As FilterMode)
                meFilterMode = Value
                If Value = FilterMode.None AndAlso miRow = FilterRowPosition Then miRow = FirstRow()
                RefreshView()
            End Set
        End Property

        Public Property AllowEdit() As InheritableBoolean
            Get
                Return meAllowEdit
            End Get
            Set(ByVal Value As InheritableBoolean)
                meAllowEdit = Value
                RefreshView()
            End Set
        End Property
#End Region

#Region " Groups and records "
        Public Sub ExpandRecords()
            SetGroupsExpanded(True)
        End Sub

        Public Sub CollapseRecords()
            SetGroupsExpanded(False)
        End Sub

        Public Sub CollapseGroups()
            SetGroupsExpanded(False)
        End Sub

        Private Sub SetGroupsExpanded(ByVal abExpanded As Boolean)
            If mbGroupsExpanded = abExpanded Then Return
            mbGroupsExpanded = abExpanded
            RefreshRows()
        End Sub

        Friend Sub OnGroupsChanged()
            RefreshRows()
            ShowGroupByBox()
            RaiseEvent GroupsChanged(Me, New GroupsChangedEventArgs())
        End Sub

        Public Property GroupByBoxVisible() As Boolean
            Get
                Return mbGroupByBoxVisible
            End Get
            Set(ByVal Value As Boolean)
                mbGroupByBoxVisible = Value
                moGroupByBox.Visible = Value
            End Set
        End Property

        Public Property GroupByBoxInfoText() As String
            Get
                Return msGroupByBoxInfoText
            End Get
            Set(ByVal Value As String)
                msGroupByBoxInfoText = Value
                ShowGroupByBox()
            End Set
        End Property

        ''' <summary>
        ''' The group-by box shows the prompt, or a button per group that ungroups it when clicked.
        ''' </summary>
        Private Sub ShowGroupByBox()
            moGroupByBox.Controls.Clear()
            If RootTable Is Nothing OrElse RootTable.Groups.Count = 0 Then
                moGroupByBox.Controls.Add(New Label With {.Text = msGroupByBoxInfoText, .AutoSize = True, .Margin = New Padding(6)})
                Return
            End If
            For Each loGroup As GridEXGroup In RootTable.Groups
                Dim loButton As New Button With {.Text = loGroup.Column.Caption, .AutoSize = True, .Tag = loGroup}
                AddHandler loButton.Click, AddressOf GroupButton_Click
                moGroupByBox.Controls.Add(loButton)
            Next
        End Sub

        Private Sub GroupButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim loGroup As GridEXGroup = CType(CType(sender, Button).Tag, GridEXGroup)
            Dim loArgs As New GroupsChangingEventArgs(GroupChangeAction.Ungroup, loGroup)
            RaiseEvent GroupsChanging(Me, loArgs)
            If Not loArgs.Cancel Then RootTable.Groups.Remove(loGroup)
        End Sub

        Friend Sub OnUserSorted(ByVal aoColumn As GridEXColumn)
            Dim loKey As GridEXSortKey = RootTable.SortKeys.FirstOrDefault(Function(k) k.Column Is aoColumn)
            Dim loNew As New GridEXSortKey(aoColumn)
            If loKey IsNot Nothing AndAlso loKey.SortOrder = SortOrder.Ascending Then loNew.SortOrder = SortOrder.Descending
            RootTable.SortKeys.Clear()
            RootTable.SortKeys.Add(loNew)
            RaiseEvent SortKeysChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnUserMovedColumns()
            Dim loMoved As GridEXColumn = Nothing
            For Each loColumn As DataGridViewColumn In View.Columns
                Dim loGridColumn As GridEXColumn = CType(loColumn.Tag, GridEXColumn)
                If loGridColumn.Position <> loColumn.DisplayIndex Then loMoved = loGridColumn
                loGridColumn.Position = loColumn.DisplayIndex
            Next
            If loMoved IsNot Nothing Then RaiseEvent ColumnMoved(Me, New ColumnActionEventArgs(loMoved))
        End Sub

        Friend Function OnEditingCell(ByVal aoColumn As GridEXColumn) As Boolean
            Dim loArgs As New EditingCellEventArgs(aoColumn)
            RaiseEvent EditingCell(Me, loArgs)
            Return Not loArgs.Cancel
        End Function
#End Region

#Region " Columns "
        ''' <summary>
        ''' When on, the shown columns stretch to fill the grid.
        ''' </summary>
        Public Property ColumnAutoResize() As Boolean
            Get
                Return View.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            End Get
            Set(ByVal Value As Boolean)
                View.AutoSizeColumnsMode = If(Value, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
            End Set
        End Property

        Public Sub AutoSizeColumns()
            For Each loTable As GridEXTable In Tables
                AutoSizeColumns(loTable)
            Next
        End Sub

        ''' <summary>
        ''' Sets each column's width to its widest caption or value.
        ''' </summary>
        Public Sub AutoSizeColumns(ByVal aoTable As GridEXTable)
            Dim loSet As DataSet = TryCast(moDataSource, DataSet)
            If loSet Is Nothing OrElse Not loSet.Tables.Contains(aoTable.Key) Then Return
            miUpdating += 1
            For Each loColumn As GridEXColumn In aoTable.Columns
                Dim liWidth As Integer = TextRenderer.MeasureText(loColumn.Caption, Me.Font).Width
                For Each loRow As DataRow In loSet.Tables(aoTable.Key).Rows
                    If loRow.RowState <> DataRowState.Deleted Then liWidth = Math.Max(liWidth, TextRenderer.MeasureText(loColumn.Format(loRow(loColumn.Key)), Me.Font).Width)
                Next
                loColumn.Width = liWidth + 16
            Next
            miUpdating -= 1
            RefreshView()
        End Sub

        Friend Function ShownColumns() As List(Of GridEXColumn)
            If RootTable Is Nothing Then Return New List(Of GridEXColumn)
            Return RootTable.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.Position).ThenBy(Function(c) c.Index).ToList()
        End Function

        ''' <summary>
        ''' Shows the columns, the filter row and the rows again.
        ''' </summary>
        Friend Sub RefreshView()
            If miUpdating = 0 Then View.Rebuild()
        End Sub
#End Region

#Region " Layout "
        ''' <summary>
        ''' The tables with their columns, groups and sort keys; setting it rebuilds them over the
        ''' bound data set.
        ''' </summary>
        Public Property LayoutData() As String
            Get
                Dim loLayout As New XElement("Layout")
                For Each loTable As GridEXTable In Tables
                    loLayout.Add(New XElement("Table", New XAttribute("Key", loTable.Key),
                        loTable.Columns.Select(Function(c) New XElement("Column", New XAttribute("Key", c.Key), New XAttribute("Caption", c.Caption),
                            New XAttribute("Visible", c.Visible), New XAttribute("Width", c.Width), New XAttribute("Position", c.Position),
                            New XAttribute("Format", c.FormatString), New XAttribute("FilterEditType", c.FilterEditType))),
                        loTable.Groups.Select(Function(g) New XElement("Group", New XAttribute("Column", g.Column.Key), New XAttribute("SortOrder", g.SortOrder))),
                        loTable.SortKeys.Select(Function(k) New XElement("SortKey", New XAttribute("Column", k.Column.Key), New XAttribute("SortOrder", k.SortOrder)))))
                Next
                Return loLayout.ToString()
            End Get
            Set(ByVal Value As String)
                Dim loSet As DataSet = TryCast(moDataSource, DataSet)
                If loSet Is Nothing OrElse String.IsNullOrEmpty(Value) Then Return
                miUpdating += 1
                Tables.Clear()
                For Each loTableElement As XElement In XElement.Parse(Value).Elements("Table")
                    Dim lsKey As String = loTableElement.Attribute("Key").Value
                    If Not loSet.Tables.Contains(lsKey) Then Continue For
                    Dim loTable As New GridEXTable(Me, lsKey)
                    Tables.Add(loTable)
                    For Each loElement As XElement In loTableElement.Elements("Column")
                        Dim loData As DataColumn = loSet.Tables(lsKey).Columns(loElement.Attribute("Key").Value)
                        If loData Is Nothing Then Continue For
                        Dim loColumn As New GridEXColumn(loTable, loData.ColumnName, loData.DataType, loData.Ordinal)
                        loColumn.Caption = loElement.Attribute("Caption").Value
                        loColumn.Visible = CBool(loElement.Attribute("Visible").Value)
                        loColumn.Width = CInt(loElement.Attribute("Width").Value)
                        loColumn.Position = CInt(loElement.Attribute("Position").Value)
                        loColumn.FormatString = loElement.Attribute("Format").Value
                        loColumn.FilterEditType = CType([Enum].Parse(GetType(FilterEditType), loElement.Attribute("FilterEditType").Value), FilterEditType)
                        loTable.Columns.Add(loColumn)
                    Next
                    For Each loElement As XElement In loTableElement.Elements("Group")
                        loTable.Groups.Add(New GridEXGroup With {.Column = loTable.Columns(loElement.Attribute("Column").Value),
                            .SortOrder = CType([Enum].Parse(GetType(SortOrder), loElement.Attribute("SortOrder").Value), SortOrder)})
                    Next
                    For Each loElement As XElement In loTableElement.Elements("SortKey")
                        loTable.SortKeys.Add(New GridEXSortKey(loTable.Columns(loElement.Attribute("Column").Value)) With {
                            .SortOrder = CType([Enum].Parse(GetType(SortOrder), loElement.Attribute("SortOrder").Value), SortOrder)})
                    Next
                Next
                miUpdating -= 1
                RefreshRows()
                ShowGroupByBox()
            End Set
        End Property
        ''' <summary>
        ''' Applies a layout: one that LayoutData gave, or a designer layout, of which AllowEdit and
        ''' GroupByBoxVisible are read.
        ''' </summary>
        Public Sub LoadLayout(ByVal aoLayout As GridEXLayout)
            If aoLayout Is Nothing OrElse String.IsNullOrEmpty(aoLayout.LayoutString) Then Return
            Dim loLayout As XElement = XElement.Parse(aoLayout.LayoutString)
            If loLayout.Name = "Layout" Then
                LayoutData = aoLayout.LayoutString
                Return
            End If
            If loLayout.Element("AllowEdit") IsNot Nothing Then AllowEdit = If(CBool(loLayout.Element("AllowEdit").Value), InheritableBoolean.True, InheritableBoolean.False)
            If loLayout.Element("GroupByBoxVisible") IsNot Nothing Then GroupByBoxVisible = CBool(loLayout.Element("GroupByBoxVisible").Value)
        End Sub
#End Region

#Region " Field chooser "
        Public ReadOnly Property IsFieldChooserVisible() As Boolean
            Get
                Return moFieldChooser IsNot Nothing AndAlso moFieldChooser.Visible
            End Get
        End Property

        ''' <summary>
        ''' A small window listing the hidden columns; ticking one shows it.
        ''' </summary>
        Public Sub ShowFieldChooser(ByVal aoOwner As Form, ByVal asCaption As String)
            HideFieldChooser()
            Dim loList As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .DisplayMember = "Caption"}
            If RootTable IsNot Nothing Then
                For Each loColumn As GridEXColumn In RootTable.Columns.Where(Function(c) Not c.Visible)
                    loList.Items.Add(loColumn)
                Next
            End If
            AddHandler loList.ItemCheck, Sub(s, e) CType(loList.Items(e.Index), GridEXColumn).Visible = (e.NewValue = CheckState.Checked)
            moFieldChooser = New Form With {.Text = asCaption, .FormBorderStyle = FormBorderStyle.SizableToolWindow, .Size = New Size(180, 240),
                .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterParent}
            moFieldChooser.Controls.Add(loList)
            moFieldChooser.Show(aoOwner)
        End Sub

        Public Sub HideFieldChooser()
            If moFieldChooser IsNot Nothing Then moFieldChooser.Close()
            moFieldChooser = Nothing
        End Sub
#End Region

        Friend Sub RaiseKeyUp(ByVal e As KeyEventArgs)
            OnKeyUp(e)
        End Sub

        Friend Sub RaiseMouseDown(ByVal e As MouseEventArgs)
            OnMouseDown(e)
        End Sub

        Friend Sub RaiseDoubleClick(ByVal e As EventArgs)
            OnDoubleClick(e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then HideFieldChooser()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' Prints the grid's shown rows under the page header.
    ''' </summary>
    Public Class GridEXPrintDocument
        Inherits System.Drawing.Printing.PrintDocument

        Public GridEX As GridEX
        ''' <summary>
        ''' OnPrintPage reads only GridEX, PageHeaderLeft and PageHeaderCenter. This field,
        ''' PageHeaderRight, the footers, FitColumns and the other print settings are never drawn or
        ''' applied in this stub, though the Janus print document uses them.
        ''' </summary>
        Public CardColumnsPerPage As Integer
        Public ExpandFarColumn As Boolean
        Public FitColumns As FitColumnsMode
        Public PageHeaderLeft As String = ""
        Public PageHeaderCenter As String = ""
        Public PageHeaderRight As String = ""
        Public PageFooterLeft As String = ""
        Public PageFooterCenter As String = ""
        Public PageFooterRight As String = ""
        Public PrintBackgroundImage As Boolean
        Public PrintCollapsedRows As Boolean
        Public PrintHierarchical As Boolean
        Private miNextRow As Integer

        Protected Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
            miNextRow = 0
            MyBase.OnBeginPrint(e)
        End Sub

        Protected Overrides Sub OnPrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            Dim loFont As Font = If(GridEX Is Nothing, SystemFonts.DefaultFont, GridEX.Font)
            Dim loBounds As Rectangle = e.MarginBounds
            Dim liLine As Integer = loFont.Height + 4
            Dim liY As Integer = loBounds.Top
            Dim loCenter As New StringFormat With {.Alignment = StringAlignment.Center}
            e.Graphics.DrawString(PageHeaderLeft, loFont, Brushes.Black, loBounds.Left, liY)
            e.Graphics.DrawString(PageHeaderCenter, loFont, Brushes.Black, New RectangleF(loBounds.Left, liY, loBounds.Width, liLine), loCenter)
            liY += liLine * 2
            If GridEX Is Nothing Then Return
            Dim loColumns As List(Of GridEXColumn) = GridEX.ShownColumns()
            Dim lsHeader As String = String.Join("    ", loColumns.Select(Function(c) c.Caption))
            e.Graphics.DrawString(lsHeader, loFont, Brushes.Black, loBounds.Left, liY)
            liY += liLine
            Dim liFirst As Integer = miNextRow
            Do While miNextRow < GridEX.RowCount AndAlso (liY + liLine <= loBounds.Bottom OrElse miNextRow = liFirst)
                Dim loRow As GridEXRow = GridEX.GetRow(miNextRow)
                Dim lsText As String = If(loRow.RowType = RowType.GroupHeader, loRow.GroupCaption,
                    String.Join("    ", loColumns.Select(Function(c) c.Format(loRow.DataRow(c.Key)))))
                e.Graphics.DrawString(lsText, loFont, Brushes.Black, loBounds.Left, liY)
                liY += liLine
                miNextRow += 1
            Loop
            e.HasMorePages = miNextRow < GridEX.RowCount
        End Sub
    End Class
End Namespace
