Imports Janus.Windows.GridEX
Imports Library

''' <summary>
''' The grid's dialogs: GridFilter, SimpleFilter, CommonPopup and the caption editor.
''' </summary>
Public Class DialogTests
    Implements IDisposable

    ''' <summary>
    ''' Only the caption editor test turns debug mode on; resetting it here keeps the other tests
    ''' from seeing it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        App.DebugMode = False
    End Sub

    ''' <summary>
    ''' Picks the list row whose column holds the text, as a double-click on it does.
    ''' </summary>
    Private Shared Sub Pick(ByVal aoCombo As CustomControls.MultiColumnCombo, ByVal asColumn As String, ByVal asText As String)
        ' The index of the first row whose column text equals asText becomes the current row. If
        ' no row matches, FindIndex returns -1 and that is what the list is set to. The
        ' double-click then chooses whichever row is current.
        Dim loRows() As GridEXRow = aoCombo.DropDownList.GetRows()
        aoCombo.DropDownList.Row = Array.FindIndex(loRows, Function(r) CStr(r.DataRow(asColumn)) = asText)
        Raise(aoCombo.DropDownList, "OnDoubleClick", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' F9 opens the GridFilter on a grid that already filters Qty &gt; 6. Amount Between 10 and 17
    ''' is added, and only D4 meets both conditions, so the old condition is kept.
    ''' </summary>
    <Fact>
    Public Sub GridFilter_AddsTheChosenConditionToTheFilter()
        Dim grd As CustomControls.GridEX = GridTests.LoadedGrid()
        grd.RootTable.FilterCondition = New GridEXFilterCondition(grd.RootTable.Columns("Qty"), ConditionOperator.GreaterThan, 6)
        Dim lasColumns() As String = Nothing
        Dim lbSecondOpen As Boolean
        Dim lbSecondOpenForEqual As Boolean
        Answer(Of CustomControls.GridFilter)(
            Sub() GridTests.Press(grd, Keys.F9),
            Sub(f)
                ' mccColumnList1 and mccOperatorList1 are the first condition line's column and
                ' operator lists. txtSchFrom1 and txtSchTo1 are its two value boxes.
                Dim loColumns = Part(Of CustomControls.MultiColumnCombo)(f, "mccColumnList1")
                Dim loOperators = Part(Of CustomControls.MultiColumnCombo)(f, "mccOperatorList1")
                lasColumns = (From r In loColumns.DropDownList.GetRows() Select CStr(r.DataRow("Caption"))).ToArray()
                Pick(loColumns, "Caption", "Amount")
                Pick(loOperators, "CNOP_Desc_1", "Equal")
                ' With Equal the second value box stays read-only; only Between opens it. That is
                ' checked before the values are typed.
                lbSecondOpenForEqual = Not Part(Of CustomControls.Textbox)(f, "txtSchTo1").ReadOnly
                Pick(loOperators, "CNOP_Desc_1", "Between")
                lbSecondOpen = Not Part(Of CustomControls.Textbox)(f, "txtSchTo1").ReadOnly
                Part(Of CustomControls.Textbox)(f, "txtSchFrom1").Text = "10"
                Part(Of CustomControls.Textbox)(f, "txtSchTo1").Text = "17"
                Click(Part(Of Button)(f, "btnOk"))
            End Sub)
        ' Qty is left out of the column list here. In the second part of the test it can be chosen
        ' only after it is made visible and given a caption.
        Assert.Equal(New String() {"Code", "Amount"}, lasColumns)
        Assert.False(lbSecondOpenForEqual)
        Assert.True(lbSecondOpen)
        Assert.Equal(New String() {"D4"}, GridTests.Codes(grd))

        ' A fraction for a whole-number column is no value, and the condition is added with none.
        grd.RootTable.FilterCondition = Nothing
        ' Qty is made visible and given the caption "Qty" so that Pick can find it in the column
        ' list.
        grd.RootTable.Columns("Qty").Visible = True
        grd.RootTable.Columns("Qty").Caption = "Qty"
        Answer(Of CustomControls.GridFilter)(
            Sub() GridTests.Press(grd, Keys.F9),
            Sub(f)
                Pick(Part(Of CustomControls.MultiColumnCombo)(f, "mccColumnList1"), "Caption", "Qty")
                Pick(Part(Of CustomControls.MultiColumnCombo)(f, "mccOperatorList1"), "CNOP_Desc_1", "Equal")
                Part(Of CustomControls.Textbox)(f, "txtSchFrom1").Text = "1.5"
                Click(Part(Of Button)(f, "btnOk"))
            End Sub)
        ' The value-less condition matches no row, so the grid shows none.
        Assert.Empty(GridTests.Codes(grd))
    End Sub

    ''' <summary>
    ''' SimpleFilter's Button1 replaces Code = C3 with Qty Between 5 and 7, which leaves A1 and D4.
    ''' Button2 closes the dialog and leaves the filter as it was, so the typed "Z" is ignored.
    ''' </summary>
    <Fact>
    Public Sub SimpleFilter_OkReplacesTheFilterAndCancelKeepsIt()
        Dim grd As CustomControls.GridEX = GridTests.LoadedGrid()
        grd.RootTable.FilterCondition = New GridEXFilterCondition(grd.RootTable.Columns("Code"), ConditionOperator.Equal, "C3")
        Dim loFilter As New CustomControls.SimpleFilter
        Answer(Of CustomControls.SimpleFilter)(
            Sub() loFilter.ShowDialog(grd.RootTable),
            Sub(f)
                ' Both combo boxes hold the objects themselves (a GridEXColumn and a
                ' ConditionOperator), so they are selected by object rather than by text.
                Part(Of System.Windows.Forms.ComboBox)(f, "cboColumn").SelectedItem = grd.RootTable.Columns("Qty")
                Part(Of System.Windows.Forms.ComboBox)(f, "cboOperator").SelectedItem = ConditionOperator.Between
                Part(Of TextBox)(f, "txtValue").Text = "5"
                Part(Of TextBox)(f, "txtValue2").Text = "7"
                Click(Part(Of Button)(f, "Button1"))
            End Sub)
        Assert.Equal(New String() {"A1", "D4"}, GridTests.Codes(grd))

        Answer(Of CustomControls.SimpleFilter)(
            Sub() loFilter.ShowDialog(grd.RootTable),
            Sub(f)
                Part(Of TextBox)(f, "txtValue").Text = "Z"
                Click(Part(Of Button)(f, "Button2"))
            End Sub)
        Assert.Equal(New String() {"A1", "D4"}, GridTests.Codes(grd))
    End Sub

    ''' <summary>
    ''' The chosen row is exposed as loPopup.Row. btnOk takes the current row (1, which is B2), and
    ''' a double-click on the grid does the same (row 3, which is D4). btnClose leaves Row as
    ''' Nothing.
    ''' </summary>
    <Fact>
    Public Sub CommonPopup_OkOrDoubleClickChoosesTheRow()
        Dim loPopup As New CustomControls.CommonPopup(GridTests.Orders(), "")
        Answer(Of CustomControls.CommonPopup)(Sub() loPopup.ShowDialog(),
                                              Sub(f)
                                                  Part(Of CustomControls.GridEX)(f, "grdList").Row = 1
                                                  Click(Part(Of Button)(f, "btnOk"))
                                              End Sub)
        Assert.Equal("B2", loPopup.Row.DataRow("Code"))

        loPopup = New CustomControls.CommonPopup(GridTests.Orders(), "")
        Answer(Of CustomControls.CommonPopup)(Sub() loPopup.ShowDialog(),
                                              Sub(f)
                                                  Part(Of CustomControls.GridEX)(f, "grdList").Row = 3
                                                  Raise(Part(Of CustomControls.GridEX)(f, "grdList"), "OnDoubleClick", EventArgs.Empty)
                                              End Sub)
        Assert.Equal("D4", loPopup.Row.GridEX.GetValue("Code"))

        loPopup = New CustomControls.CommonPopup(GridTests.Orders(), "")
        Answer(Of CustomControls.CommonPopup)(Sub() loPopup.ShowDialog(), Sub(f) Click(Part(Of Button)(f, "btnClose")))
        Assert.Null(loPopup.Row)
    End Sub

    ''' <summary>
    ''' In debug mode a right-click on the grid opens a context menu, and Raise does not return
    ''' while that menu is open.
    ''' </summary>
    <Fact>
    Public Sub CaptionEditor_SavesTheCaptionsAndTheGridShowsThem()
        App.DebugMode = True
        Dim grd As CustomControls.GridEX = GridTests.LoadedGrid()
        grd.FindForm().Show()
        Dim loMenu As ContextMenu = Nothing
        ' loCloser waits 300 ms, which is enough for the menu to be open. BeginInvoke then runs on
        ' the grid's own thread, where it takes the menu and closes it so that Raise returns.
        Dim loCloser As New Threading.Thread(Sub()
                                                 Threading.Thread.Sleep(300)
                                                 grd.BeginInvoke(New Action(Sub()
                                                                                loMenu = grd.ContextMenu
                                                                                GridTests.CloseMenu(loMenu)
                                                                            End Sub))
                                             End Sub)
        loCloser.Start()
        Raise(grd, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
        loCloser.Join()
        Dim lsScript As String = IO.Path.Combine(Application.StartupPath, "ListCtrl.txt")
        ' Any old script file is deleted first, so the Contains check below can only match text
        ' written by this save.
        If IO.File.Exists(lsScript) Then IO.File.Delete(lsScript)
        Dim lasRows() As String = Nothing
        Try
            Answer(Of CustomControls.GridCtrlLblEdit)(
                Sub() loMenu.MenuItems(10).PerformClick(),
                Sub(f)
                    Dim loRows() As GridEXRow = Part(Of CustomControls.GridEX)(f, "GridList").GetRows()
                    ' Each editor row is read as key=English caption/Visible. Hidden columns are
                    ' listed with three spaces and False.
                    lasRows = (From r In loRows Select CStr(r.DataRow("BbrmainKey")) & "=" & CStr(r.DataRow("EngName")) & "/" & CStr(r.DataRow("Visible"))).ToArray()
                    loRows(2).DataRow("EngName") = "Total"
                    Click(Part(Of Button)(f, "btnSave"))
                End Sub)
            Assert.Equal(New String() {"Code=Code/True", "Name=   /False", "Amount=Amount/True", "Qty=   /False"}, lasRows)
            Assert.Equal("Total", grd.RootTable.Columns("Amount").Caption)
            Assert.Equal("Total", LoadedAgain().RootTable.Columns("Amount").Caption)
            ' The saved script encodes each column as index~caption~Y or N, with | after each
            ' entry. The renamed Amount at index 2 appears as "2~Total~Y".
            Assert.Contains("'0~Code~Y|1~Name~N|2~Total~Y|3~Qty~N|'", IO.File.ReadAllText(lsScript))
        Finally
            grd.FindForm().Close()
            ' The Finally block always puts back the Code and Amount captions in three languages,
            ' so later tests see the original captions even if an assertion above fails.
            GridTests.SaveCaptions("0~Code~Y|2~Amount~Y|", "0~編號~Y|2~金額~Y|", "0~编号~Y|2~金额~Y|")
        End Try
    End Sub

    ''' <summary>
    ''' LoadedAgain builds a brand-new grid, so its Amount caption can only come from the saved
    ''' captions, not from the edited grid.
    ''' </summary>
    Private Shared Function LoadedAgain() As CustomControls.GridEX
        Return GridTests.LoadedGrid()
    End Function

End Class
