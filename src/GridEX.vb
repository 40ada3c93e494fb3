' Extends the GridEX grid so that it loads a CustDataSet, labels and hides columns from stored
' control labels, and applies a per-user template of column visibility, position, width, grouping
' and sort keys. Load is the hub. On first load it binds the data, builds the structure, applies
' labels (which also captures a timestamp), applies the template (which checks that timestamp) and
' caches the resulting LayoutData in msLayoutData; later loads restore that cache instead.
' Function keys F2 to F11, mirrored in a right-click menu, resize columns, save or delete the
' template, reload, toggle the group box, filter row and field chooser, and open a print preview.
' Shift or Ctrl with a digit key is passed out as ShortCutKey or ShortCutKeyGroup events, and
' filter-row text using ~, <>, >=, >, <= or < becomes filter conditions when Enter is pressed.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Janus.Windows.CalendarCombo
Imports Janus.Windows.GridEX

Imports Library

Namespace CustomControls
''' <summary>
''' Holds one bound CustDataSet plus the cached layout, label string and timestamp that tie it to
''' the stored labels and template; most behaviour is driven from Load and the KeyUp handler.
''' </summary>
Public Class GridEX
    ''' <summary>
    ''' Cached LayoutData string. While it is set, Load restores it instead of rebuilding structure,
    ''' labels and template. The grouping, column-move and sort handlers and SaveLayoutData refresh
    ''' it; ClearLayoutData, ClearStructure and RefreshGrid reset it to Nothing.
    ''' </summary>
    Private msLayoutData As String

#Region " Class Variables "

    ''' <summary>
    ''' Raised after the F5 handler calls Reload, even when Reload did nothing because F5 is
    ''' disabled or there is no command to rerun.
    ''' </summary>
    Public Delegate Sub AfterF5EventHandler()
    Public Event AfterF5 As AfterF5EventHandler
    'Store dataset to be loaded in
    Private moDataSet As CustDataSet

    'Store Control Labels of the Table
    Private msCtrlLbl As String

    'Store if the grid is filtered
    Private mbFilterOn As Boolean = False

    'Store if show single language
    Private mbShowSingleLanguage As Boolean = False

    'Store if allow to reload grid
    Private mbEnableF5 As Boolean = True

    ''' <summary>
    ''' Label timestamp read in fsuSetCtrlLbl for the current command. fsuSetCtrlLblSeq compares the
    ''' template's stored timestamp against it and SaveGridLdlSeq sends it with a saved template, so
    ''' labels must be set before the template is applied.
    ''' </summary>
    Private mTimestamp() As Byte

    ''' <summary>
    ''' Holds the localized function-key descriptions filled by the constructor; the context menu
    ''' reads rows 0 to 9 of its first table as F2 to F11.
    ''' </summary>
    Private moLocalDS As New dsFunctionKey
    ''' <summary>
    ''' Raised with 1 to 8 when Shift and a digit key D1 to D8 are released without Ctrl.
    ''' </summary>
    Public Delegate Sub ShortCutKeyEventHandler(ByVal aiKeyIndex As Integer)

    Public Event ShortCutKey As ShortCutKeyEventHandler
    ''' <summary>
    ''' Raised for every base FormattingRow event with the same sender and arguments.
    ''' </summary>
    Public Delegate Sub FormattingRowEventHandler(sender As Object, e As RowLoadEventArgs)

    Public Event FormattingRow As FormattingRowEventHandler
    ''' <summary>
    ''' Raised with 1 to 8 when Ctrl and a digit key D1 to D8 are released without Shift.
    ''' </summary>
    Public Delegate Sub ShortCutKeyGroupEventHandler(ByVal aiKeyIndex As Integer)
    Public Event ShortCutKeyGroup As ShortCutKeyGroupEventHandler

#End Region

#Region " Auto Generated Codes "

    ''' <summary>
    ''' Sets grid defaults: read-only cells, row headers, record navigator, hidden group box, and
    ''' Tab moving focus to the next control. The group box hint is chosen by Login.LangSeqNum; any
    ''' other value leaves the control's default text.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        With Me
            .RowHeaders = Janus.Windows.GridEX.InheritableBoolean.True
            .AllowEdit = Janus.Windows.GridEX.InheritableBoolean.False
            .ContinuousScroll = True
            .GroupByBoxVisible = False
            .RecordNavigator = True
            .TabKeyBehavior = Janus.Windows.GridEX.TabKeyBehavior.ControlNavigation
            Select Case Login.LangSeqNum
                Case EnumLangSeq.English
                    .GroupByBoxInfoText = "Drag a column header here to group by that column"
                Case EnumLangSeq.BigFive
                    .GroupByBoxInfoText = "拉拖欄位名稱至此處組合"
                Case EnumLangSeq.SimpleFive
                    .GroupByBoxInfoText = "拉拖欄位名稱至此處組合"
            End Select
            ' Filling moLocalDS here means the context menu has its descriptions before the first
            ' mouse click.
            fsuCreateTempDSFunctionKey()

        End With

    End Sub

#End Region

    ''' <summary>
    ''' Overwritten by fsuSetCtrlLbl and GetDatagridCtrlbInfo whenever labels are loaded, so a value
    ''' set from outside lasts only until the next label load.
    ''' </summary>
    Public Property CtrlLbl() As String
        Get
            Return msCtrlLbl
        End Get
        Set(ByVal Value As String)
            msCtrlLbl = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only when Load runs. Setting it does not show or hide the filter row until the next
    ''' Load, while F8 toggles both the flag and the row.
    ''' </summary>
    Public Property FilterOn() As Boolean
        Get
            Return mbFilterOn
        End Get
        Set(ByVal Value As Boolean)
            mbFilterOn = Value
        End Set
    End Property

    ''' <summary>
    ''' Every resize re-measures all tables, and the expand and collapse inside
    ''' fsuSetColumnAutoResize leave the records collapsed afterwards.
    ''' </summary>
    Private Sub CustomGridEx_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        fsuSetColumnAutoResize()
    End Sub

    ''' <summary>
    ''' Digit shortcuts are checked first and return early. Everything else is matched on KeyData,
    ''' which includes modifiers, so F2 to F11 fire only when no modifier is held.
    ''' </summary>
    Private Sub CustomGridEx_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Dim lsCommandText As String
        Dim lsClipString As String
        Dim liLoop As Integer
        Dim liCurrentRow As Integer

        ' If user press the bracket brace / comma key then fire a external event (for control group use)
        If ((e.Control = True) And (e.Shift = False)) Or ((e.Control = False) And (e.Shift = True)) Then
            If e.KeyCode = Keys.D1 Or _
            e.KeyCode = Keys.D2 Or _
            e.KeyCode = Keys.D3 Or _
            e.KeyCode = Keys.D4 Or _
            e.KeyCode = Keys.D5 Or _
            e.KeyCode = Keys.D6 Or _
            e.KeyCode = Keys.D7 Or _
            e.KeyCode = Keys.D8 Then
                ' Shift with a digit raises ShortCutKey and Ctrl with a digit raises
                ' ShortCutKeyGroup, both with the digit's value; for example, Ctrl+3 raises
                ' ShortCutKeyGroup(3).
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
                        If e.Shift Then
                            RaiseEvent ShortCutKey(8)
                        Else
                            RaiseEvent ShortCutKeyGroup(8)
                        End If
                End Select
                ' Returning here keeps a digit shortcut from also being matched against the
                ' KeyData cases.
                Exit Sub
            End If
        End If

        ' Handle the keydown event here
        Select Case e.KeyData

            Case Keys.F2
                fsuFunctionKeyEventF2_Click()
                e.Handled = True

            Case Keys.F3
                ' User template labels
                fsuFunctionKeyEventF3_Click()
                e.Handled = True

            Case Keys.F4
                ' Reset user template labels
                fsuFunctionKeyEventF4_Click()
                e.Handled = True

            Case Keys.F5
                ' refresh grid header
                fsuFunctionKeyEventF5_Click()
                e.Handled = True

            Case Keys.F6
                ' show group header
                fsuFunctionKeyEventF6_Click()
                e.Handled = True

            Case Keys.F7
                ' remove dropdown grid filter
                fsuFunctionKeyEventF7_Click()
                e.Handled = True

            Case Keys.F8
                ' set dropdown grid filter
                fsuFunctionKeyEventF8_Click()
                e.Handled = True

            Case Keys.F9
                ' set grid filter
                fsuFunctionKeyEventF9_Click()
                e.Handled = True

            Case Keys.F10
                ' preview print grid
                fsuFunctionKeyEventF10_Click()

            Case Keys.F11
                ' additional fields
                fsuFunctionKeyEventF11_Click()
                e.Handled = True

            Case Keys.Control Or Keys.F
                If Not moDataSet Is Nothing AndAlso Not moDataSet.SqlCommand Is Nothing Then lsCommandText = moDataSet.SqlCommand.CommandText.ToString

            ' Ctrl with keypad plus or minus expands or collapses all records.
            Case Keys.Control Or Keys.Add
                ExpandRecords()
                e.Handled = True

            Case Keys.Control Or Keys.Subtract
                CollapseRecords()
                e.Handled = True

            ' Single selection holds only one row, so the mode is switched to multiple and every
            ' row index from 0 to RowCount - 1 is selected before GetClipString is read.
            ' Afterwards single selection, an empty selection and the remembered current row are
            ' restored, and the text goes to the clipboard.
            Case Keys.Shift Or Keys.Control Or Keys.C
                'Ctrl+shift+C copy data to clip board
                liCurrentRow = Row
                MoveFirst()
                SelectionMode = Janus.Windows.GridEX.SelectionMode.MultipleSelectionSameTable
                For liLoop = 0 To RowCount - 1
                    SelectedItems.Add(liLoop)
                Next
                lsClipString = GetClipString()
                SelectionMode = Janus.Windows.GridEX.SelectionMode.SingleSelection
                SelectedItems.Clear()
                Row = liCurrentRow
                Clipboard.SetDataObject(lsClipString)
                e.Handled = True

            ' Enter applies the typed filter only when the current row is the filter row; on other
            ' rows this handler does nothing.
            Case Keys.Enter

                With GetRow()
                    If .RowType = RowType.FilterRow Then
                        'Set the filter row
                        fsuSetDropDownRunFilter()
                    End If
                End With

        End Select
    End Sub

    ''' <summary>
    ''' The three layout handlers keep msLayoutData current, so the user's grouping, column order
    ''' and sorting survive the next Load or Reload.
    ''' </summary>
    Private Sub CustomGridEx_GroupsChanged(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.GroupsChangedEventArgs) Handles Me.GroupsChanged
        msLayoutData = LayoutData
    End Sub

    Private Sub CustomGridEx_ColumnMoved(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.ColumnActionEventArgs) Handles Me.ColumnMoved
        msLayoutData = LayoutData
    End Sub

    Private Sub CustomGridEx_SortKeysChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SortKeysChanged
        msLayoutData = LayoutData
    End Sub

    ''' <summary>
    ''' Binds the data set, then either builds the layout from scratch or restores the cached one. A
    ''' Nothing argument still clears moDataSet but leaves the grid's binding as it was.
    ''' </summary>
    Public Sub Load(ByVal aoDataSet As CustDataSet)

        Dim lbMultiTable As Boolean

        'Set the dataset object
        moDataSet = aoDataSet

        If Not IsNothing(moDataSet) Then

            'Set the datasource
            DataSource = Nothing
            ' DataSource is cleared before binding, and the first table's name is used as the data
            ' member, so the set must contain at least one table.
            SetDataBinding(moDataSet, moDataSet.Tables(0).ToString)

            'Retrieve grid structure
            If moDataSet.Tables.Count > 1 Then
                ' lbMultiTable is True only when the set has two or more tables, and is passed to
                ' RetrieveStructure.
                lbMultiTable = True
            Else
                lbMultiTable = False
            End If
            'If no layout is stored then retrieve the structure from the data
            'otherwise restore the stored layout
            If msLayoutData Is Nothing Then
                ' Order matters. fsuSetCtrlLbl sets captions, visibility and mTimestamp;
                ' fsuSetCtrlLblSeq then checks that timestamp and applies the template over the
                ' label visibility; currency formats are switched next; and only then is the
                ' result cached.
                RetrieveStructure(lbMultiTable)
                fsuSetCtrlLbl()
                fsuSetCtrlLblSeq()
                fsuSetFormatString()
                msLayoutData = LayoutData
            Else
                LayoutData = msLayoutData
            End If

            'If allow filter display the filter row
            If mbFilterOn Then
                fsuSetDropDownFilter()
            Else
                Me.FilterMode = Janus.Windows.GridEX.FilterMode.None
            End If

        End If


    End Sub

    ''' <summary>
    ''' Returns the set last passed to Load; Nothing after ClearStructure or after a Load with
    ''' Nothing.
    ''' </summary>
    Public Function GetCustDataSet() As CustDataSet
        Return moDataSet
    End Function

    ''' <summary>
    ''' These overloads load first and then act on the new rows. When both conditions are given, the
    ''' filter is applied before the row is searched.
    ''' </summary>
    Public Sub Load(ByVal aoDataSet As CustDataSet, ByVal aoFindCondition As FindCriteria)

        Me.Load(aoDataSet)
        Me.FindRow(aoFindCondition)


    End Sub

    Public Sub Load(ByVal aoDataSet As CustDataSet, ByVal aoFilterCondition As FilterCriteria)

        Me.Load(aoDataSet)
        Me.Filter(aoFilterCondition)

    End Sub

    Public Sub Load(ByVal aoDataSet As CustDataSet, ByVal aoFilterCondition As FilterCriteria, ByVal aoFindCondition As FindCriteria)

        Me.Load(aoDataSet)
        Me.Filter(aoFilterCondition)
        Me.FindRow(aoFindCondition)

    End Sub

    ''' <summary>
    ''' Builds one condition with Equal for each criterion and joins every condition after the first
    ''' with And, so Code = "A" and Qty = 5 become Code = "A" And Qty = 5. Criteria are read from
    ''' index 1 to Count, and columns are looked up in the root table only. If no row matches, the
    ''' first row becomes current. Nothing happens while the grid has no data source.
    ''' </summary>
    Public Sub FindRow(ByVal aoFindCondition As FindCriteria)

        Dim loFilterCondition As New GridEXFilterCondition
        Dim liRow As Integer
        Dim loGridEXColumn As GridEXColumn
        If Not Me.DataSource Is Nothing Then
            For liRow = 1 To aoFindCondition.Count
                loGridEXColumn = RootTable.Columns(aoFindCondition.Criteria(liRow).FieldName)
                ' The first condition has nothing to be joined to, so it is added without a
                ' logical operator.
                If loFilterCondition.Conditions.Count > 0 Then
                    loFilterCondition.AddCondition(LogicalOperator.And, New GridEXFilterCondition(loGridEXColumn, ConditionOperator.Equal, aoFindCondition.Criteria(liRow).Value))
                Else
                    loFilterCondition.AddCondition(New GridEXFilterCondition(loGridEXColumn, ConditionOperator.Equal, aoFindCondition.Criteria(liRow).Value))
                End If
            Next
            If Not Me.Find(loFilterCondition, -1, 1) Then
                'If cannot find then move first row
                Me.MoveFirst()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds conditions the same way as FindRow, but the result replaces the root table's
    ''' FilterCondition, so any earlier filter condition is dropped.
    ''' </summary>
    Public Sub Filter(ByVal aoFilterCondition As FilterCriteria)

        Dim loFilterCondition As New GridEXFilterCondition
        Dim liRow As Integer
        Dim loGridEXColumn As GridEXColumn


        If Not Me.DataSource Is Nothing Then

            For liRow = 1 To aoFilterCondition.Count
                loGridEXColumn = RootTable.Columns(aoFilterCondition.Criteria(liRow).FieldName)
                If loFilterCondition.Conditions.Count > 0 Then
                    loFilterCondition.AddCondition(LogicalOperator.And, New GridEXFilterCondition(loGridEXColumn, ConditionOperator.Equal, aoFilterCondition.Criteria(liRow).Value))
                Else
                    loFilterCondition.AddCondition(New GridEXFilterCondition(loGridEXColumn, ConditionOperator.Equal, aoFilterCondition.Criteria(liRow).Value))
                End If

            Next

            RootTable.FilterCondition = loFilterCondition

        End If

    End Sub

    ''' <summary>
    ''' Auto-resize is switched off first so that AutoSizeColumns measures the natural content
    ''' widths. Each table is measured with its records expanded, then collapsed again, and its
    ''' visible column widths are summed. If the grid is wider, columns are stretched to fill it;
    ''' otherwise auto-resize stays off and the loop stops. A grid 800 wide with columns of 300 and
    ''' 200 gets auto-resize on; columns of 500 and 400 leave it off.
    ''' </summary>
    Private Sub fsuSetColumnAutoResize()
        Dim liWidth As Integer = 0
        Dim loColumn As GridEXColumn
        Dim loTable As GridEXTable

        'Disable autosize for all tables
        Me.ColumnAutoResize = False

        'For single table grid
        If Me.Tables.Count > 0 Then
            For Each loTable In Me.Tables
                Me.ExpandRecords()
                Me.AutoSizeColumns(loTable)
                Me.CollapseRecords()

                liWidth = 0
                For Each loColumn In loTable.Columns
                    If loColumn.Visible Then liWidth += loColumn.Width
                Next
                If Me.Width > liWidth Then
                    Me.ColumnAutoResize = True
                Else
                    Me.ColumnAutoResize = False
                    Exit For
                End If
            Next
        End If

        'For multitable grid
        If Me.Tables.Count > 1 Then
            For Each loTable In Me.Tables
                Me.ExpandRecords()
                Me.AutoSizeColumns(loTable)
                Me.CollapseRecords()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fetches the label string and timestamp for the current command and applies them. When the
    ''' lookup returns the command text itself, no labels are stored and every column is shown.
    ''' Otherwise every column is first captioned "&lt;EMPTY&gt;" and hidden, so only columns named
    ''' in the string with "Y" become visible.
    ''' </summary>
    Private Sub fsuSetCtrlLbl()

        'Declare variables
        Dim loColumn As GridEXColumn
        Dim liRow As Integer
        Dim lsaCtrlLabelRow() As String
        Dim lsaCtrlLabel() As String
        Dim loTable As GridEXTable


        ' Without a command there is nothing to look labels up by, so the label string is emptied
        ' and all columns are shown.
        If Not moDataSet.SqlCommand Is Nothing Then

            'Get Control Labels
            msCtrlLbl = Library.CtrlLbl.GetCaption("SP", Me.Tag, moDataSet.SqlCommand.CommandText.ToString)
            mTimestamp = Library.CtrlLbl.GetTimeStamp("SP", Me.Tag, moDataSet.SqlCommand.CommandText.ToString)
            'if the ctrl label are not found showall
            If msCtrlLbl = moDataSet.SqlCommand.CommandText.ToString Then
                For Each loTable In Me.Tables
                    For Each loColumn In loTable.Columns
                        loColumn.Visible = True
                    Next
                Next
            Else
                'Clear and hide all columns and show only those with labels
                For Each loTable In Me.Tables
                    For Each loColumn In loTable.Columns
                        'Initalise the label
                        loColumn.Caption = "<EMPTY>"
                        loColumn.Visible = False
                    Next
                Next

                'Write the ctrl labels for header
                If Me.Tables.Count = 1 Then
                    ' Single-table entries have the form "columnIndex~caption~Y" and are separated
                    ' by "|". For "0~Code~Y|1~Name~N", column 0 gets the caption "Code" and is
                    ' shown; column 1 gets "Name" but stays hidden. Entries without exactly three
                    ' parts, such as an empty trailing one, are skipped.
                    lsaCtrlLabelRow = Split(msCtrlLbl, "|")
                    For liRow = 0 To lsaCtrlLabelRow.GetUpperBound(0)
                        'Split the ctrl label based on symbol
                        lsaCtrlLabel = Split(lsaCtrlLabelRow(liRow), "~")

                        'Autoset always go by column index
                        If lsaCtrlLabel.GetUpperBound(0) = 2 Then
                            ' A non-numeric or out-of-range index throws here, and only that entry
                            ' is skipped.
                            Try
                                Me.RootTable.Columns(CInt(lsaCtrlLabel(0))).Caption = lsaCtrlLabel(1)
                                If lsaCtrlLabel(2) = "Y" Then Me.RootTable.Columns(CInt(lsaCtrlLabel(0))).Visible = True
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                ElseIf Me.Tables.Count > 1 Then
                    ' Multi-table entries carry the table index first, as
                    ' "tableIndex~columnIndex~caption~Y", and need exactly four parts.
                    lsaCtrlLabelRow = Split(msCtrlLbl, "|")
                    For liRow = 0 To lsaCtrlLabelRow.GetUpperBound(0)
                        'Split the ctrl label based on symbol
                        lsaCtrlLabel = Split(lsaCtrlLabelRow(liRow), "~")

                        'Autoset always go by column index
                        If lsaCtrlLabel.GetUpperBound(0) = 3 Then
                            Try
                                Me.Tables(CInt(lsaCtrlLabel(0))).Columns(CInt(lsaCtrlLabel(1))).Caption = lsaCtrlLabel(2)
                                If lsaCtrlLabel(3) = "Y" Then Me.Tables(CInt(lsaCtrlLabel(0))).Columns(CInt(lsaCtrlLabel(1))).Visible = True
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                End If
            End If
        Else
            msCtrlLbl = ""

            For Each loTable In Me.Tables
                For Each loColumn In loTable.Columns
                    loColumn.Visible = True
                Next
            Next

        End If

    End Sub

    ''' <summary>
    ''' Columns using the standard "c" currency format are switched to "n", the number format with
    ''' group separators, so amounts appear without a currency symbol.
    ''' </summary>
    Private Sub fsuSetFormatString()
        Dim loColumn As GridEXColumn
        Dim loTable As GridEXTable
        For Each loTable In Me.Tables
            For Each loColumn In loTable.Columns
                If loColumn.FormatString = "c" Then
                    loColumn.FormatString = "n"
                End If
            Next
        Next


    End Sub

    ''' <summary>
    ''' Shows every column whose key contains "_1", "_2" or "_3" anywhere, including columns hidden
    ''' by labels or the template; other columns are untouched. Clearing mbShowSingleLanguage stops
    ''' Reload from hiding them again.
    ''' </summary>
    Public Sub ShowAllLanguage()

        'Declare variables
        Dim loColumn As GridEXColumn
        Dim loTable As GridEXTable

        For Each loTable In Me.Tables
            For Each loColumn In loTable.Columns
                If InStr(loColumn.Key, "_1") > 0 Then
                    loColumn.Visible = True
                ElseIf InStr(loColumn.Key, "_2") > 0 Then
                    loColumn.Visible = True
                ElseIf InStr(loColumn.Key, "_3") > 0 Then
                    loColumn.Visible = True
                End If
            Next
        Next

        fsuSetColumnAutoResize()
        mbShowSingleLanguage = False

    End Sub

    ''' <summary>
    ''' Keys are tested for "_1", "_2" and "_3" in that order, so a key containing both "_1" and
    ''' "_2" is treated as "_1". A matched column is shown only when its marker fits
    ''' Login.LangSeqNum: "_1" for English, "_2" for BigFive, "_3" for SimpleFive. InStr matches
    ''' anywhere in the key, so "Amt_10" also counts as "_1". The flag makes Reload repeat this
    ''' after reloading.
    ''' </summary>
    Public Sub ShowSingleLanguage()

        'Declare variables
        Dim loColumn As GridEXColumn
        Dim loTable As GridEXTable
        Dim loLanguageSeq As EnumLangSeq = Login.LangSeqNum

        For Each loTable In Me.Tables
            For Each loColumn In loTable.Columns
                If InStr(loColumn.Key, "_1") > 0 Then
                    loColumn.Visible = (loLanguageSeq = EnumLangSeq.English)
                ElseIf InStr(loColumn.Key, "_2") > 0 Then
                    loColumn.Visible = (loLanguageSeq = EnumLangSeq.BigFive)
                ElseIf InStr(loColumn.Key, "_3") > 0 Then
                    loColumn.Visible = (loLanguageSeq = EnumLangSeq.SimpleFive)
                End If
            Next
        Next

        fsuSetColumnAutoResize()
        mbShowSingleLanguage = True
    End Sub

    ''' <summary>
    ''' Turns on the automatic filter row for the root table, using a check box for columns whose
    ''' type name contains "Boolean" and a text box for all others.
    ''' </summary>
    Private Sub fsuSetDropDownFilter()
        Dim loCol As GridEXColumn
        Me.FilterMode = Janus.Windows.GridEX.FilterMode.Automatic
        For Each loCol In Me.RootTable.Columns

            'Set the drop down
            If InStr(loCol.Type.ToString, "Boolean") > 0 Then
                loCol.FilterEditType = FilterEditType.CheckBox
            Else
                loCol.FilterEditType = FilterEditType.TextBox
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the root table filter from the text in each filter row cell. DBNull or Nothing
    ''' counts as empty, and empty cells add no condition. The first operator found decides the
    ''' condition, tested in the order ~, &lt;&gt;, &gt;=, &gt;, &lt;=, &lt;. Text with none of
    ''' these means Contains for string columns and Equal for the rest. Values are converted for the
    ''' column by App.ParseText.
    ''' </summary>
    Public Sub fsuSetDropDownRunFilter()

        Dim lsValue As String
        Dim loCol As GridEXColumn
        Dim loGridEXFilterCondition As New GridEXFilterCondition
        Dim liEndSeq As Integer
        Dim liStartSeq As Integer

        'clear the filter first
        RootTable.FilterCondition = Nothing
        ' The old condition and mode are reset first, so the new condition comes only from the
        ' current cell text.
        Me.FilterMode = Janus.Windows.GridEX.FilterMode.Automatic


        For Each loCol In Me.RootTable.Columns

            'Set the drop down
            If InStr(loCol.Type.ToString, "Boolean") > 0 Then
                loCol.FilterEditType = FilterEditType.CheckBox
            Else
                loCol.FilterEditType = FilterEditType.TextBox
            End If

            lsValue = CStr(IIf(Me.FilterRow.Cells(loCol).Value Is System.DBNull.Value, "", Me.FilterRow.Cells(loCol).Value))
            lsValue = CStr(IIf(IsNothing(lsValue), "", lsValue))

            '  Set the column filter
            If Not lsValue = "" Then
                'Has ~ range filter
                If InStr(lsValue, "~") > 0 Then
                    liEndSeq = lsValue.LastIndexOf("~")
                    liStartSeq = lsValue.IndexOf("~")
                    'If only one ~ there then search with between
                    If liEndSeq = liStartSeq Then
                        loGridEXFilterCondition.AddCondition(New GridEXFilterCondition(loCol, ConditionOperator.Between, App.ParseText(lsValue.Substring(0, liEndSeq), loCol), App.ParseText(lsValue.Substring(liEndSeq + 1), loCol)))
                    End If

                    'Has <> filter
                ElseIf InStr(lsValue, "<>") > 0 Then
                    liEndSeq = lsValue.LastIndexOf(">")
                    liStartSeq = lsValue.IndexOf("<")

                    'if just <> sign then not equal filtering
                    If liEndSeq = (liStartSeq + 1) Then
                        If InStr(loCol.Type.ToString, "String") > 0 Then
                            loGridEXFilterCondition.AddCondition(New GridEXFilterCondition(loCol, ConditionOperator.NotContains, App.ParseText(lsValue.Substring(liEndSeq + 1), loCol)))
                        Else
                            loGridEXFilterCondition.AddCondition(New GridEXFilterCondition(loCol, ConditionOperator.NotEqual, App.ParseText(lsValue.Substring(liEndSeq + 1), loCol)))
                        End If
                    End If

                    'Has >= range filter
                ElseIf InStr(lsValue, ">=") > 0 Then
                    ' ">=" is tested before ">" so that its "=" does not end up in the value. The
                    ' value starts two characters after the ">": ">=100" gives 100. More than one
                    ' ">" adds nothing.
                    liEndSeq = lsValue.LastIndexOf(">")
                    liStartSeq = lsValue.IndexOf(">")

                    'if just >= sign then greater than filtering
                    If liEndSeq = liStartSeq Then
                        loGridEXFilterCondition.AddCondition(New GridEXFilterCondition(loCol, ConditionOperator.GreaterThanOrEqualTo, App.ParseText(lsValue.Substring(liEndSeq + 2), loCol)))
                    End If

                    'Has > range filter
                ElseIf InStr(lsValue, ">") > 0 Then
                    ' A single ">" takes the rest of the text as the value: ">5" gives GreaterThan
                    ' 5.
                    liEndSeq = lsValue.LastIndexOf(">")
                    liStartSeq = lsValue.IndexOf(">")

                    'if just > sign then greater than filtering
                    If liEndSeq = liStartSeq Then
                        loGridEXFilterCondition.AddCondition(New GridEXFilterCondition(loCol, ConditionOperator.GreaterThan, App.ParseText(lsValue.Substring(liEndSeq + 1), loCol)))
                    End If

                    'Has <= range filter
                ElseIf InStr(lsValue, "<=") > 0 Then
                    ' "<=" and "<" mirror the two ">" cases: "<=3" gives LessThanOrEqualTo 3 and
                    ' "<3" gives LessThan 3; a second "<" adds nothing.
                    liEndSeq = lsValue.LastIndexOf("<")
                    liStartSeq = lsValue.IndexOf("<")

                    'if just <= sign then less than filtering
                    If liEndSeq = liStartSeq Then
                        loGridEXFilterCondition.AddCondition(New GridEXFilterCondition(loCol, ConditionOperator.LessThanOrEqualTo, App.ParseText(lsValue.Substring(liEndSeq + 2), loCol)))
                    End If

                    'Has < range filter
                ElseIf InStr(lsValue, "<") > 0 Then
                    liEndSeq = lsValue.LastIndexOf("<")
                    liStartSeq = lsValue.IndexOf("<")

                    'if just < sign then less than filtering
                    If liEndSeq = liStartSeq Then
                        loGridEXFilterCondition.AddCondition(New GridEXFilterCondition(loCol, ConditionOperator.LessThan, App.ParseText(lsValue.Substring(liEndSeq + 1), loCol)))
                    End If

                Else
                    'like %x%
                    If InStr(loCol.Type.ToString, "String") > 0 Then
                        loGridEXFilterCondition.AddCondition(New GridEXFilterCondition(loCol, ConditionOperator.Contains, App.ParseText(lsValue, loCol)))
                        'Full condition
                    Else
                        loGridEXFilterCondition.AddCondition(New GridEXFilterCondition(loCol, ConditionOperator.Equal, App.ParseText(lsValue, loCol)))
                    End If
                End If
            End If
        Next

        ' The collected conditions are applied together in one assignment; when no cell has text,
        ' the condition has no entries.
        RootTable.FilterCondition = loGridEXFilterCondition
    End Sub

    ''' <summary>
    ''' Pins the current layout so the next Load restores it instead of rebuilding from labels and
    ''' the template.
    ''' </summary>
    Public Sub SaveLayoutData()
        msLayoutData = LayoutData
    End Sub

    ''' <summary>
    ''' Forces the next Load to rebuild the structure, labels and template from scratch.
    ''' </summary>
    Public Sub ClearLayoutData()
        msLayoutData = Nothing
    End Sub

    ''' <summary>
    ''' This flag gates both Reload overloads; while it is off, the F5 key and menu item still raise
    ''' AfterF5.
    ''' </summary>
    Public Sub EnableF5()
        mbEnableF5 = True
    End Sub

    Public Sub DisableF5()
        mbEnableF5 = False
    End Sub

    ''' <summary>
    ''' Removes the groups of the first table and applies the stored template again, reading the
    ''' template strings anew.
    ''' </summary>
    Public Sub ReSetCtrlSeq()

        Me.Tables(0).Groups.Clear()
        fsuSetCtrlLblSeq()

    End Sub

    ''' <summary>
    ''' Reruns the current set's own SqlCommand into a new set, copies and applies its relations,
    ''' and loads it. The cached layout is kept, so the user's arrangement survives. Nothing happens
    ''' when F5 is disabled, no set is loaded, or the set has no command.
    ''' </summary>
    Public Sub Reload()

        Dim loDataSet As CustDataSet = New CustDataSet


        If mbEnableF5 Then
            If Not moDataSet Is Nothing Then
                If Not moDataSet.SqlCommand Is Nothing Then
                    loDataSet = Library.App.GetDataSet(moDataSet.SqlCommand)
                    loDataSet.MyDataRelationCollection = moDataSet.MyDataRelationCollection
                    loDataSet.ApplyRelation()
                    Me.Load(loDataSet)
                    ' The single-language view is applied to the new data again when it was
                    ' active.
                    If mbShowSingleLanguage Then
                        Me.ShowSingleLanguage()
                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same as Reload, then moves to the first row matching the criteria, or to the first row if
    ''' none matches.
    ''' </summary>
    Public Sub Reload(ByVal aoFindCondition As FindCriteria)

        Dim loDataSet As CustDataSet = New CustDataSet

        If mbEnableF5 Then
            If Not moDataSet Is Nothing Then
                If Not moDataSet.SqlCommand Is Nothing Then
                    loDataSet = Library.App.GetDataSet(moDataSet.SqlCommand)
                    loDataSet.MyDataRelationCollection = moDataSet.MyDataRelationCollection
                    loDataSet.ApplyRelation()
                    Me.Load(loDataSet)
                    If mbShowSingleLanguage Then
                        Me.ShowSingleLanguage()
                    End If
                    Me.FindRow(aoFindCondition)
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Shadows the base method, so this version runs only through a reference typed as this class.
    ''' Besides clearing the structure, it drops the data source, the data set and the cached
    ''' layout, so the next Load rebuilds everything.
    ''' </summary>
    Public Shadows Sub ClearStructure()
        MyBase.ClearStructure()
        DataSource = Nothing
        moDataSet = Nothing
        msLayoutData = Nothing
    End Sub

    ''' <summary>
    ''' Passes each base FormattingRow event on to this class's event of the same name and
    ''' arguments.
    ''' </summary>
    Private Sub GridEX_FormattingRow(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.RowLoadEventArgs) Handles MyBase.FormattingRow
        RaiseEvent FormattingRow(sender, e)
    End Sub

    ''' <summary>
    ''' Serializes the current layout into three strings, each record ending in "|", and stores them
    ''' with mTimestamp for the current command and employee. Single table: visibility
    ''' "Y~index~position~width|", groups "index~groupIndex~sortOrder|", sorts "index~sortOrder|".
    ''' Multi-table records carry the table index first. A visible column 2 at position 0 with width
    ''' 120 gives "Y~2~0~120|". Sort orders are stored as the enum's GetHashCode value, which
    ''' fsuSetCtrlLblSeq turns back with CInt.
    ''' </summary>
    Private Sub SaveGridLdlSeq()

        Dim lcolumnPosition As String
        Dim lcolumnGrpPosition As Integer
        Dim lcolumnGrpSortOrder As Integer
        Dim lcolumnSeq As String
        Dim lcolumnGrpSeq As Integer
        Dim lcolumnVisible As String
        Dim lcolumnWidth As Integer
        Dim lsVisible As String = ""
        Dim lsGrpSeq As String = ""
        Dim lsSort As String = ""
        Dim loReturnDs As Object
        Dim lsqlCommand As System.Data.SqlClient.SqlCommand

        Dim loColumn As GridEXColumn
        Dim loSortKey As GridEXSortKey
        Dim lilooptable As Integer


        Try

            ' With no data source, the three strings stay empty and are still passed to the save
            ' command.
            If Not DataSource Is Nothing Then

                If Me.Tables.Count = 1 Then
                    For Each loColumn In Me.RootTable.Columns
                        With loColumn
                            lcolumnVisible = IIf(.Visible, "Y", "N")
                            lcolumnSeq = CStr(.Index)
                            lcolumnPosition = .Position
                            lcolumnWidth = .Width
                            lsVisible = lsVisible & lcolumnVisible & "~" & lcolumnSeq & "~" & lcolumnPosition & "~" & CStr(lcolumnWidth) & "|"
                        End With

                        With loColumn
                            ' If the column attached to a group
                            If Not .Group Is Nothing Then
                                ' Each grouped column records its own index, its group's place in
                                ' the group list and the group's sort order.
                                lcolumnGrpPosition = .Index
                                lcolumnGrpSeq = .Group.Index
                                lcolumnGrpSortOrder = .Group.SortOrder.GetHashCode
                                lsGrpSeq = lsGrpSeq & lcolumnGrpPosition & "~" & lcolumnGrpSeq & "~" & lcolumnGrpSortOrder & "|"
                            End If
                        End With
                    Next
                    'Save Column sortkey
                    For Each loSortKey In Me.RootTable.SortKeys
                        lsSort = lsSort & CStr(loSortKey.Column.Index) & "~" & CStr(loSortKey.SortOrder.GetHashCode) & "|"
                    Next

                ElseIf Me.Tables.Count > 1 Then
                    For lilooptable = 0 To Me.Tables.Count - 1
                        For Each loColumn In Me.Tables(lilooptable).Columns
                            With loColumn
                                lcolumnVisible = IIf(.Visible, "Y", "N")
                                lcolumnSeq = CStr(.Index)
                                lcolumnPosition = .Position
                                lcolumnWidth = .Width
                                lsVisible = lsVisible & CStr(lilooptable) & "~" & lcolumnVisible & "~" & lcolumnSeq & "~" & lcolumnPosition & "~" & CStr(lcolumnWidth) & "|"
                            End With

                            With loColumn
                                ' If the column attached to a group
                                If Not .Group Is Nothing Then
                                    lcolumnGrpPosition = .Index
                                    lcolumnGrpSeq = .Group.Index
                                    lcolumnGrpSortOrder = .Group.SortOrder.GetHashCode
                                    lsGrpSeq = lsGrpSeq & CStr(lilooptable) & "~" & lcolumnGrpPosition & "~" & lcolumnGrpSeq & "~" & lcolumnGrpSortOrder & "|"
                                End If
                            End With
                        Next
                        For Each loSortKey In Me.Tables(lilooptable).SortKeys
                            lsSort = lsSort & CStr(lilooptable) & "~" & CStr(loSortKey.Column.Index) & "~" & CStr(loSortKey.SortOrder.GetHashCode) & "|"
                        Next
                    Next
                End If

            End If


            ' Every string ends in "|", so splitting it later yields an empty trailing entry that
            ' the readers step over. The RunSQL result is not acted on.
            lsqlCommand = Library.SP.GridLdlSeqSave(moDataSet.SqlCommand.CommandText.ToString, Library.Login.EmplCode, lsVisible.ToString.Trim, lsGrpSeq.ToString.Trim, lsSort.ToString.Trim, mTimestamp)

            loReturnDs = Nothing
            If (Library.App.RunSQL(lsqlCommand, loReturnDs, True)) Then
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Applies the stored template for the current command and employee. Under On Error Resume Next
    ''' any failing statement, such as a bad column index in one record, is skipped and execution
    ''' continues, so a partly broken template applies as far as it can. It must run after
    ''' fsuSetCtrlLbl, because it compares the template timestamp with the mTimestamp set there.
    ''' </summary>
    Private Function fsuSetCtrlLblSeq()

        On Error Resume Next

        Dim lsVisibleSeq As String
        Dim lasGrpSeq() As String
        Dim lasSeq() As String
        Dim lsGrpSeq As String
        Dim lasSeq2() As String
        Dim lasVisibleSeq() As String
        Dim lasSSort2() As String
        Dim loGrp As GridEXGroup
        Dim loSortKey As GridEXSortKey
        Dim laloGrps(), laloGrpx() As GridEXGroup
        Dim liLoop As Integer
        Dim laStoredTimeStamp() As Byte

        If Not moDataSet.SqlCommand Is Nothing Then

            ' With no visibility records the columns are auto-sized instead.
            lsVisibleSeq = CtrlGridSeq.GetString(moDataSet.SqlCommand.CommandText.ToString, Login.EmplCode, GridTemplateType.DefaultVisibleColumn)
            lsGrpSeq = CtrlGridSeq.GetString(moDataSet.SqlCommand.CommandText.ToString, Login.EmplCode, GridTemplateType.GroupByColumn)
            Dim lsSortSeq As String = CtrlGridSeq.GetString(moDataSet.SqlCommand.CommandText.ToString, Login.EmplCode, GridTemplateType.SortKeyColumn)

            'If not template then autosize column
            If lsVisibleSeq = "" Then
                'Resize the column of this table
                fsuSetColumnAutoResize()
            End If
            'Begin check timestamp
            laStoredTimeStamp = CtrlGridSeq.GetTimeStamp(moDataSet.SqlCommand.CommandText.ToString, Login.EmplCode)
            ' A template saved against different labels is deleted, the user is told, and nothing
            ' of it is applied. A stored timestamp of Nothing always passes the comparison.
            If Not CompareArrayValue(laStoredTimeStamp, mTimestamp) Then
                Call DelGridLdlSeq()
                Library.App.ShowMsgBox("GRIDROLLBK", "", "")
                Exit Function
            End If

            ' Single-table visibility records need four parts, "Y~index~position~width";
            ' "N~3~1~80" hides column 3 and gives it position 1 and width 80.
            If Me.Tables.Count = 1 Then
                'Set the control label to the column
                lasSeq2 = Split(lsVisibleSeq, "|")

                For liLoop = 0 To lasSeq2.GetUpperBound(0)

                    lasVisibleSeq = Split(lasSeq2(liLoop), "~")
                    If lasVisibleSeq.GetUpperBound(0) = 3 Then
                        Me.RootTable.Columns(CInt(lasVisibleSeq(1))).Visible = IIf(lasVisibleSeq(0) = "Y", True, False)
                        Me.RootTable.Columns(CInt(lasVisibleSeq(1))).Position = CInt(lasVisibleSeq(2))
                        Me.RootTable.Columns(CInt(lasVisibleSeq(1))).Width = CInt(lasVisibleSeq(3))
                    End If
                Next
                'Set the grouping if there is a template
                If lsGrpSeq <> "" Then
                    Me.GroupByBoxVisible = True
                    ' Splitting a string that ends in "|" yields one empty trailing element, so
                    ' the loop stops one short and the array is sized to the record count. Each
                    ' group goes into the slot named by its group index, keeping the saved order:
                    ' "4~1~1|2~0~1|" puts column 2's group first and column 4's second.
                    lasSeq = Split(lsGrpSeq, "|")
                    For liLoop = 0 To lasSeq.GetUpperBound(0) - 1

                        'Get the grouping number
                        lasGrpSeq = Split(lasSeq(liLoop), "~")
                        If lasGrpSeq.GetUpperBound(0) = 2 Then
                            'Redim the array
                            ReDim Preserve laloGrpx(lasSeq.GetUpperBound(0) - 1)

                            'Set the grouping
                            loGrp = New GridEXGroup
                            loGrp.Column = Me.RootTable.Columns(CInt(lasGrpSeq(0)))
                            loGrp.SortOrder = CInt(lasGrpSeq(2))

                            'Set the grouping
                            laloGrpx(lasGrpSeq(1)) = loGrp
                        End If
                    Next
                    'Add grouping
                    Me.RootTable.Groups.AddRange(laloGrpx)
                    ' Groups are collapsed and the layout is cached at once, so later Loads
                    ' restore the grouped layout without applying the template again.
                    Me.CollapseGroups()
                    'Set the layout after grouping 
                    Me.SaveLayoutData()

                End If

                'Set the sort key to the column
                If lsSortSeq <> "" Then
                    ' Sort records need two parts, "index~sortOrder", and are added after any sort
                    ' keys already present.
                    lasSeq2 = Split(lsSortSeq, "|")

                    For liLoop = 0 To lasSeq2.GetUpperBound(0) - 1

                        lasSSort2 = Split(lasSeq2(liLoop), "~")

                        If lasSSort2.GetUpperBound(0) = 1 Then
                            loSortKey = New GridEXSortKey(Me.RootTable.Columns(CInt(lasSSort2(0))))
                            loSortKey.SortOrder = CInt(lasSSort2(1))
                            Me.RootTable.SortKeys.Add(loSortKey)
                        End If
                    Next
                End If
                'Multiples table
            ElseIf Me.Tables.Count > 1 Then
                ' Multi-table visibility records carry the table index first and need five parts.
                lasSeq2 = Split(lsVisibleSeq, "|")

                If lsVisibleSeq <> "" Then

                    For liLoop = 0 To lasSeq2.GetUpperBound(0)
                        lasVisibleSeq = Split(lasSeq2(liLoop), "~")
                        If lasVisibleSeq.GetUpperBound(0) = 4 Then
                            Me.Tables(CInt(lasVisibleSeq(0))).Columns(CInt(lasVisibleSeq(2))).Visible = IIf(lasVisibleSeq(1) = "Y", True, False)
                            Me.Tables(CInt(lasVisibleSeq(0))).Columns(CInt(lasVisibleSeq(2))).Position = CInt(lasVisibleSeq(3))
                            Me.Tables(CInt(lasVisibleSeq(0))).Columns(CInt(lasVisibleSeq(2))).Width = CInt(lasVisibleSeq(4))
                        End If
                    Next
                End If

                Dim liTableNextSeq As Integer = 0 ' liTableNextSeq "Use to control the command series for set group"
                Dim liGrpSeq As Integer = 0    'liGrpSeq "Use to control the command series for set group"
                'Set the grouping if there is a template
                If Not lsGrpSeq = "" Then
                    'Set the control label to the column
                    Me.GroupByBoxVisible = True
                    lasSeq = Split(lsGrpSeq, "|")


                    For liLoop = 0 To lasSeq.GetUpperBound(0) - 1
                        'Get the grouping number
                        lasGrpSeq = Split(lasSeq(liLoop), "~")
                        'Redim the array

                        If lasGrpSeq.GetUpperBound(0) = 3 Then
                            ' Group records "table~colIndex~groupIndex~sortOrder" must come in
                            ' ascending table order. Groups collect until the table number
                            ' changes. They are then added to the table they were collected for,
                            ' and the array restarts.
                            If CDbl((lasGrpSeq(0))) = liTableNextSeq Then
                                ' The array grows to the larger of groupIndex and its current upper
                                ' bound and never shrinks, so the slot exists whatever the order
                                ' within a table.
                                ReDim Preserve laloGrps(Math.Max(CInt(lasGrpSeq(2)), If(laloGrps Is Nothing, 0, laloGrps.GetUpperBound(0))))

                                loGrp = New GridEXGroup
                                loGrp.Column = Me.Tables(CInt(lasGrpSeq(0))).Columns(CInt(lasGrpSeq(1)))
                                loGrp.SortOrder = CInt(lasGrpSeq(3))
                                laloGrps(lasGrpSeq(2)) = loGrp
                                liGrpSeq = liGrpSeq + 1
                            Else
                                ' The groups collected so far go to the previous table, and
                                ' collection restarts for the new table at count zero. For
                                ' "0~3~0~1|1~2~0~1|", the first record fills slot 0 for table 0.
                                ' The second record switches the table, hands table 0 its group
                                ' and starts table 1's array; because it is also the last record,
                                ' it then hands table 1 its array.
                                Me.Tables(liTableNextSeq).Groups.AddRange(laloGrps)
                                Erase laloGrps
                                liGrpSeq = 0

                                liTableNextSeq = CInt(lasGrpSeq(0))

                                ReDim Preserve laloGrps(CInt(IIf(CInt(lasGrpSeq(2)) > liGrpSeq, CInt(lasGrpSeq(2)), liGrpSeq)))

                                loGrp = New GridEXGroup
                                loGrp.Column = Me.Tables(CInt(lasGrpSeq(0))).Columns(CInt(lasGrpSeq(1)))
                                loGrp.SortOrder = CInt(lasGrpSeq(3))
                                laloGrps(lasGrpSeq(2)) = loGrp
                                liGrpSeq = liGrpSeq + 1
                            End If

                            ' The last record flushes the array to its own table, because no later
                            ' change of table will.
                            If liLoop = lasSeq.GetUpperBound(0) - 1 Then
                                Me.Tables(CInt(lasGrpSeq(0))).Groups.AddRange(laloGrps)
                            End If

                        End If

                    Next
                    Me.CollapseGroups()
                    'Set the layout after grouping 
                    Me.SaveLayoutData()
                End If
                'Set the sort key to the column
                If Not lsSortSeq = "" Then
                    lasSeq2 = Split(lsSortSeq, "|")

                    For liLoop = 0 To lasSeq2.GetUpperBound(0) - 1

                        lasSSort2 = Split(lasSeq2(liLoop), "~")

                        ' Multi-table sort records need three parts, "table~index~sortOrder".
                        If lasSSort2.GetUpperBound(0) = 2 Then
                            loSortKey = New GridEXSortKey(Me.Tables(CInt(lasSSort2(0))).Columns(CInt(lasSSort2(1))))
                            loSortKey.SortOrder = CInt(lasSSort2(2))

                            Me.Tables(CInt(lasSSort2(0))).SortKeys.Add(loSortKey)
                        End If
                    Next
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns True when the first array is Nothing. Otherwise it compares byte by byte over the
    ''' first array's length and returns False on any difference; {1,2,3} against {1,2,4} gives
    ''' False. Bytes of the second array beyond the first array's length are not compared.
    ''' </summary>
    Private Function CompareArrayValue(ByVal pArr1() As Byte, ByVal pArr2() As Byte) As Boolean
        Dim liLoop As Integer
        CompareArrayValue = True
        If pArr1 Is Nothing Then Exit Function
        'Begin checking in event the table change by others user then restore back default grid value
        For liLoop = 0 To pArr1.GetUpperBound(0)
            If pArr1(liLoop) <> pArr2(liLoop) Then CompareArrayValue = False
        Next
    End Function
    ''' <summary>
    ''' Deletes the stored template for this command and employee; the grid is rebuilt only when the
    ''' delete succeeds.
    ''' </summary>
    Private Function DelGridLdlSeq()
        Dim lsqlCommand As System.Data.SqlClient.SqlCommand
        Dim loReturnDs As Object

        lsqlCommand = Library.SP.GridLdlSeqDelete(moDataSet.SqlCommand.CommandText.ToString, Login.EmplCode)

        loReturnDs = Nothing
        If (Library.App.RunSQL(lsqlCommand, loReturnDs, True)) Then
            Call RefreshGrid()
        End If
    End Function
    ''' <summary>
    ''' Clearing the cache and reloading the template store make Load rebuild everything from the
    ''' currently bound data, now without the deleted template.
    ''' </summary>
    Private Function RefreshGrid()
        msLayoutData = Nothing
        Call CtrlGridSeq.Load()
        Call Load(DataSource)
    End Function

    ''' <summary>
    ''' Cancels an ungroup whenever a column in any table has a group with the same GroupPrefix as
    ''' the group being removed.
    ''' </summary>
    Private Sub GridEX_GroupsChanging(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.GroupsChangingEventArgs) Handles Me.GroupsChanging
        Dim loColumn As GridEXColumn
        Dim lilooptable As Integer

        For lilooptable = 0 To Me.Tables.Count - 1
            For Each loColumn In Me.Tables(lilooptable).Columns
                With loColumn
                    ' If the column attached to a group
                    If Not .Group Is Nothing And e.Action = GroupChangeAction.Ungroup Then
                        If e.Group.GroupPrefix = loColumn.Group.GroupPrefix Then e.Cancel = True
                    End If
                End With

            Next
        Next

    End Sub

    ''' <summary>
    ''' Walks the rows the grid currently reports and keeps those with no group caption, that is,
    ''' data rows rather than group headers; rows [header, data, data] give an array of two. Returns
    ''' Nothing when no row qualifies.
    ''' </summary>
    Public Function GetAllRows() As GridEXRow()

        Dim liRowIndex As Integer
        Dim laGridRow() As GridEXRow
        Dim liSkipEmpty As Integer

        liSkipEmpty = 0
        For liRowIndex = 0 To Me.RowCount - 1
            'loop all data row to get the selected data
            If IsNothing(Me.GetRow(liRowIndex).GroupCaption) Then
                ' The array is created on the first match and grown by one, keeping its contents,
                ' on each later match.
                If liSkipEmpty = 0 Then
                    ReDim laGridRow(liSkipEmpty)
                Else
                    ReDim Preserve laGridRow(liSkipEmpty)
                End If
                laGridRow(liSkipEmpty) = Me.GetRow(liRowIndex)
                liSkipEmpty += 1
            End If
        Next

        Return laGridRow
    End Function
    ''' <summary>
    ''' Builds the menu on every mouse press but shows it only for the right button, after disposing
    ''' the previous menu. Item text comes from rows 0 to 9 of moLocalDS in F2 to F11 order, with
    ''' the column picked by the value of Login.LangSeqNum, so the row order there must match these
    ''' items.
    ''' </summary>
    Private Sub GridEX_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim loCntxMenu As New ContextMenu

        With loCntxMenu
            .MenuItems.Add("F2 - " & moLocalDS.Tables(0).Rows(0).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF2_Click))
            .MenuItems.Add("F3 - " & moLocalDS.Tables(0).Rows(1).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF3_Click))
            .MenuItems.Add("F4 - " & moLocalDS.Tables(0).Rows(2).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF4_Click))
            .MenuItems.Add("F5 - " & moLocalDS.Tables(0).Rows(3).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF5_Click))
            .MenuItems.Add("F6 - " & moLocalDS.Tables(0).Rows(4).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF6_Click))
            .MenuItems.Add("F7 - " & moLocalDS.Tables(0).Rows(5).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF7_Click))
            .MenuItems.Add("F8 - " & moLocalDS.Tables(0).Rows(6).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF8_Click))
            .MenuItems.Add("F9 - " & moLocalDS.Tables(0).Rows(7).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF9_Click))
            .MenuItems.Add("F10 - " & moLocalDS.Tables(0).Rows(8).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF10_Click))
            .MenuItems.Add("F11 - " & moLocalDS.Tables(0).Rows(9).Item(Login.LangSeqNum), New System.EventHandler(AddressOf fsuMenuItemEventF11_Click))
            ' An extra item that opens the label editor is added only while App.DebugMode is on.
            If App.DebugMode Then
                .MenuItems.Add("修改標簽 ", New System.EventHandler(AddressOf fsuMenuItemEventCtrlb_Click))
            End If
        End With
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If Not Me.ContextMenu Is Nothing Then Me.ContextMenu.Dispose()
            Me.ContextMenu = loCntxMenu
            Me.ContextMenu.Show(Me, New System.Drawing.Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Each menu handler calls the same routine as its function key, so menu and keyboard behave
    ''' alike.
    ''' </summary>
    Private Sub fsuMenuItemEventF2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF2_Click()
    End Sub

    Private Sub fsuMenuItemEventF3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF3_Click()
    End Sub

    Private Sub fsuMenuItemEventF4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF4_Click()
    End Sub

    Private Sub fsuMenuItemEventF5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF5_Click()
    End Sub

    Private Sub fsuMenuItemEventF6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF6_Click()
    End Sub

    Private Sub fsuMenuItemEventF7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF7_Click()
    End Sub

    Private Sub fsuMenuItemEventF8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF8_Click()
    End Sub

    Private Sub fsuMenuItemEventF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF9_Click()
    End Sub

    Private Sub fsuMenuItemEventF10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF10_Click()
    End Sub

    Private Sub fsuMenuItemEventF11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fsuFunctionKeyEventF11_Click()
    End Sub

    Private Sub fsuMenuItemEventCtrlb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetDatagridCtrlbInfo()
    End Sub

    ''' <summary>
    ''' Sizes columns to their content; unlike fsuSetColumnAutoResize, it does not decide whether to
    ''' stretch them to the grid width.
    ''' </summary>
    Private Sub fsuFunctionKeyEventF2_Click()

        'Resize the column of this table
        If Not Me.DataSource Is Nothing Then
            AutoSizeColumns()
        End If
    End Sub

    Private Sub fsuFunctionKeyEventF3_Click()

        ' A template is kept per command, so a data set without one has none to save.
        If Not Me.DataSource Is Nothing AndAlso Not moDataSet.SqlCommand Is Nothing Then
            If Library.App.ShowMsgBox("CFIRMSAVTP", "", "") = MsgBoxResult.Yes Then
                Call SaveGridLdlSeq()
                'refresh the ctrlgridseq content
                CtrlGridSeq.Load()
            End If

        End If
    End Sub

    ''' <summary>
    ''' After confirmation, the user's template is deleted and, if the delete succeeds, the grid is
    ''' rebuilt without it.
    ''' </summary>
    Private Sub fsuFunctionKeyEventF4_Click()

        If Not Me.DataSource Is Nothing AndAlso Not moDataSet.SqlCommand Is Nothing Then
            If Library.App.ShowMsgBox("CFIRMDELTP", "", "") = MsgBoxResult.Yes Then
                DelGridLdlSeq()
            End If
        End If
    End Sub
    ''' <summary>
    ''' AfterF5 is raised whether or not Reload actually reloaded.
    ''' </summary>
    Private Sub fsuFunctionKeyEventF5_Click()
        Reload()
        RaiseEvent AfterF5()
    End Sub

    ''' <summary>
    ''' Only the group box is toggled; groups already applied stay in place.
    ''' </summary>
    Private Sub fsuFunctionKeyEventF6_Click()
        If Not Me.DataSource Is Nothing Then
            GroupByBoxVisible = Not GroupByBoxVisible
        End If
    End Sub

    ''' <summary>
    ''' In manual filter mode, the filter row is made current, each root column's filter cell is
    ''' blanked and the filter is removed. Then, whenever the grid has data, the root table's filter
    ''' condition is cleared; the filter row itself stays visible.
    ''' </summary>
    Private Sub fsuFunctionKeyEventF7_Click()

        Dim loCol As GridEXColumn

        If Not Me.DataSource Is Nothing Then
            If mbFilterOn Then

                'Remove all value
                If FilterMode = Janus.Windows.GridEX.FilterMode.Manual Then
                    Row = Me.FilterRow.Position
                    For Each loCol In Me.RootTable.Columns
                        Me.FilterRow.Cells(loCol).Value = ""
                    Next
                    Me.RootTable.RemoveFilter()
                End If

            End If
            Me.RootTable.FilterCondition = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Toggles mbFilterOn and shows or hides the filter row to match; Load keeps the new state.
    ''' </summary>
    Private Sub fsuFunctionKeyEventF8_Click()
        If Not Me.DataSource Is Nothing Then
            'Toggle the filter on/false state
            mbFilterOn = Not mbFilterOn

            'Set if on/false
            If mbFilterOn Then
                fsuSetDropDownFilter()
            Else
                Me.FilterMode = Janus.Windows.GridEX.FilterMode.None
            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens the filter dialog on the root table.
    ''' </summary>
    Private Sub fsuFunctionKeyEventF9_Click()

        If Not Me.DataSource Is Nothing Then
            Dim gf = New GridFilter()

            gf.ShowDialog(Me.RootTable)

        End If

    End Sub

    ''' <summary>
    ''' Shows the wait cursor and sets the page header from Login.Big5CompanyName before opening the
    ''' print preview.
    ''' </summary>
    Private Sub fsuFunctionKeyEventF10_Click()

        If Not Me.DataSource Is Nothing Then
            Cursor.Current = Cursors.WaitCursor
            Me.GridEXPrintDocument.PageHeaderCenter = Library.Login.Big5CompanyName
            Me.PrintPreviewDialog.ShowDialog()
        End If

    End Sub

    'Additional fields function
    Private Sub fsuFunctionKeyEventF11_Click()

        ' Column removal is allowed only while the field chooser is open. For a language outside
        ' the three cases, removal is enabled but no chooser is shown.
        If Me.IsFieldChooserVisible Then
            Me.AllowRemoveColumns = Janus.Windows.GridEX.InheritableBoolean.False
            Me.HideFieldChooser()
        Else
            Me.AllowRemoveColumns = Janus.Windows.GridEX.InheritableBoolean.True
            Select Case Login.LangSeqNum
                Case EnumLangSeq.English
                    Me.ShowFieldChooser(Me.FindForm, " Additonal fields")
                Case EnumLangSeq.BigFive
                    Me.ShowFieldChooser(Me.FindForm, "附加欄位選擇")
                Case EnumLangSeq.SimpleFive
                    Me.ShowFieldChooser(Me.FindForm, "附加欄位選擇")
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Adds rows to the first table of moLocalDS through its default view; each row holds the key
    ''' name and one description column per language. The first ten rows, F2 to F11 in order, are
    ''' the ones MouseDown reads by position.
    ''' </summary>
    Private Sub fsuCreateTempDSFunctionKey()

        Dim drowNew As System.Data.DataRowView
        Dim dtableLocal As System.Data.DataTable
        Dim dviewLocal As System.Data.DataView


        'Set view of local temp DS
        dtableLocal = moLocalDS.Tables(0)
        dviewLocal = dtableLocal.DefaultView

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F2"
        drowNew("FunctKey_Desc_1") = "Auto resize columns"
        drowNew("FunctKey_Desc_2") = "重設欄位大小"
        drowNew("FunctKey_Desc_3") = "重設欄位大小"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F3"
        drowNew("FunctKey_Desc_1") = "Save User Grid Template"
        drowNew("FunctKey_Desc_2") = "儲存列表顯示模版"
        drowNew("FunctKey_Desc_3") = "儲存列表顯示模版"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F4"
        drowNew("FunctKey_Desc_1") = "Abort User Grid Template"
        drowNew("FunctKey_Desc_2") = "返回最初的顯示模版"
        drowNew("FunctKey_Desc_3") = "返回最初的顯示模版"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F5"
        drowNew("FunctKey_Desc_1") = "Refresh Grid"
        drowNew("FunctKey_Desc_2") = "重新整理表列"
        drowNew("FunctKey_Desc_3") = "重新整理表列"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F6"
        drowNew("FunctKey_Desc_1") = "Show GroupBox Function "
        drowNew("FunctKey_Desc_2") = "開關表列上方組合選取部分"
        drowNew("FunctKey_Desc_3") = "開關表列上方組合選取部分"


        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F7"
        drowNew("FunctKey_Desc_1") = "Remove Filter"
        drowNew("FunctKey_Desc_2") = "關表列上方的過濾行"
        drowNew("FunctKey_Desc_3") = "關表列上方的過濾行"


        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F8"
        drowNew("FunctKey_Desc_1") = "Add Filter"
        drowNew("FunctKey_Desc_2") = "開表列上方的過濾行"
        drowNew("FunctKey_Desc_3") = "開表列上方的過濾行"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F9"
        drowNew("FunctKey_Desc_1") = "Add Simple Filter"
        drowNew("FunctKey_Desc_2") = "直列過濾行"
        drowNew("FunctKey_Desc_3") = "直列過濾行"


        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F10"
        drowNew("FunctKey_Desc_1") = "Prtint Preview"
        drowNew("FunctKey_Desc_2") = "預覽列印"
        drowNew("FunctKey_Desc_3") = "預覽列印"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F11"
        drowNew("FunctKey_Desc_1") = "Additonal Fields"
        drowNew("FunctKey_Desc_2") = "附加欄位選擇"
        drowNew("FunctKey_Desc_3") = "附加欄位選擇"


        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        ' Rows from here repeat F2 to F11 at positions 10 to 19, which the context menu does not
        ' read.
        drowNew("FunctKey") = "F2"
        drowNew("FunctKey_Desc_1") = "Auto resize columns"
        drowNew("FunctKey_Desc_2") = "重設欄位大小"
        drowNew("FunctKey_Desc_3") = "重設欄位大小"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F3"
        drowNew("FunctKey_Desc_1") = "Save User Grid Template"
        drowNew("FunctKey_Desc_2") = "儲存列表顯示模版"
        drowNew("FunctKey_Desc_3") = "儲存列表顯示模版"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F4"
        drowNew("FunctKey_Desc_1") = "Abort User Grid Template"
        drowNew("FunctKey_Desc_2") = "返回最初的顯示模版"
        drowNew("FunctKey_Desc_3") = "返回最初的顯示模版"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F5"
        drowNew("FunctKey_Desc_1") = "Refresh Grid"
        drowNew("FunctKey_Desc_2") = "重新整理表列"
        drowNew("FunctKey_Desc_3") = "重新整理表列"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F6"
        drowNew("FunctKey_Desc_1") = "Show GroupBox Function "
        drowNew("FunctKey_Desc_2") = "開關表列上方組合選取部分"
        drowNew("FunctKey_Desc_3") = "開關表列上方組合選取部分"


        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F7"
        drowNew("FunctKey_Desc_1") = "Remove Filter"
        drowNew("FunctKey_Desc_2") = "關表列上方的過濾行"
        drowNew("FunctKey_Desc_3") = "關表列上方的過濾行"


        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F8"
        drowNew("FunctKey_Desc_1") = "Add Filter"
        drowNew("FunctKey_Desc_2") = "開表列上方的過濾行"
        drowNew("FunctKey_Desc_3") = "開表列上方的過濾行"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F9"
        drowNew("FunctKey_Desc_1") = "Add Simple Filter"
        drowNew("FunctKey_Desc_2") = "直列過濾行"
        drowNew("FunctKey_Desc_3") = "直列過濾行"


        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F10"
        drowNew("FunctKey_Desc_1") = "Prtint Preview"
        drowNew("FunctKey_Desc_2") = "預覽列印"
        drowNew("FunctKey_Desc_3") = "預覽列印"

        'Create a new row and set its values
        drowNew = dviewLocal.AddNew
        drowNew("FunctKey") = "F11"
        drowNew("FunctKey_Desc_1") = "Additonal Fields"
        drowNew("FunctKey_Desc_2") = "附加欄位選擇"
        drowNew("FunctKey_Desc_3") = "附加欄位選擇"

        ' Only the row still pending after the last AddNew is committed explicitly here.
        drowNew.EndEdit()

    End Sub

    ''' <summary>
    ''' Builds one row per root column with its key, EngName, Big5Name and SimName captions and
    ''' visibility, and opens the label editor on them. Labels and template are then applied again
    ''' so edits show at once. Returns Nothing when the set has no command; otherwise it returns
    ''' ldsReturn, which is never assigned.
    ''' </summary>
    Private Function GetDatagridCtrlbInfo() As DataSet
        Dim ldsCtrllbl As DataSet
        Dim liLoop As Integer
        Dim ldrow As DataRow
        Dim ldsReturn As DataSet = Nothing

        If moDataSet.SqlCommand Is Nothing Then
            Return Nothing
        End If
        msCtrlLbl = Library.CtrlLbl.GetCaption("SP", Me.Tag, moDataSet.SqlCommand.CommandText.ToString)
        ' On the first pass, the fetched table's first row is marked deleted, so the editor gets
        ' one row per column; with no columns it stays.
        ldsCtrllbl = Library.App.GetDataSet(Library.SP04.Getsqlcommand("GetDataGridCtrlb", ""))

        For liLoop = 0 To Me.RootTable.Columns.Count - 1

            'Don't need the first row
            If liLoop = 0 Then ldsCtrllbl.Tables(0).Rows(0).Delete()

            'Add the new line
            ldrow = ldsCtrllbl.Tables(0).NewRow

            ldrow.Item("SEQ") = CStr(liLoop) & "~"
            ldrow.Item("BbrmainKey") = Me.RootTable.Columns(liLoop).Key
            ' GetCtrllblText returns "caption~Y" or "caption~N", so dropping the last two
            ' characters leaves the caption: "Code~Y" gives "Code". Every call queries the
            ' database again.
            ldrow.Item("EngName") = Strings.Left(GetCtrllblText(liLoop, "EngName"), Len(GetCtrllblText(liLoop, "EngName")) - 2)
            ldrow.Item("Big5Name") = Strings.Left(GetCtrllblText(liLoop, "Big5Name"), Len(GetCtrllblText(liLoop, "Big5Name")) - 2)
            ldrow.Item("SimName") = Strings.Left(GetCtrllblText(liLoop, "SimName"), Len(GetCtrllblText(liLoop, "SimName")) - 2)

            ' Visibility is taken from the Big5Name text only, whose last character is "Y" or "N".
            ldrow.Item("Visible") = IIf(Strings.Right(GetCtrllblText(liLoop, "Big5Name"), 1) = "Y", True, False)

            'Add the new row to dataview
            ldsCtrllbl.Tables(0).Rows.Add(ldrow)


        Next

        Dim lofrmCtrlLblEdit As New GridCtrlLblEdit(moDataSet.SqlCommand.CommandText.ToString, ldsCtrllbl, True)
        lofrmCtrlLblEdit.ShowDialog()

        ' Just to amend the new lable
        fsuSetCtrlLbl()
        fsuSetCtrlLblSeq()

        ' End of amendment
        Return ldsReturn

    End Function

    ''' <summary>
    ''' Returns the "caption~flag" part of the stored label string for one column sequence in the
    ''' chosen language. It returns "    N" when no label row exists or the sequence is missing. An
    ''' unknown StringType searches an empty string and so also returns "    N".
    ''' </summary>
    Private Function GetCtrllblText(ByVal seq As Integer, ByVal StringType As String) As String
        Dim i, j As Integer
        Dim lstext As String
        Dim lsBig5Text As String
        Dim lsSimText As String
        Dim lsseq, lssub, lsRtnstr As String
        GetCtrllblText = ""

        'call db function to return the string
        Dim ldsCtrllbl As DataSet

        'get the control label string of the stored procedure
        ldsCtrllbl = Library.App.GetDataSet(Library.SP04.Getsqlcommand("GetDSGridCtrlb", moDataSet.SqlCommand.CommandText.ToString))

        If ldsCtrllbl.Tables(0).Rows.Count = 0 Then
            GetCtrllblText = "    N"
            Exit Function
        End If
        lstext = CStr(ldsCtrllbl.Tables(0).DefaultView.Item(0).Item("CTLB_Text_1"))    'english
        lsBig5Text = CStr(ldsCtrllbl.Tables(0).DefaultView.Item(0).Item("CTLB_Text_2"))     'big5
        lsSimText = CStr(ldsCtrllbl.Tables(0).DefaultView.Item(0).Item("CTLB_Text_3"))     'sim5

        lssub = ""

        'process the string to seperate to single row
        Select Case StringType
            Case "EngName"
                lssub = lstext
            Case "Big5Name"
                lssub = lsBig5Text
            Case "SimName"
                lssub = lsSimText
        End Select
        lsseq = CStr(seq) & "~"
        ' Matched after a "|" or at the start, so "3~" is not found inside "13~" or "Box3~".
        i = InStr("|" & lssub, "|" & lsseq)
        If i = 0 Then
            'We don't found the seq number
            GetCtrllblText = "    N"
            Exit Function
        End If

        ' Example: lssub is "0~Code~Y|1~Name~N|" and seq is 1. Searching "|0~Code~Y|1~Name~N|" for
        ' "|1~" gives 10, the start of "1~" in lssub. Adding 2 - 1 gives 11, the tilde, so the
        ' text after it is "Name~N|", and cutting before the "|" returns "Name~N".
        i = i + Len(lsseq) - 1
        lstext = Strings.Right(lssub, Len(lssub) - i)
        j = InStr(lstext, "|")

        lsRtnstr = Strings.Left(lstext, j - 1)
        GetCtrllblText = lsRtnstr

    End Function

End Class
End Namespace
