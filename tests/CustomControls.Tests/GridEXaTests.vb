Imports System.Data.SqlClient
Imports Janus.Windows.GridEX
Imports Library

''' <summary>
''' GridEXa, the grid that refills the program's own typed data set in place.
''' </summary>
Public Class GridEXaTests
    Implements IDisposable

    ''' <summary>
    ''' Language 1 is restored so later tests read the first language's captions.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Login.LangSeqNum = 1
    End Sub

    ''' <summary>
    ''' The program's data set: orders with lines, and below the lines notes or beside them
    ''' payments; each table already holds an old row.
    ''' </summary>
    Private Shared Function Sales(ByVal abGrandchild As Boolean) As DataSet
        Dim loSet As New DataSet("Sales")
        Dim loOrders As DataTable = loSet.Tables.Add("Orders")
        loOrders.Columns.Add("Code", GetType(String))
        loOrders.Columns.Add("Name", GetType(String))
        loOrders.Columns.Add("Qty", GetType(Integer))
        loOrders.PrimaryKey = {loOrders.Columns("Code")}
        Dim loLines As DataTable = loSet.Tables.Add("Lines")
        loLines.Columns.Add("Code", GetType(String))
        loLines.Columns.Add("Line", GetType(Integer))
        loLines.PrimaryKey = {loLines.Columns("Line")}
        loSet.Relations.Add("OrderLines", loOrders.Columns("Code"), loLines.Columns("Code"))
        loOrders.Rows.Add("OLD", "Old", 1)
        loLines.Rows.Add("OLD", 99)
        If abGrandchild Then
            Dim loNotes As DataTable = loSet.Tables.Add("Notes")
            loNotes.Columns.Add("Line", GetType(Integer))
            loNotes.Columns.Add("Note", GetType(String))
            loSet.Relations.Add("LineNotes", loLines.Columns("Line"), loNotes.Columns("Line"))
            loNotes.Rows.Add(99, "old")
        Else
            Dim loPayments As DataTable = loSet.Tables.Add("Payments")
            loPayments.Columns.Add("Code", GetType(String))
            loPayments.Columns.Add("Paid", GetType(Integer))
            loSet.Relations.Add("OrderPayments", loOrders.Columns("Code"), loPayments.Columns("Code"))
            loPayments.Rows.Add("OLD", 1)
        End If
        Return loSet
    End Function

    Private Shared Function Loaded(ByVal aoSet As DataSet) As CustomControls.GridEXa
        ' DataSource and DataMember are set before Load, so Load fills the tables of that data
        ' set.
        Dim grd As New CustomControls.GridEXa With {.Size = New Size(600, 200)}
        OnForm(grd)
        grd.DataSource = aoSet
        grd.DataMember = "Orders"
        grd.Load(SP04.Getsqlcommand("SalesFill"))
        Return grd
    End Function

    Private Shared Function Codes(ByVal grd As CustomControls.GridEXa) As String()
        Return (From r In grd.GetRows() Select CStr(r.DataRow("Code"))).ToArray()
    End Function

    <Fact>
    Public Sub Load_RefillsTheBoundTablesInPlace()
        Dim loSet As DataSet = Sales(True)
        Dim loCommand As SqlCommand = Nothing
        Dim grd As New CustomControls.GridEXa
        grd.DataSource = loSet
        grd.DataMember = "Orders"
        loCommand = SP04.Getsqlcommand("SalesFill")
        grd.Load(loCommand)
        Assert.Equal(New String() {"S1", "S2", "S3", "S4"}, Codes(grd))
        Assert.Equal(New Integer() {1, 2, 3}, (From r As DataRow In loSet.Tables("Lines").Rows Select CInt(r("Line"))).ToArray())
        Assert.Equal(New String() {"n1", "n3"}, (From r As DataRow In loSet.Tables("Notes").Rows Select CStr(r("Note"))).ToArray())
        Assert.Same(loSet, grd.DataSet)
        Assert.Same(loCommand, grd.SqlCommand)

        ' In the sibling case, Payments is refilled in the same way, ending with the amounts 10
        ' and 20.
        Dim loTwo As DataSet = Sales(False)
        Loaded(loTwo)
        Assert.Equal(4, loTwo.Tables("Orders").Rows.Count)
        Assert.Equal(3, loTwo.Tables("Lines").Rows.Count)
        Assert.Equal(New Integer() {10, 20}, (From r As DataRow In loTwo.Tables("Payments").Rows Select CInt(r("Paid"))).ToArray())
    End Sub

    <Fact>
    Public Sub ReloadAndFindRow_KeepOrFindTheRow()
        Dim loSet As DataSet = Sales(True)
        Dim grd As CustomControls.GridEXa = Loaded(loSet)
        ' The rows added by hand are gone after F5, which reloads with the stored command. The
        ' grid also stays on the row it was on: row 2, which is S3.
        loSet.Tables("Orders").Rows.Add("S9", "New", 1)
        loSet.Tables("Lines").Rows.Add("S9", 9)
        loSet.Tables("Notes").Rows.Add(9, "new")
        grd.Row = 2
        GridTests.Press(grd, Keys.F5)
        Assert.Equal(New String() {"S1", "S2", "S3", "S4"}, Codes(grd))
        Assert.Equal(New Integer() {1, 2, 3}, (From r As DataRow In loSet.Tables("Lines").Rows Select CInt(r("Line"))).ToArray())
        Assert.Equal(New String() {"n1", "n3"}, (From r As DataRow In loSet.Tables("Notes").Rows Select CStr(r("Note"))).ToArray())
        Assert.Equal("S3", grd.GetValue("Code"))

        Dim loFind As New FindCriteria
        loFind.Add("Code", "S4")
        ' Reload with criteria moves to the matching row, S4. FindRow with a code that does not
        ' exist moves to row 0.
        grd.Reload(loFind)
        Assert.Equal("S4", grd.GetValue("Code"))
        Dim loMissing As New FindCriteria
        loMissing.Add("Code", "S9")
        grd.FindRow(loMissing)
        Assert.Equal(0, grd.Row)
    End Sub

    <Fact>
    Public Sub FilterRow_TypedConditionsFilterOnEnter()
        Dim grd As CustomControls.GridEXa = Loaded(Sales(False))
        GridTests.Press(grd, Keys.F8)
        Assert.Equal(FilterMode.Automatic, grd.FilterMode)
        Dim loCases As New List(Of Tuple(Of String, String, String()))
        ' The Qty results fit S3 < 5, S1 = 5, S4 = 7 and S2 > 7. For example, "5~12" is an
        ' inclusive range that keeps S1, S2 and S4, while ">7" keeps only S2.
        loCases.Add(Tuple.Create("Qty", "5~12", {"S1", "S2", "S4"}))
        loCases.Add(Tuple.Create("Name", "<>an", {"S1", "S3", "S4"}))
        loCases.Add(Tuple.Create("Qty", ">=7", {"S2", "S4"}))
        loCases.Add(Tuple.Create("Qty", ">7", {"S2"}))
        loCases.Add(Tuple.Create("Qty", "<=5", {"S1", "S3"}))
        loCases.Add(Tuple.Create("Qty", "<5", {"S3"}))
        loCases.Add(Tuple.Create("Name", "an", New String() {}))
        loCases.Add(Tuple.Create("Name", "b", {"S2"}))
        loCases.Add(Tuple.Create("Qty", "7", {"S4"}))
        For Each loCase In loCases
            For Each loColumn As GridEXColumn In grd.RootTable.Columns
                grd.FilterRow.Cells(loColumn).Value = If(loColumn.Key = loCase.Item1, loCase.Item2, "")
            Next
            grd.Row = grd.FilterRow.Position
            GridTests.Press(grd, Keys.Enter)
            Assert.Equal(loCase.Item3, Codes(grd))
        Next
        ' F7 clears the typed conditions, bringing back all 4 rows. FilterOn switches the filter
        ' mode between None and Automatic.
        GridTests.Press(grd, Keys.F7)
        Assert.Equal(4, grd.RowCount)
        grd.FilterOn = False
        Assert.Equal(FilterMode.None, grd.FilterMode)
        grd.FilterOn = True
        Assert.Equal(FilterMode.Automatic, grd.FilterMode)

        ' F9 also opens the GridFilter here, and btnClose closes it without adding anything.
        Answer(Of CustomControls.GridFilter)(Sub() GridTests.Press(grd, Keys.F9), Sub(f) Click(Part(Of Button)(f, "btnClose")))
    End Sub

    <Fact>
    Public Sub Keys_RunTheGridFunctionsAndShowErrors()
        ' The company name set here must come back as the centre of the print page header that F10
        ' shows.
        Login.Big5CompanyName = "大公司"
        Dim grd As CustomControls.GridEXa = Loaded(Sales(False))
        grd.RootTable.Columns("Name").Width = 3
        ' F2 widens the narrowed column, F6 shows the group-by box, and F11 toggles the field
        ' chooser on and off.
        GridTests.Press(grd, Keys.F2)
        Assert.True(grd.RootTable.Columns("Name").Width > 3)
        GridTests.Press(grd, Keys.F6)
        Assert.True(grd.GroupByBoxVisible)
        GridTests.Press(grd, Keys.F11)
        Assert.True(grd.IsFieldChooserVisible)
        GridTests.Press(grd, Keys.F11)
        Assert.False(grd.IsFieldChooserVisible)
        Dim lsHeader As String = Nothing
        Answer(Of PrintPreviewDialog)(Sub() GridTests.Press(grd, Keys.F10),
                                      Sub(d) lsHeader = CType(d.Document, GridEXPrintDocument).PageHeaderCenter)
        Assert.Equal("大公司", lsHeader)

        Dim loKeys As New List(Of String)
        AddHandler grd.ShortCutKey, Sub(i) loKeys.Add("S" & i)
        AddHandler grd.ShortCutKeyGroup, Sub(i) loKeys.Add("G" & i)
        ' Shift with a digit raises ShortCutKey and Control with a digit raises ShortCutKeyGroup,
        ' each carrying the digit (3 and 4 here).
        GridTests.Press(grd, Keys.Shift Or Keys.D3)
        GridTests.Press(grd, Keys.Control Or Keys.D4)
        Assert.Equal(New String() {"S3", "G4"}, loKeys.ToArray())

        GridTests.Press(grd, Keys.Control Or Keys.Shift Or Keys.C)
        ' Ctrl+Shift+C copies the grid; the clipboard holds 4 non-empty lines.
        Assert.Equal(4, Clipboard.GetText().Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Length)

        ' Grouping by Qty gives 4 groups, because the four Qty values differ. Ctrl+Subtract
        ' collapses them to 4 group rows, and Ctrl+Add expands them to 8 rows: 4 group rows plus 4
        ' order rows.
        grd.RootTable.Groups.AddRange({New GridEXGroup With {.Column = grd.RootTable.Columns("Qty")}})
        GridTests.Press(grd, Keys.Control Or Keys.Subtract)
        Assert.Equal(4, grd.RowCount)
        GridTests.Press(grd, Keys.Control Or Keys.Add)
        Assert.Equal(8, grd.RowCount)

        Dim lbShown As Boolean = False
        ' Enter on row position -3 opens a form, which is what the test's name calls showing an
        ' error.
        grd.Row = -3
        Answer(Of Form)(Sub() GridTests.Press(grd, Keys.Enter), Sub(f) lbShown = True)
        Assert.True(lbShown)
    End Sub

    ''' <summary>
    ''' The layout taken from another grid hides Name and sets a Qty width. Loading it applies the
    ''' hidden column and turns ColumnAutoResize from True to False.
    ''' </summary>
    <Fact>
    Public Sub LoadLayout_AppliesTheLayoutAndTheAutoResize()
        Dim loSource As CustomControls.GridEXa = Loaded(Sales(False))
        loSource.RootTable.Columns("Name").Visible = False
        loSource.RootTable.Columns("Qty").Width = 900
        Dim loLayout As New GridEXLayout With {.LayoutString = loSource.LayoutData}
        Dim grd As CustomControls.GridEXa = Loaded(Sales(False))
        Assert.True(grd.ColumnAutoResize)
        grd.LoadLayout(loLayout)
        Assert.False(grd.RootTable.Columns("Name").Visible)
        Assert.False(grd.ColumnAutoResize)
    End Sub

End Class
