Imports Janus.Windows.GridEX
Imports Library

''' <summary>
''' The GridEX grid: loading with captions, user templates, F5, the filter row, criteria,
''' languages and the function keys.
''' </summary>
Public Class GridTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so this puts back the
    ''' shared login and application settings the tests change: language, employee code, the
    ''' scripted message-box answer and debug mode. Tests run one after another because the assembly
    ''' disables parallel runs. Without this reset, a later test would load captions or templates
    ''' for the wrong language or employee.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Login.LangSeqNum = 1
        Login.EmplCode = ""
        App.MsgBoxAnswer = 0
        App.DebugMode = False
    End Sub

    ''' <summary>
    ''' Orders as the program's own data set, with the command whose captions it uses.
    ''' </summary>
    Friend Shared Function Orders() As CustDataSet
        ' The command gives the grid the name "OrderList", under which captions and user templates
        ' are stored; the rows are built here and never come from running it.
        Dim loSet As New CustDataSet With {.SqlCommand = SP04.Getsqlcommand("OrderList")}
        Dim loTable As DataTable = loSet.Tables.Add("OrderList")
        loTable.Columns.Add("Code", GetType(String))
        loTable.Columns.Add("Name", GetType(String))
        loTable.Columns.Add("Amount", GetType(Decimal))
        loTable.Columns.Add("Qty", GetType(Integer))
        ' The filter cases, the criteria and the grouping counts below are worked out from these
        ' values: amounts 10.5, 20, 5 and 15, and quantities 5, 12, 0 and 7. C3's zero quantity is
        ' the row the "<>0" case drops.
        loTable.Rows.Add("A1", "Apple", 10.5D, 5)
        loTable.Rows.Add("B2", "Banana", 20D, 12)
        loTable.Rows.Add("C3", "Cherry", 5D, 0)
        loTable.Rows.Add("D4", "Date", 15D, 7)
        Return loSet
    End Function

    ''' <summary>
    ''' The grid is put on an unshown form before Load so it has a parent form, which FindForm in
    ''' the right-click test relies on; when no set is given, the four in-memory orders are loaded.
    ''' </summary>
    Friend Shared Function LoadedGrid(Optional ByVal aoSet As CustDataSet = Nothing) As CustomControls.GridEX
        Dim grd As New CustomControls.GridEX With {.Name = "grdOrders", .Size = New Size(400, 200)}
        OnForm(grd)
        grd.Load(If(aoSet, Orders()))
        Return grd
    End Function

    ''' <summary>
    ''' The protected OnKeyUp is invoked through reflection, so key handling runs without focus or a
    ''' real keyboard; the filter test passes the inner DataGridView when the key must reach that
    ''' control instead.
    ''' </summary>
    Friend Shared Sub Press(ByVal grd As Control, ByVal aeKeys As Keys)
        Raise(grd, "OnKeyUp", New KeyEventArgs(aeKeys))
    End Sub

    ''' <summary>
    ''' Reads the Code of each row GetRows returns, so after a filter it lists only the rows that
    ''' remain.
    ''' </summary>
    Friend Shared Function Codes(ByVal grd As CustomControls.GridEX) As String()
        Return (From r In grd.GetRows() Select CStr(r.DataRow("Code"))).ToArray()
    End Function

    ''' <summary>
    ''' Single throws unless the grid holds exactly one DataGridView; the load test expects hidden
    ''' columns to be absent from these headers.
    ''' </summary>
    Private Shared Function Headers(ByVal grd As CustomControls.GridEX) As String()
        Return (From c As DataGridViewColumn In grd.Controls.OfType(Of DataGridView)().Single().Columns Select c.HeaderText).ToArray()
    End Function

    <Fact>
    Public Sub Load_ShowsTheRowsWithTheCaptionsOfItsProcedure()
        ' A bare grid is used instead of LoadedGrid because the FormattingRow handler must be
        ' attached before Load. The set comes from actually running the OrderList command, whose
        ' rows are X1 to X3.
        Dim grd As New CustomControls.GridEX()
        OnForm(grd)
        Dim loFormatted As New HashSet(Of String)
        ' The HashSet counts a row once however often it is formatted, and the sort below removes
        ' any dependence on formatting order.
        AddHandler grd.FormattingRow, Sub(s, e) loFormatted.Add(CStr(e.Row.DataRow("Code")))
        grd.Load(App.GetDataSet(SP04.Getsqlcommand("OrderList")))
        Assert.Equal(3, grd.RowCount)
        Assert.Equal(New String() {"X1", "X2", "X3"}, loFormatted.OrderBy(Function(c) c).ToArray())
        ' Only the columns named in the stored OrderList captions are shown, under those captions;
        ' Name has none and is hidden.
        Assert.Equal(New String() {"Code", "Amount"}, Headers(grd))
        Assert.False(grd.RootTable.Columns("Name").Visible)

        ' Under a command with no stored captions, every column shows under its field name and the
        ' Decimal column gets format "n". So 10.5 shows as "10.50" in the third tab-separated
        ' field of the clip string.
        Dim loPlain As CustDataSet = Orders()
        loPlain.SqlCommand = SP04.Getsqlcommand("NoCaptions")
        grd = LoadedGrid(loPlain)
        Assert.Equal(New String() {"Code", "Name", "Amount", "Qty"}, Headers(grd))
        Assert.Equal("n", grd.RootTable.Columns("Amount").FormatString)
        Assert.Equal("10.50", grd.GetClipString().Split(ControlChars.Tab)(2).Trim())

        ' Language 2 picks the caption set that SaveCaptions takes as asBig5.
        Login.LangSeqNum = 2
        Assert.Equal(New String() {"編號", "金額"}, Headers(LoadedGrid()))
    End Sub

    <Fact>
    Public Sub Load_DataSetWithRelations_BuildsChildTables()
        ' The relation links OrderList.Code to OrderLines.Code. The grid is expected to add one
        ' table per DataTable, keyed by table name in data-set order, while RowCount counts only
        ' the four parent rows.
        Dim loSet As CustDataSet = Orders()
        Dim loLines As DataTable = loSet.Tables.Add("OrderLines")
        loLines.Columns.Add("Code", GetType(String))
        loLines.Columns.Add("Line", GetType(Integer))
        loLines.Rows.Add("A1", 1)
        loSet.Relations.Add("OrderLines", loSet.Tables(0).Columns("Code"), loLines.Columns("Code"))
        Dim grd As CustomControls.GridEX = LoadedGrid(loSet)
        Assert.Equal(New String() {"OrderList", "OrderLines"}, (From t In grd.Tables Select t.Key).ToArray())
        Assert.Equal(4, grd.RowCount)
    End Sub

    <Fact>
    Public Sub UserTemplate_F3SavesF4DeletesAndChangedCaptionsDropIt()
        ' Templates are stored per employee code, as the CtrlGridSeq lookup further down shows.
        ' The Yes answer confirms the boxes that F3 and F4 ask, and LastMsgCode records the code
        ' of the last message shown.
        Login.EmplCode = "E1"
        App.MsgBoxAnswer = MsgBoxResult.Yes
        Dim grd As CustomControls.GridEX = LoadedGrid()
        ' Visibility, position, width, one group and one descending sort key each differ from the
        ' default, so every part of the saved template is checked on reload.
        grd.RootTable.Columns("Name").Visible = True
        grd.RootTable.Columns("Name").Position = 0
        grd.RootTable.Columns("Name").Width = 77
        grd.RootTable.Groups.AddRange({New GridEXGroup With {.Column = grd.RootTable.Columns("Qty")}})
        grd.RootTable.SortKeys.Add(New GridEXSortKey(grd.RootTable.Columns("Amount")) With {.SortOrder = Janus.Windows.GridEX.SortOrder.Descending})
        Press(grd, Keys.F3)
        Assert.Equal("CFIRMSAVTP", App.LastMsgCode)

        ' A fresh grid on the same command and employee is expected to come up in the saved
        ' layout.
        Dim loNext As CustomControls.GridEX = LoadedGrid()
        Assert.True(loNext.RootTable.Columns("Name").Visible)
        Assert.Equal(0, loNext.RootTable.Columns("Name").Position)
        Assert.Equal(77, loNext.RootTable.Columns("Name").Width)
        Assert.Equal("Qty", loNext.RootTable.Groups.Single().Column.Key)
        Assert.Equal(Janus.Windows.GridEX.SortOrder.Descending, loNext.RootTable.SortKeys.Single().SortOrder)

        ' F4 removes the template and returns the current grid to the default layout at once;
        ' later grids load the default too.
        Press(loNext, Keys.F4)
        Assert.Equal("CFIRMDELTP", App.LastMsgCode)
        Assert.False(loNext.RootTable.Columns("Name").Visible)
        Assert.Empty(loNext.RootTable.Groups)
        Assert.False(LoadedGrid().RootTable.Columns("Name").Visible)

        ' The layout is saved again, then the stored captions are replaced so that Name takes the
        ' place of Amount. The next load is expected to drop the old template, show GRIDROLLBK and
        ' leave the stored visible-column string empty.
        Press(grd, Keys.F3)
        SaveCaptions("0~Code~Y|1~Name~Y|", "0~編號~Y|", "0~编号~Y|")
        Try
            App.LastMsgCode = ""
            Dim loAfter As CustomControls.GridEX = LoadedGrid()
            Assert.Equal("GRIDROLLBK", App.LastMsgCode)
            Assert.Empty(loAfter.RootTable.Groups)
            Assert.Equal("", CtrlGridSeq.GetString("OrderList", "E1", GridTemplateType.DefaultVisibleColumn))
        Finally
            ' The captions the load test expects are written back even if an assertion failed,
            ' since every test shares the caption rows.
            SaveCaptions("0~Code~Y|2~Amount~Y|", "0~編號~Y|2~金額~Y|", "0~编号~Y|2~金额~Y|")
        End Try
    End Sub

    <Fact>
    Public Sub UserTemplate_SeveralTables_RestoresEachTablesGroups()
        ' A different employee code keeps this template apart from the one the previous test saves
        ' and deletes.
        Login.EmplCode = "E2"
        App.MsgBoxAnswer = MsgBoxResult.Yes
        ' Builds a fresh set on each call, with child tables Lines and Payments both related to
        ' the orders by Code, so the grid has three tables in that order.
        Dim Sales As Func(Of CustDataSet) = Function()
                                                Dim loSet As CustDataSet = Orders()
                                                For Each lsChild As String In {"Lines", "Payments"}
                                                    Dim loChild As DataTable = loSet.Tables.Add(lsChild)
                                                    loChild.Columns.Add("Code", GetType(String))
                                                    loChild.Columns.Add("Paid", GetType(Integer))
                                                    loChild.Rows.Add("A1", 1)
                                                    loSet.Relations.Add(lsChild, loSet.Tables(0).Columns("Code"), loChild.Columns("Code"))
                                                Next
                                                Return loSet
                                            End Function
        Dim grd As CustomControls.GridEX = LoadedGrid(Sales())
        ' Added in this order, the groups of the first table are saved in column order with the
        ' group numbers 2, 0, 1; the second table has none.
        grd.Tables(0).Groups.AddRange({New GridEXGroup With {.Column = grd.Tables(0).Columns("Name")},
                                       New GridEXGroup With {.Column = grd.Tables(0).Columns("Amount")},
                                       New GridEXGroup With {.Column = grd.Tables(0).Columns("Code")}})
        ' Tables(2) is Payments. Lines gets no groups, so groups restored into the wrong table
        ' would show.
        grd.Tables(2).Groups.AddRange({New GridEXGroup With {.Column = grd.Tables(2).Columns("Paid")}})
        Press(grd, Keys.F3)

        Dim loNext As CustomControls.GridEX = LoadedGrid(Sales())
        ' The groups are expected back in the order they were added, not in the column order they
        ' are saved in.
        Assert.Equal(New String() {"Name", "Amount", "Code"}, (From g In loNext.Tables(0).Groups Select g.Column.Key).ToArray())
        Assert.Empty(loNext.Tables(1).Groups)
        Assert.Equal("Paid", loNext.Tables(2).Groups.Single().Column.Key)
    End Sub

    <Fact>
    Public Sub Keys_OnAGridWithoutCommand_AskAndThrowNothing()
        ' With no command there is nothing to save, delete or search under, so F3, F4 and Ctrl+F
        ' must show no message and leave the rows alone. The scripted Yes answer is in place in
        ' case a box is asked.
        App.MsgBoxAnswer = MsgBoxResult.Yes
        Dim loSet As CustDataSet = Orders()
        loSet.SqlCommand = Nothing
        Dim grd As CustomControls.GridEX = LoadedGrid(loSet)
        App.LastMsgCode = ""
        Press(grd, Keys.F3)
        Press(grd, Keys.F4)
        Press(grd, Keys.Control Or Keys.F)
        ' Ctrl+F is also pressed on a grid that was never loaded or placed on a form.
        Press(New CustomControls.GridEX(), Keys.Control Or Keys.F)
        Assert.Equal("", App.LastMsgCode)
        Assert.Equal(4, grd.RowCount)
    End Sub

    ''' <summary>
    ''' Stores OrderList's captions as the caption editor does, and reloads them.
    ''' </summary>
    Friend Shared Sub SaveCaptions(ByVal asEnglish As String, ByVal asBig5 As String, ByVal asSimplified As String)
        ' The OrderList caption rows are deleted and saved again, then written out with XMLLoader
        ' and reloaded into CtrlLbl, so the next grid load sees the new captions.
        App.RunSQL(SP04.Getsqlcommand("GridCtrlLblDel", "OrderList"), Nothing, True)
        App.RunSQL(SP04.Getsqlcommand("GridCtrlLblSave", "OrderList", asEnglish, asBig5, asSimplified), Nothing, True)
        XMLLoader.Write("CtrlLbl")
        CtrlLbl.Load()
    End Sub

    <Fact>
    Public Sub F5_RunsTheCommandAgainKeepingTheLayout()
        ' F5 runs the command against the database, so the four in-memory rows give way to X1 to
        ' X3. The layout saved by SaveLayoutData, with Amount hidden, is kept, and AfterF5 is
        ' raised once.
        Dim grd As CustomControls.GridEX = LoadedGrid()
        Dim liAfterF5 As Integer = 0
        AddHandler grd.AfterF5, Sub() liAfterF5 += 1
        grd.RootTable.Columns("Amount").Visible = False
        grd.SaveLayoutData()
        Press(grd, Keys.F5)
        Assert.Equal(New String() {"X1", "X2", "X3"}, Codes(grd))
        Assert.False(grd.RootTable.Columns("Amount").Visible)
        Assert.Equal(1, liAfterF5)

        ' Reload with a FindCriteria is expected to make the X2 row current.
        Dim loFind As New FindCriteria
        loFind.Add("Code", "X2")
        grd.Reload(loFind)
        Assert.Equal("X2", grd.GetValue("Code"))

        ' After DisableF5 the key no longer reloads, so the four in-memory orders remain; the
        ' handler count stands at 2 by the end.
        grd.Load(Orders())
        grd.DisableF5()
        Press(grd, Keys.F5)
        Assert.Equal(4, grd.RowCount)
        Assert.Equal(2, liAfterF5)
    End Sub

    <Fact>
    Public Sub FilterRow_TypedConditionsFilterOnEnter()
        Dim grd As CustomControls.GridEX = LoadedGrid()
        Press(grd, Keys.F8)
        Assert.Equal(FilterMode.Automatic, grd.FilterMode)
        Dim loCases As New List(Of Tuple(Of String, String, String()))
        ' Worked from amounts 10.5, 20, 5 and 15: "10~20" keeps 10 to 20 inclusive (A1, B2, D4),
        ' and a value with three parts filters nothing. "<>an" keeps names without "an", while a
        ' bare "an" keeps only Banana. The comparisons use 10.5 and 15 as inclusive or exclusive
        ' bounds.
        loCases.Add(Tuple.Create("Amount", "10~20", {"A1", "B2", "D4"}))
        loCases.Add(Tuple.Create("Amount", "1~2~3", {"A1", "B2", "C3", "D4"}))
        loCases.Add(Tuple.Create("Name", "<>an", {"A1", "C3", "D4"}))
        loCases.Add(Tuple.Create("Qty", "<>0", {"A1", "B2", "D4"}))
        loCases.Add(Tuple.Create("Amount", ">=15", {"B2", "D4"}))
        loCases.Add(Tuple.Create("Amount", ">15", {"B2"}))
        loCases.Add(Tuple.Create("Amount", "<=10.5", {"A1", "C3"}))
        loCases.Add(Tuple.Create("Amount", "<10.5", {"C3"}))
        loCases.Add(Tuple.Create("Name", "an", {"B2"}))
        loCases.Add(Tuple.Create("Qty", "7", {"D4"}))
        For Each loCase In loCases
            For Each loColumn As GridEXColumn In grd.RootTable.Columns
                ' Every other cell is blanked so that only this case's condition applies.
                grd.FilterRow.Cells(loColumn).Value = If(loColumn.Key = loCase.Item1, loCase.Item2, "")
            Next
            ' The filter row is made current and Enter is sent to the inner DataGridView, where
            ' the typed condition is applied.
            grd.Row = grd.FilterRow.Position
            Press(grd.Controls.OfType(Of DataGridView)().Single(), Keys.Enter)
            Assert.Equal(loCase.Item3, Codes(grd))
        Next

        ' F7 is expected to clear the filtering so all four rows return, while the last typed
        ' condition, "7" under Qty, stays in its cell.
        Press(grd, Keys.F7)
        Assert.Equal(4, grd.RowCount)
        Assert.Equal("7", grd.FilterRow.Cells(grd.RootTable.Columns("Qty")).Value)
        Press(grd, Keys.F8)
        Assert.Equal(FilterMode.None, grd.FilterMode)
    End Sub

    <Fact>
    Public Sub Criteria_FindAndFilterRows()
        ' A FindCriteria passed to Load picks the current row, and a FilterCriteria keeps rows
        ' matching all its conditions: Qty 12 and Name Banana leave only B2. A code that is not
        ' found leaves all four rows, with row 0 current.
        Dim loFind As New FindCriteria
        loFind.Add("Code", "C3")
        Dim loFilter As New FilterCriteria
        loFilter.Add("Qty", 12)
        loFilter.Add("Name", "Banana")
        Dim grd As New CustomControls.GridEX
        grd.Load(Orders(), loFind)
        Assert.Equal("C3", grd.GetValue("Code"))
        grd.Load(Orders(), loFilter)
        Assert.Equal(New String() {"B2"}, Codes(grd))
        Dim loMissing As New FindCriteria
        loMissing.Add("Code", "Z9")
        grd.Load(Orders(), New FilterCriteria, loMissing)
        Assert.Equal(4, grd.RowCount)
        Assert.Equal(0, grd.Row)
        Assert.Equal(4, grd.GetAllRows().Length)
    End Sub

    <Fact>
    Public Sub ShowSingleLanguage_ShowsOnlyTheLoginLanguage()
        ' Desc_1 to Desc_3 hold one description per language; columns added without a type are
        ' strings.
        Dim loSet As New CustDataSet
        Dim loTable As DataTable = loSet.Tables.Add("Colours")
        For Each lsColumn As String In {"Code", "Desc_1", "Desc_2", "Desc_3"}
            loTable.Columns.Add(lsColumn)
        Next
        loTable.Rows.Add("R", "Red", "紅", "红")
        ' With language 2, ShowSingleLanguage is expected to keep Code and Desc_2 and hide the
        ' other two descriptions; ShowAllLanguage shows every column again.
        Login.LangSeqNum = 2
        Dim grd As CustomControls.GridEX = LoadedGrid(loSet)
        grd.ShowSingleLanguage()
        Assert.Equal(New Boolean() {True, False, True, False}, (From c In grd.RootTable.Columns Select c.Visible).ToArray())
        grd.ShowAllLanguage()
        Assert.True(grd.RootTable.Columns.All(Function(c) c.Visible))
    End Sub

    <Fact>
    Public Sub Keys_RunTheGridFunctions()
        ' A width of 3 is narrow enough that F2's resize must widen the column.
        Dim grd As CustomControls.GridEX = LoadedGrid()
        grd.RootTable.Columns("Code").Width = 3
        Press(grd, Keys.F2)
        Assert.True(grd.RootTable.Columns("Code").Width > 3)

        ' F6 and F11 each toggle, so a second press hides again.
        Press(grd, Keys.F6)
        Assert.True(grd.GroupByBoxVisible)
        Press(grd, Keys.F6)
        Assert.False(grd.GroupByBoxVisible)

        Press(grd, Keys.F11)
        Assert.True(grd.IsFieldChooserVisible)
        Press(grd, Keys.F11)
        Assert.False(grd.IsFieldChooserVisible)

        Dim loKeys As New List(Of String)
        AddHandler grd.ShortCutKey, Sub(i) loKeys.Add("S" & i)
        AddHandler grd.ShortCutKeyGroup, Sub(i) loKeys.Add("G" & i)
        ' Shift with a digit raises ShortCutKey, and Ctrl with a digit raises ShortCutKeyGroup,
        ' each with the digit; Ctrl and Shift together raise neither.
        Press(grd, Keys.Shift Or Keys.D1)
        Press(grd, Keys.Control Or Keys.D8)
        Press(grd, Keys.Control Or Keys.Shift Or Keys.D2)
        Assert.Equal(New String() {"S1", "G8"}, loKeys.ToArray())

        ' Ctrl+Shift+C is expected to copy every row from A1 on, not just the current one, and to
        ' leave row 2 current. The text is split on both CRLF and LF line ends.
        grd.Row = 2
        Press(grd, Keys.Control Or Keys.Shift Or Keys.C)
        Dim lasLines() As String = Clipboard.GetText().Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(4, lasLines.Length)
        Assert.StartsWith("A1", lasLines(0))
        Assert.Equal(2, grd.Row)

        ' The four orders have four different quantities, so grouping by Qty gives four group
        ' rows. Collapsed, RowCount is 4; expanded, 4 group rows plus 4 data rows make 8, while
        ' GetAllRows still returns 4.
        grd.RootTable.Groups.AddRange({New GridEXGroup With {.Column = grd.RootTable.Columns("Qty")}})
        Press(grd, Keys.Control Or Keys.Subtract)
        Assert.Equal(4, grd.RowCount)
        Press(grd, Keys.Control Or Keys.Add)
        Assert.Equal(8, grd.RowCount)
        Assert.Equal(4, grd.GetAllRows().Length)
    End Sub

    <Fact>
    Public Sub F10_PreviewsThePrintHeadedWithTheCompany()
        ' Answer catches the preview dialog and reads the centred page header of its
        ' GridEXPrintDocument, which is expected to be the Big5 company name.
        Login.Big5CompanyName = "大公司"
        Dim grd As CustomControls.GridEX = LoadedGrid()
        Dim lsHeader As String = Nothing
        Answer(Of PrintPreviewDialog)(Sub() Press(grd, Keys.F10),
                                      Sub(d) lsHeader = CType(d.Document, GridEXPrintDocument).PageHeaderCenter)
        Assert.Equal("大公司", lsHeader)
    End Sub

    ''' <summary>
    ''' Closes a shown pop-up menu: under Mono through its own Hide, elsewhere with Escape.
    ''' </summary>
    Friend Shared Sub CloseMenu(ByVal aoMenu As ContextMenu)
        ' Hide is looked up as a non-public instance method of ContextMenu; when none exists,
        ' Escape is sent and SendWait waits until it has been processed.
        Dim loHide As Reflection.MethodInfo = GetType(ContextMenu).GetMethod("Hide", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        If loHide IsNot Nothing Then loHide.Invoke(aoMenu, Nothing) Else SendKeys.SendWait("{ESC}")
    End Sub

    <Fact>
    Public Sub RightClick_ShowsTheFunctionKeyMenuInTheLanguage()
        ' Language 2 selects the Big5 menu texts, and debug mode is on for this menu, which is
        ' expected to have eleven items.
        Login.LangSeqNum = 2
        App.DebugMode = True
        Dim grd As CustomControls.GridEX = LoadedGrid()
        Dim loTexts As New List(Of String)
        ' The form is shown so the grid has a visible window to open the menu on.
        grd.FindForm().Show()
        ' The menu opened by the right-click keeps OnMouseDown from returning until it closes. So
        ' a second thread waits 300 ms, then uses BeginInvoke to read the item texts and close the
        ' menu on the UI thread.
        Dim loCloser As New Threading.Thread(Sub()
                                                 Threading.Thread.Sleep(300)
                                                 grd.BeginInvoke(New Action(Sub()
                                                                                loTexts.AddRange(From m As MenuItem In grd.ContextMenu.MenuItems Select m.Text)
                                                                                CloseMenu(grd.ContextMenu)
                                                                            End Sub))
                                             End Sub)
        loCloser.Start()
        Raise(grd, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
        ' Join makes sure the texts are collected before they are checked.
        loCloser.Join()
        grd.FindForm().Close()
        Assert.Equal(11, loTexts.Count)
        ' The last item's text ends with a space, which the expected string keeps.
        Assert.Equal("F2 - 重設欄位大小", loTexts(0))
        Assert.Equal("F11 - 附加欄位選擇", loTexts(9))
        Assert.Equal("修改標簽 ", loTexts(10))
    End Sub

End Class
