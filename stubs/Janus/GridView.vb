' Stand-in for the Janus grid (see README): the DataGridView that shows a GridEX's filter row,
' group headers and records, and hands the user's keys, edits, sorting and column moves to it.
Namespace Janus.Windows.GridEX
    Friend Class GridView
        Inherits DataGridView

        Private ReadOnly moGrid As GridEX
        Private mbRebuilding As Boolean

        Public Sub New(ByVal aoGrid As GridEX)
            moGrid = aoGrid
            Me.VirtualMode = True
            Me.AllowUserToAddRows = False
            Me.AllowUserToDeleteRows = False
            Me.AllowUserToOrderColumns = True
            Me.RowHeadersWidth = 24
            Me.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Me.MultiSelect = False
        End Sub

        Private ReadOnly Property Offset() As Integer
            Get
                Return If(moGrid.FilterMode = FilterMode.None, 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' The grid row shown at a view row index.
        ''' </summary>
        Private Function RowAt(ByVal aiIndex As Integer) As GridEXRow
            If aiIndex < Offset Then Return moGrid.FilterRow
            Return moGrid.GetRow(aiIndex - Offset)
        End Function

        Friend Sub Rebuild()
            mbRebuilding = True
            Try
                Dim loColumns As List(Of GridEXColumn) = moGrid.ShownColumns()
                If Me.Columns.Count <> loColumns.Count OrElse Enumerable.Range(0, loColumns.Count).Any(Function(i) Me.Columns(i).Tag IsNot loColumns(i)) Then
                    Me.RowCount = 0
                    Me.Columns.Clear()
                    For Each loColumn As GridEXColumn In loColumns
                        Me.Columns.Add(New DataGridViewTextBoxColumn With {.Tag = loColumn, .SortMode = DataGridViewColumnSortMode.Programmatic})
                    Next
                End If
                For Each loColumn As DataGridViewColumn In Me.Columns
                    Dim loGridColumn As GridEXColumn = CType(loColumn.Tag, GridEXColumn)
                    loColumn.HeaderText = loGridColumn.Caption
                    If Me.AutoSizeColumnsMode <> DataGridViewAutoSizeColumnsMode.Fill Then loColumn.Width = Math.Max(loGridColumn.Width, 5)
                Next
                Me.RowCount = If(Me.Columns.Count = 0, 0, moGrid.RowCount + Offset)
                If Offset = 1 AndAlso Me.RowCount > 0 Then Me.Rows(0).DefaultCellStyle.BackColor = Color.LightYellow
                Me.Invalidate()
            Finally
                mbRebuilding = False
            End Try
            ShowCurrentRow()
        End Sub

        ''' <summary>
        ''' Puts the view's current cell on the grid's current row.
        ''' </summary>
        Friend Sub ShowCurrentRow()
            If mbRebuilding OrElse Me.Columns.Count = 0 Then Return
            Dim liIndex As Integer = If(moGrid.Row = GridEX.FilterRowPosition, 0, moGrid.Row + Offset)
            If liIndex < 0 OrElse liIndex >= Me.RowCount OrElse (moGrid.Row = GridEX.FilterRowPosition AndAlso Offset = 0) Then Return
            Dim loColumn As Integer = If(Me.CurrentCell Is Nothing, 0, Me.CurrentCell.ColumnIndex)
            mbRebuilding = True
            Try
                If Me.CurrentCell Is Nothing OrElse Me.CurrentCell.RowIndex <> liIndex Then Me.CurrentCell = Me(loColumn, liIndex)
            Catch ex As InvalidOperationException
            Finally
                mbRebuilding = False
            End Try
        End Sub

        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If mbRebuilding OrElse Me.CurrentCell Is Nothing Then Return
            Dim liIndex As Integer = Me.CurrentCell.RowIndex
            moGrid.Row = If(liIndex < Offset, GridEX.FilterRowPosition, liIndex - Offset)
        End Sub

        Protected Overrides Sub OnCellValueNeeded(ByVal e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValueNeeded(e)
            Dim loRow As GridEXRow = RowAt(e.RowIndex)
            If loRow Is Nothing Then Return
            Dim loColumn As GridEXColumn = CType(Me.Columns(e.ColumnIndex).Tag, GridEXColumn)
            Select Case loRow.RowType
                Case RowType.FilterRow
                    e.Value = loRow.Cells(loColumn).Value
                Case RowType.GroupHeader
                    e.Value = If(e.ColumnIndex = 0, New String(" "c, loRow.Level * 2) & loRow.GroupCaption, "")
                Case Else
                    e.Value = loColumn.Format(loRow.DataRow(loColumn.Key))
            End Select
        End Sub

        ''' <summary>
        ''' Typed text goes to the filter row's cell, or, when editing is allowed, to the record.
        ''' </summary>
        Protected Overrides Sub OnCellValuePushed(ByVal e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValuePushed(e)
            Dim loRow As GridEXRow = RowAt(e.RowIndex)
            If loRow Is Nothing Then Return
            Dim loColumn As GridEXColumn = CType(Me.Columns(e.ColumnIndex).Tag, GridEXColumn)
            If loRow.RowType = RowType.FilterRow Then
                loRow.FilterValues(loColumn.Key) = e.Value
            ElseIf loRow.RowType = RowType.Record Then
                Dim loValue As Object = DBNull.Value
                If e.Value IsNot Nothing AndAlso CStr(e.Value) <> "" Then loValue = Convert.ChangeType(e.Value, loColumn.Type)
                loRow.DataRow(loColumn.Key) = loValue
            End If
        End Sub

        Protected Overrides Sub OnCellBeginEdit(ByVal e As DataGridViewCellCancelEventArgs)
            MyBase.OnCellBeginEdit(e)
            Dim loRow As GridEXRow = RowAt(e.RowIndex)
            If loRow Is Nothing OrElse loRow.RowType = RowType.GroupHeader Then
                e.Cancel = True
            ElseIf loRow.RowType = RowType.Record Then
                e.Cancel = moGrid.AllowEdit <> InheritableBoolean.True OrElse Not moGrid.OnEditingCell(CType(Me.Columns(e.ColumnIndex).Tag, GridEXColumn))
            End If
        End Sub

        Protected Overrides Sub OnEditingControlShowing(ByVal e As DataGridViewEditingControlShowingEventArgs)
            MyBase.OnEditingControlShowing(e)
            RemoveHandler e.Control.KeyUp, AddressOf Editor_KeyUp
            AddHandler e.Control.KeyUp, AddressOf Editor_KeyUp
        End Sub

        Private Sub Editor_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            OnKeyUp(e)
        End Sub

        ''' <summary>
        ''' Keys reach the grid's own KeyUp, from the view and from its cell editors.
        ''' </summary>
        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            moGrid.RaiseKeyUp(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            moGrid.RaiseMouseDown(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            moGrid.RaiseDoubleClick(e)
        End Sub

        ''' <summary>
        ''' Enter ends the edit and stays on the row, so the filter row can be applied.
        ''' </summary>
        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            If keyData = Keys.Enter Then
                Me.EndEdit()
                Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
            If e.KeyData = Keys.Enter Then Return True
            Return MyBase.ProcessDataGridViewKey(e)
        End Function

        Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            If e.Button = MouseButtons.Left Then moGrid.OnUserSorted(CType(Me.Columns(e.ColumnIndex).Tag, GridEXColumn))
        End Sub

        Protected Overrides Sub OnColumnDisplayIndexChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnDisplayIndexChanged(e)
            If Not mbRebuilding Then BeginInvokeIfCreated(AddressOf moGrid.OnUserMovedColumns)
        End Sub

        Private Sub BeginInvokeIfCreated(ByVal aoAction As Action)
            If Me.IsHandleCreated Then Me.BeginInvoke(aoAction)
        End Sub
    End Class
End Namespace
