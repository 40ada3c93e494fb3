' Wraps a Janus GridEX grid with a shared look, keyboard shortcuts, a typed filter row, and
' reloading from a stored SQL command. Load takes the DataSet already bound as DataSource, refills
' it through Library.App.FillData and then styles the grid. The KeyUp handler turns Ctrl or Shift
' plus a digit into events, and maps the function keys and a few Ctrl combinations to grid
' actions. The F8 key and FilterOn both flip mbFilterOn, and Enter on the filter row turns typed
' expressions into a filter condition. Reload re-runs the command kept by the last Load and tries
' to stay on the same row.
Imports Janus.Windows.GridEX
Imports System.ComponentModel
Imports System.Data.SqlClient
Namespace CustomControls
''' -----------------------------------------------------------------------------
''' Project	 : CustomControls
''' Class	 : GridEXa
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Custom <c>Janus.GridEX</c> implements our standard style and 
''' functionality.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class GridEXa

	''' <summary>
	''' Both events get the digit key pressed, 1 to 8. Ctrl plus a digit raises ShortCutKeyGroup and
	''' Shift plus a digit raises ShortCutKey.
	''' </summary>
	Public Event ShortCutKeyGroup As ShortCutKeyGroupEventHandler
	Public Event ShortCutKey As ShortCutKeyEventHandler

	Public Delegate Sub ShortCutKeyGroupEventHandler(ByVal aiKeyIndex As Integer)
	Public Delegate Sub ShortCutKeyEventHandler(ByVal aiKeyIndex As Integer)

	''' <summary>
	''' Holds the DataSet cached by the last Load, or Nothing before the first Load.
	''' </summary>
	Public ReadOnly Property DataSet() As System.Data.DataSet
		Get
			Return mDataSet
		End Get
	End Property

	''' <summary>
	''' Holds the command passed to the last Load, which Reload runs again.
	''' </summary>
	Public ReadOnly Property SqlCommand() As System.Data.SqlClient.SqlCommand
		Get
			Return mSqlCommand
		End Get
	End Property

	Private mDataSet As System.Data.DataSet
	Private mSqlCommand As System.Data.SqlClient.SqlCommand

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		If System.ComponentModel.LicenseManager.UsageMode <> System.ComponentModel.LicenseUsageMode.Designtime Then
			' At design time neither the key handler nor the localized group-by text is set. A
			' language other than the three handled here keeps the control's default text.
			fsuAddHandler()

			Select Case Library.Login.LangSeqNum
				Case Library.EnumLangSeq.English
					Me.GroupByBoxInfoText = "Drag a column header here to group by that column"
				Case Library.EnumLangSeq.BigFive
					Me.GroupByBoxInfoText = "拉拖欄位名稱至此處組合"
				Case Library.EnumLangSeq.SimpleFive
					Me.GroupByBoxInfoText = "拉拖欄位名稱至此處組合"
			End Select
		End If
	End Sub

	Private Sub GridEXa_KeyUp_Handler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		Try
			' Exactly one of Ctrl and Shift must be down, so Ctrl+Shift combinations such as
			' Ctrl+Shift+C fall through to the Select on KeyData below.
			If ((e.Control = True) And (e.Shift = False)) Or ((e.Control = False) And (e.Shift = True)) Then
				If e.KeyCode = Keys.D1 _
					Or e.KeyCode = Keys.D2 _
					Or e.KeyCode = Keys.D3 _
					Or e.KeyCode = Keys.D4 _
					Or e.KeyCode = Keys.D5 _
					Or e.KeyCode = Keys.D6 _
					Or e.KeyCode = Keys.D7 _
					Or e.KeyCode = Keys.D8 Then
					' Each digit case raises one event with the same number. Shift picks
					' ShortCutKey, otherwise Ctrl is the modifier and ShortCutKeyGroup is raised.
					Select Case e.KeyCode
						Case Keys.D1
							If e.Shift Then
								RaiseEvent ShortCutKey(1)
							Else
								RaiseEvent ShortCutKeyGroup(1)
							End If
						Case Keys.D2
							If e.Shift Then
								RaiseEvent ShortCutKey(2)
							Else
								RaiseEvent ShortCutKeyGroup(2)
							End If
						Case Keys.D3
							If e.Shift Then
								RaiseEvent ShortCutKey(3)
							Else
								RaiseEvent ShortCutKeyGroup(3)
							End If
						Case Keys.D4
							If e.Shift Then
								RaiseEvent ShortCutKey(4)
							Else
								RaiseEvent ShortCutKeyGroup(4)
							End If
						Case Keys.D5
							If e.Shift Then
								RaiseEvent ShortCutKey(5)
							Else
								RaiseEvent ShortCutKeyGroup(5)
							End If
						Case Keys.D6
							If e.Shift Then
								RaiseEvent ShortCutKey(6)
							Else
								RaiseEvent ShortCutKeyGroup(6)
							End If
						Case Keys.D7
							If e.Shift Then
								RaiseEvent ShortCutKey(7)
							Else
								RaiseEvent ShortCutKeyGroup(7)
							End If
						Case Keys.D8
							If e.Shift = True Then
								RaiseEvent ShortCutKey(8)
							Else
								RaiseEvent ShortCutKeyGroup(8)
							End If
					End Select
					' Returning here means a handled digit shortcut never reaches the function-key
					' Select.
					Exit Sub
				End If
			End If

			' KeyData includes the modifiers, so each case matches only that exact combination.
			' For example, Shift+F2 matches nothing.
			Select Case e.KeyData
				Case Keys.F2
					If Not Me.DataSource Is Nothing Then
						Me.AutoSizeColumns()
					End If

					e.Handled = True

				Case Keys.F5
					Me.Reload()

					e.Handled = True

				Case Keys.F6
					If Not Me.DataSource Is Nothing Then
						Me.GroupByBoxVisible = Not Me.GroupByBoxVisible
					End If

					e.Handled = True

				Case Keys.F7
					If Not Me.DataSource Is Nothing Then
						' In manual filter mode the filter row's cells are blanked before the
						' filter is removed. The root table's FilterCondition is then cleared
						' whether or not the filter is on.
						If Me.mbFilterOn = True Then
							If Me.FilterMode = FilterMode.Manual Then
								Dim loColumn As GridEXColumn
								Me.Row = Me.FilterRow.Position
								For Each loColumn In Me.RootTable.Columns
									Me.FilterRow.Cells(loColumn).Value = ""
								Next

								Me.RootTable.RemoveFilter()
							End If
						End If

						Me.RootTable.FilterCondition = Nothing
					End If

					e.Handled = True

				Case Keys.F8
					If Not Me.DataSource Is Nothing Then
						' Works like setting FilterOn: turning it on sets drop-down filter
						' editors, and turning it off sets FilterMode to None.
						Me.mbFilterOn = Not Me.mbFilterOn

						If Me.mbFilterOn Then
							Me.fsuSetDropDownFilter()
						Else
							Me.FilterMode = FilterMode.None
						End If
					End If

					e.Handled = True

				Case Keys.F9
					If Not Me.DataSource Is Nothing Then
						Dim oGridFilter As New GridFilter

						oGridFilter.ShowDialog(Me.RootTable)
					End If

					e.Handled = True

				Case Keys.F10
					If Not Me.DataSource Is Nothing Then
						' The wait cursor is set before the print preview dialog opens.
						System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
						Me.GridEXPrintDocument.PageHeaderCenter = Library.Login.Big5CompanyName
						Me.PrintPreviewDialog.ShowDialog()
					End If

					e.Handled = True

				Case Keys.F11
					' The field chooser is a toggle. While it is shown, columns may be removed,
					' and hiding it turns column removal off again.
					If Me.IsFieldChooserVisible Then
						Me.AllowRemoveColumns = InheritableBoolean.False
						Me.HideFieldChooser()
					Else
						Me.AllowRemoveColumns = InheritableBoolean.True

						Select Case Library.Login.LangSeqNum
							Case Library.EnumLangSeq.English
								Me.ShowFieldChooser(Me.FindForm, " Additonal fields")
							Case Library.EnumLangSeq.BigFive
								Me.ShowFieldChooser(Me.FindForm, " 附加欄位選擇")
							Case Library.EnumLangSeq.SimpleFive
								Me.ShowFieldChooser(Me.FindForm, " 附加欄位選擇")
						End Select
					End If

					e.Handled = True

				Case Keys.Control Or Keys.Add
					Me.ExpandRecords()

					e.Handled = True

				Case Keys.Control Or Keys.Subtract
					Me.CollapseRecords()

					e.Handled = True

				Case Keys.Control Or Keys.Shift Or Keys.C
					' Copies every row: it remembers the current row, selects all rows by index in
					' multiple-selection mode, and reads the clip string. It then restores single
					' selection and the original row before putting the text on the clipboard.
					Dim top As Integer = Me.Row

					Me.MoveFirst()

					Dim oClip As String

					Me.SelectionMode = SelectionMode.MultipleSelection

					Dim i As Integer
					For i = 0 To Me.RowCount - 1
						Me.SelectedItems.Add(i)
					Next

					oClip = Me.GetClipString
					Me.SelectionMode = SelectionMode.SingleSelection
					Me.SelectedItems.Clear()

					'move back to the original row
					Me.Row = top

					System.Windows.Forms.Clipboard.SetDataObject(oClip)

					e.Handled = True

				Case Keys.Enter
					' Enter on the filter row applies whatever has been typed there through
					' fsuSetDropDownRunFilter.
					If GetRow.RowType = RowType.FilterRow Then
						Me.fsuSetDropDownRunFilter()
					End If

			End Select

		Catch loEx As Exception
			Call Library.ErrorHandler.ShowErrorBox(loEx, False)
		End Try
	End Sub

	''' <summary>
	''' Needs DataSource to already hold a DataSet that contains a table named by DataMember, plus a
	''' non-null command. Otherwise it only stores the command. The branch depends on the number of
	''' child relations, and any count above 2 refills nothing.
	''' </summary>
	Public Sub Load(ByVal aSqlCommand As SqlCommand)
		If Not IsNothing(Me.DataSource) Then
			mDataSet = Me.DataSource
		End If
		mSqlCommand = aSqlCommand

		If Not IsNothing(mDataSet) AndAlso
		  mDataSet.Tables.Contains(DataMember) AndAlso
		  Not IsNothing(mSqlCommand) Then

			Dim oDataTable As System.Data.DataTable
			oDataTable = mDataSet.Tables(DataMember)

			' Tables are always cleared children first, then the parent, and are passed to
			' FillData parent first.
			Select Case oDataTable.ChildRelations.Count
				Case 0
					mDataSet.Tables(oDataTable.TableName).Clear()
					Library.App.FillData(mSqlCommand, mDataSet, oDataTable.TableName)
					Me.fsuInitGrid()
					Me.fsuSetColumnAutoResize()


				Case 1
					' With one relation, the code follows only the first child relation of the
					' child. If that exists, three levels are refilled: parent, child and
					' grandchild.
					If mDataSet.Tables(oDataTable.ChildRelations(0).ChildTable.TableName).ChildRelations.Count > 0 Then
						mDataSet.Tables(mDataSet.Tables(oDataTable.ChildRelations(0).ChildTable.TableName).ChildRelations(0).ChildTable.TableName).Clear()
						mDataSet.Tables(oDataTable.ChildRelations(0).ChildTable.TableName).Clear()
						mDataSet.Tables(oDataTable.TableName).Clear()
						Library.App.FillData(mSqlCommand, mDataSet, _
								oDataTable.TableName, _
								oDataTable.ChildRelations(0).ChildTable.TableName, _
								mDataSet.Tables(oDataTable.ChildRelations(0).ChildTable.TableName).ChildRelations(0).ChildTable.TableName)
						Me.fsuInitGrid()
						Me.fsuSetColumnAutoResize()
					Else
						mDataSet.Tables(oDataTable.ChildRelations(0).ChildTable.TableName).Clear()
						mDataSet.Tables(oDataTable.TableName).Clear()
						Library.App.FillData(mSqlCommand, mDataSet, _
								oDataTable.TableName, _
								oDataTable.ChildRelations(0).ChildTable.TableName)
						Me.fsuInitGrid()
						Me.fsuSetColumnAutoResize()
					End If

				' With two relations, the parent and its two sibling child tables are refilled
				' together.
				Case 2
					mDataSet.Tables(oDataTable.ChildRelations(1).ChildTable.TableName).Clear()
					mDataSet.Tables(oDataTable.ChildRelations(0).ChildTable.TableName).Clear()
					mDataSet.Tables(oDataTable.TableName).Clear()
					Library.App.FillData(mSqlCommand, mDataSet, _
							oDataTable.TableName, _
							oDataTable.ChildRelations(0).ChildTable.TableName, _
							oDataTable.ChildRelations(1).ChildTable.TableName)
					Me.fsuInitGrid()
					Me.fsuSetColumnAutoResize()
			End Select

			oDataTable = Nothing
		End If
	End Sub

	Public Sub Reload()
		' Reload calls Load with the stored command, so nothing is reloaded until Load has been
		' given a command.
		Dim iRow As Integer = Me.Row

		' The stored command refills the same tables as Load does.
		Me.Load(mSqlCommand)

		If Me.RowCount > 0 Then
			' The saved row is kept only if it is still in range. For example, row 7 after a
			' reload that returns 5 rows goes back to row 0.
			If (iRow > 0 And iRow < Me.RowCount) Then
				Me.Row = iRow
			Else
				Me.Row = 0
			End If
		End If
	End Sub

	Public Sub Reload(ByVal aoFindCondition As Library.FindCriteria)
		' After the reload, the grid moves to the first row that matches the criteria, or to the
		' first row when nothing matches.
		Me.Reload()

		Me.FindRow(aoFindCondition)
	End Sub

	Public Overloads Sub LoadLayout(ByVal layout As Janus.Windows.GridEX.GridEXLayout)
		MyBase.LoadLayout(layout)

		' Column auto-resize is worked out again for the newly loaded layout.
		Me.fsuSetColumnAutoResize()
	End Sub

#Region " codes for Private functions "

	Private Sub fsuAddHandler()
		AddHandler Me.KeyUp, AddressOf Me.GridEXa_KeyUp_Handler
	End Sub

	''' <summary>
	''' Called after each refill in Load to reset the grid options and the row, filter-row and
	''' selected-row styles.
	''' </summary>
	Private Sub fsuInitGrid()
		With Me
			.RowHeaders = InheritableBoolean.True
			.ContinuousScroll = True
			.GroupByBoxVisible = False
			.RecordNavigator = True
			.TabKeyBehavior = Janus.Windows.GridEX.TabKeyBehavior.NextCellOrControl

			' Row format style.
			.RowFormatStyle.BackColor = System.Drawing.Color.LightSteelBlue
			.RowFormatStyle.BackColorGradient = System.Drawing.Color.AliceBlue
			.RowFormatStyle.BackColorAlphaMode = Janus.Windows.GridEX.AlphaMode.UseAlpha
			.RowFormatStyle.BackgroundGradientMode = BackgroundGradientMode.ForwardDiagonal

			.FilterRowFormatStyle.BackColor = System.Drawing.Color.LemonChiffon
			.FilterRowFormatStyle.BackColorGradient = System.Drawing.Color.LemonChiffon
			.FilterRowFormatStyle.BackColorAlphaMode = Janus.Windows.GridEX.AlphaMode.None
			.FilterRowFormatStyle.BackgroundGradientMode = BackgroundGradientMode.None

			.SelectedFormatStyle.BackgroundGradientMode = BackgroundGradientMode.Vertical
		End With
	End Sub


	''' <summary>
	''' Auto-resize stays on only while the visible root columns fit the control. For example,
	''' widths 100, 150 and 200 in a 400-wide grid reach 450 at the third column, so it is turned
	''' off.
	''' </summary>
	Private Sub fsuSetColumnAutoResize()
		Dim bAutoSizable As Boolean = True
		Dim iTotalWidth As Integer = 0

		Dim oColumn As GridEXColumn
		For Each oColumn In Me.RootTable.Columns
			If oColumn.Visible Then
				iTotalWidth = iTotalWidth + oColumn.Width

				If iTotalWidth > Me.Width Then
					bAutoSizable = False
					Exit For
				End If
			End If
		Next

		Me.ColumnAutoResize = bAutoSizable

		With Me
			' With more than one table, auto-resize is always off. Each table is sized with
			' records expanded so child rows are measured, then collapsed again.
			If .Tables.Count > 1 Then
				Dim oTable As GridEXTable

				.ColumnAutoResize = False
				For Each oTable In .Tables
					.ExpandRecords()
					.AutoSizeColumns(oTable)
					.CollapseRecords()
				Next
			End If
		End With
	End Sub

	''' <summary>
	''' Boolean columns get a combo filter editor and all other columns get a drop-down list. The
	''' type is matched by its name containing "Boolean".
	''' </summary>
	Private Sub fsuSetDropDownFilter()
		Dim loColumn As GridEXColumn

		Me.FilterMode = FilterMode.Automatic

		For Each loColumn In Me.RootTable.Columns
			If InStr(loColumn.Type.ToString, "Boolean") > 0 Then
				loColumn.FilterEditType = FilterEditType.Combo
			Else
				loColumn.FilterEditType = FilterEditType.DropDownList
			End If
		Next
	End Sub

	''' <summary>
	''' Rebuilds the root filter from the filter-row text. The old condition is dropped first and
	''' the column editors are reset as in fsuSetDropDownFilter. Each non-empty cell adds one
	''' condition, and the result is assigned once at the end.
	''' </summary>
	Public Sub fsuSetDropDownRunFilter()
		Dim oColumn As GridEXColumn, sFilterText As String
		Dim oFilterCondition As New GridEXFilterCondition

		Me.RootTable.FilterCondition = Nothing

		Me.FilterMode = FilterMode.Automatic

		For Each oColumn In Me.RootTable.Columns
			If InStr(oColumn.Type.ToString, "Boolean") > 0 Then
				oColumn.FilterEditType = FilterEditType.Combo
			Else
				oColumn.FilterEditType = FilterEditType.DropDownList
			End If

			' DBNull and Nothing both become an empty string, so that cell adds no condition.
			sFilterText = IIf(Me.FilterRow.Cells(oColumn).Value Is DBNull.Value, "", Me.FilterRow.Cells(oColumn).Value)
			sFilterText = IIf(IsNothing(sFilterText), "", sFilterText)

			If sFilterText <> "" Then
				Dim iDelimStart As Integer
				Dim iDelimEnd As Integer
				Dim iOperatorStartPos As Integer
				Dim iOperatorEndPos As Integer

				' Branch order matters. "~" comes first, "<>" comes before "<" and ">", and ">="
				' and "<=" come before ">" and "<", so the longer operators win.
				If InStr(sFilterText, "~") > 0 Then
					'1. from [value1] to [value2]
					iDelimEnd = sFilterText.LastIndexOf("~")
					iDelimStart = sFilterText.IndexOf("~")

					' Only a single "~" makes a range. For example, "1~10" gives Between "1" and
					' "10", while "1~5~9" adds nothing.
					If iDelimEnd = iDelimStart Then
						oFilterCondition.AddCondition( _
							New GridEXFilterCondition(oColumn, _
							ConditionOperator.Between, _
							Library.App.ParseText(sFilterText.Substring(0, iDelimEnd), oColumn), _
							Library.App.ParseText(sFilterText.Substring(iDelimEnd + 1), oColumn)) _
								)
					End If

				ElseIf InStr(sFilterText, "<>") > 0 Then
					'2. <[value]>
					iOperatorEndPos = sFilterText.LastIndexOf(">")
					iOperatorStartPos = sFilterText.IndexOf("<")
					' "<" followed directly by ">" means not-equal. For example, "<>abc" gives
					' indices 0 and 1 and the value "abc". String columns use NotContains instead
					' of NotEqual.
					If iOperatorEndPos = iOperatorStartPos + 1 Then
						If InStr(oColumn.Type.ToString, "String") > 0 Then
							oFilterCondition.AddCondition( _
								New GridEXFilterCondition(oColumn, _
								ConditionOperator.NotContains, _
								Library.App.ParseText(sFilterText.Substring(iOperatorEndPos + 1), oColumn)) _
									)
						Else
							oFilterCondition.AddCondition(New GridEXFilterCondition(oColumn, ConditionOperator.NotEqual, Library.App.ParseText(sFilterText.Substring(iOperatorEndPos + 1), oColumn)))
						End If

					End If

				ElseIf InStr(sFilterText, ">=") > 0 Then
					'3. >=[value]
					iOperatorEndPos = sFilterText.LastIndexOf(">")
					iOperatorStartPos = sFilterText.IndexOf(">")
					' The value starts two characters past ">". For example, ">=5" gives
					' Substring(2) = "5". Text with a second ">" adds nothing.
					If iOperatorEndPos = iOperatorStartPos Then
						oFilterCondition.AddCondition(New GridEXFilterCondition(oColumn, ConditionOperator.GreaterThanOrEqualTo, Library.App.ParseText(sFilterText.Substring(iOperatorEndPos + 2), oColumn)))
					End If

				ElseIf InStr(sFilterText, ">") > 0 Then
					'4. >[value]
					iOperatorEndPos = sFilterText.LastIndexOf(">")
					iOperatorStartPos = sFilterText.IndexOf(">")
					If iOperatorEndPos = iOperatorStartPos Then
						oFilterCondition.AddCondition(New GridEXFilterCondition(oColumn, ConditionOperator.GreaterThan, Library.App.ParseText(sFilterText.Substring(iOperatorEndPos + 1), oColumn)))
					End If

				ElseIf InStr(sFilterText, "<=") > 0 Then
					'5. <=[value]
					iOperatorEndPos = sFilterText.LastIndexOf("<")
					iOperatorStartPos = sFilterText.IndexOf("<")
					' Works like ">=": in "<=5" both "<" indices are 0, and the value is
					' Substring(2).
					If iOperatorEndPos = iOperatorStartPos Then
						oFilterCondition.AddCondition(New GridEXFilterCondition(oColumn, ConditionOperator.LessThanOrEqualTo, Library.App.ParseText(sFilterText.Substring(iOperatorEndPos + 2), oColumn)))
					End If

				ElseIf InStr(sFilterText, "<") > 0 Then
					'6. <[value]
					iOperatorEndPos = sFilterText.LastIndexOf("<")
					iOperatorStartPos = sFilterText.IndexOf("<")
					If iOperatorEndPos = iOperatorStartPos Then
						oFilterCondition.AddCondition(New GridEXFilterCondition(oColumn, ConditionOperator.LessThan, Library.App.ParseText(sFilterText.Substring(iOperatorEndPos + 1), oColumn)))
					End If

				ElseIf InStr(oColumn.Type.ToString, "String") > 0 Then
					'7. String (begins with ...)
					oFilterCondition.AddCondition(New GridEXFilterCondition(oColumn, ConditionOperator.BeginsWith, Library.App.ParseText(sFilterText, oColumn)))

				Else
					'8. equal to ...
					oFilterCondition.AddCondition(New GridEXFilterCondition(oColumn, ConditionOperator.Equal, Library.App.ParseText(sFilterText, oColumn)))
				End If
			End If
		Next

		Me.RootTable.FilterCondition = oFilterCondition
	End Sub

	'this function is for finding criteria only with one condition, so any extended search functions SHOULD NOT call this function, 
	Public Sub FindRow(ByVal aoFindCondition As Library.FindCriteria)
		' Each criterion, indexed from 1, adds an Equal condition on its field, and every
		' condition after the first is joined with And. If Find reports no match, the grid moves
		' to the first row.
		If Not Me.DataSource Is Nothing Then
			Dim oGridEXFilterCondition As New GridEXFilterCondition
			Dim loColumn As GridEXColumn

			Dim iIdx As Integer
			For iIdx = 1 To aoFindCondition.Count
				loColumn = Me.RootTable.Columns(aoFindCondition.Criteria(iIdx).FieldName)

				If oGridEXFilterCondition.Conditions.Count > 0 Then
					oGridEXFilterCondition.AddCondition( _
						LogicalOperator.And, _
						New GridEXFilterCondition( _
						loColumn, _
						ConditionOperator.Equal, _
						aoFindCondition.Criteria(iIdx).Value) _
						)
				Else
					oGridEXFilterCondition.AddCondition( _
						New GridEXFilterCondition( _
						loColumn, _
						ConditionOperator.Equal, _
						aoFindCondition.Criteria(iIdx).Value) _
						)
				End If
			Next

			If Not Me.Find(oGridEXFilterCondition, -1, 1) Then
				Me.MoveFirst()
			End If
		End If
	End Sub

#End Region

	''' <summary>
	''' Backs FilterOn and the F8 toggle. It starts off, so F7 only blanks the filter row after
	''' filtering has been turned on.
	''' </summary>
	Private mbFilterOn As Boolean = False

	''' <summary>
	''' The property is hidden from the designer's property grid. The setter stores the flag even
	''' with no DataSource, but the filter mode changes only when data is bound.
	''' </summary>
	<Browsable(False)> _
	Public Property FilterOn() As Boolean
		Get
			Return mbFilterOn
		End Get
		Set(ByVal Value As Boolean)
			mbFilterOn = Value

			If Not Me.DataSource Is Nothing Then
				If mbFilterOn Then
					Me.fsuSetDropDownFilter()
				Else
					Me.FilterMode = FilterMode.None
				End If
			End If
		End Set
	End Property

End Class
End Namespace
