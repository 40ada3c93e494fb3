Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Janus.Windows.GridEX
Imports Library

''' <summary>
''' The look-up combos: MultiColumnCombo, TextboxCombo and TCombo, with what the program hands in.
''' </summary>
Public Class LookupTests
    Implements IDisposable

    ''' <summary>
    ''' Exercises the three look-up controls (MultiColumnCombo, TextboxCombo and TCombo) by filling
    ''' them from the program's data sets, picking rows by list, keyboard or search form, and
    ''' checking the value, the error text and the reference controls that follow the picked row.
    ''' Every test builds its own controls. Tests that need handles or painting put the controls on
    ''' a form with OnForm and close it in Finally. Dispose runs after each xUnit test and puts back
    ''' the shared Login and App settings the tests change: language, main reference, data-entry
    ''' page and runtime flag. Login.CompanyCode is reset only inside the test that changes it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Login.LangSeqNum = 1
        App.MainReference = Nothing
        App.DataEntryPage = False
        App.RuntimeFlag = False
    End Sub

    ''' <summary>
    ''' Implements IMainReference so the combos have a main reference to call. LoadPopUpdateCtrlLbl
    ''' hands the current text back unchanged, and LoadComboForm records its argument so F2 handling
    ''' can be checked.
    ''' </summary>
    Private Class Host
        Implements IMainReference
        ''' <summary>
        ''' Keeps the combo types in call order, with duplicates, so an array compare also checks
        ''' how many times F2 reached the host.
        ''' </summary>
        Public ComboForms As New List(Of EnumComboType)
        Public Function LoadPopUpdateCtrlLbl(ByVal asFormName As String, ByVal aoFormTag As Object, ByVal asCtrlName As String, ByVal asCurrentText As String) As String Implements IMainReference.LoadPopUpdateCtrlLbl
            Return asCurrentText
        End Function
        Public Sub LoadComboForm(ByVal aeComboType As EnumComboType) Implements IMainReference.LoadComboForm
            ComboForms.Add(aeComboType)
        End Sub
    End Class

    ''' <summary>
    ''' The display column name is built from Login.LangSeqNum when this is called, so set the
    ''' language first: with LangSeqNum 2 the combo shows Desc_2 while the value stays in CODE.
    ''' </summary>
    Private Shared Function Colours() As CustomControls.MultiColumnCombo
        Dim mcc As New CustomControls.MultiColumnCombo With {.Name = "mccColour"}
        mcc.LoadComboData(App.GetDataSet(SP04.Getsqlcommand("ColourList")), "CODE", "Desc_" & Login.LangSeqNum)
        Return mcc
    End Function

    <Fact>
    Public Sub MultiColumnCombo_PickingARowFillsTheReferenceControls()
        Login.LangSeqNum = 2
        Dim mcc As CustomControls.MultiColumnCombo = Colours()
        ' The drop-down has five columns, alternately shown and hidden.
        Assert.Equal(New Boolean() {True, False, True, False, True}, (From c In mcc.DropDownList.Columns Select c.Visible).ToArray())
        Dim txtName As New CustomControls.Textbox
        Dim txtCode As New CustomControls.Textbox
        Dim calDue As New CustomControls.CalendarCombo
        ' loRow is read back later to show that a value written into txtCode by the combo also
        ' reaches its bound row.
        Dim loRow As DataRowView = BoundRow(txtCode, "Text", "Colour", GetType(String))
        Dim loDue As DataRowView = BoundRow(calDue, "BindableValue", "Due", GetType(Object))
        ' Only the prefix Desc_ is given, yet the assertions below expect the language-2
        ' description in txtName.
        mcc.AddRefControl(txtName, "Desc_", True, True)
        mcc.AddRefControl(txtCode, "CODE")
        mcc.AddRefControl(calDue, "Due")
        ' This date is set before the pick; the picked row G carries no Due value, so the pick
        ' leaves DBNull in both the control and its bound row.
        calDue.SetValue(New Date(2020, 1, 1))
        Dim loForm As System.Windows.Forms.Form = OnForm(mcc, txtName, txtCode, calDue)
        loForm.Show()
        Try
            ' The button opens the drop-down. Row 1 plus a double-click then picks the second row,
            ' G. DoEvents lets queued messages run before the asserts.
            mcc.Controls.OfType(Of Button)().Single().PerformClick()
            mcc.DropDownList.Row = 1
            Raise(mcc.DropDownList, "OnDoubleClick", EventArgs.Empty)
            Application.DoEvents()
            Assert.Equal("G", mcc.Value)
            Assert.Equal("綠", txtName.Text)
            Assert.Equal("G", txtCode.Text)
            Assert.Equal("G", loRow("Colour"))
            Assert.True(IsDBNull(calDue.BindableValue))
            Assert.True(IsDBNull(loDue("Due")))

            mcc.Value = "B"
            txtCode.Text = "?"
            ' With True only txtName is refreshed for B; txtCode keeps the "?" typed just before.
            mcc.UpdateRefControl(True)
            Assert.Equal(New String() {"藍", "?"}, {txtName.Text, txtCode.Text})
            ' Without the argument every reference control is refreshed from row B, including the
            ' date and the code.
            mcc.UpdateRefControl()
            Assert.Equal(New Date(2024, 3, 4), calDue.BindableValue)
            Assert.Equal("B", txtCode.Text)
            ' Clearing writes empty strings, not DBNull, so the bound Colour column ends as "".
            mcc.ClearRefControl()
            Assert.Equal(New String() {"", ""}, {txtName.Text, txtCode.Text})
            Assert.Equal("", loRow("Colour"))
        Finally
            loForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MultiColumnCombo_AValueSetByTheProgramTakesItsOwnRowAndItsNulls()
        ' Row N has DBNull in Desc_1 and Active, which lets the test show how the combo passes
        ' nulls on to its reference controls.
        Dim loSet As New CustDataSet
        Dim loTable As DataTable = loSet.Tables.Add("Stock")
        loTable.Columns.Add("CODE", GetType(String))
        loTable.Columns.Add("Desc_1", GetType(String))
        loTable.Columns.Add("Name", GetType(String))
        loTable.Columns.Add("Active", GetType(Boolean))
        loTable.Rows.Add("R", "Red", "Rose", True)
        loTable.Rows.Add("N", DBNull.Value, "None", DBNull.Value)
        Dim mcc As New CustomControls.MultiColumnCombo
        mcc.LoadComboData(loSet, "CODE", "CODE")
        Dim txtName As New CustomControls.Textbox
        Dim chkActive As New CustomControls.CheckBox With {.Checked = True}
        mcc.AddRefControl(txtName, "Name")
        mcc.AddRefControl(chkActive, "Active")
        mcc.DropDownList.Row = 0
        ' The list is still on row 0 (R) when the program sets the value to N. The assignment runs
        ' inside NoMessageBox.
        NoMessageBox(Sub() mcc.Value = "N")
        ' For row N the combo's tooltip ends empty.
        Assert.Equal("", Part(Of ToolTip)(mcc, "ToolTip1").GetToolTip(mcc))

        ' The list stands on another row than the value when the program fills the controls.
        mcc.DropDownList.Row = 0
        ' The refresh follows the value N, not the list's row: Name becomes "None", and the DBNull
        ' in Active clears a box that started checked.
        mcc.UpdateRefControl()
        Assert.Equal("None", txtName.Text)
        Assert.False(chkActive.Checked)
    End Sub

    <Fact>
    Public Sub MultiColumnCombo_ValidatesAgainstTheList()
        Dim mcc As CustomControls.MultiColumnCombo = Colours()
        ' Making the combo mandatory also sets its back colour straight away.
        mcc.Mandatory = True
        Assert.Equal(GobalConst.kgoFieldColorMandatory, mcc.BackColor)
        ' Validating with no value gives the mandatory message.
        Raise(mcc, "OnValidating", New CancelEventArgs())
        Assert.Equal(Message("MANDATORY"), ErrorText(mcc))
        ' A code that is not in the list is flagged as invalid as soon as it is set.
        mcc.Value = "zz"
        Assert.True(mcc.HasError)
        Assert.Equal(Message("INVALID"), ErrorText(mcc))
        ' Lower-case "g" matches and the value takes the list's own casing, "G".
        mcc.Value = "g"
        Assert.False(mcc.HasError)
        Assert.Equal("G", mcc.Value)

        Dim loRow As DataRowView = BoundRow(mcc, "Value", "Colour", GetType(String))
        ' SetValue writes through the Value binding into the bound row.
        mcc.SetValue("R")
        Assert.Equal("R", loRow("Colour"))
        mcc.Value = "zz"
        ' Turning read-only on drops the error left by "zz", removes the tab stop and sets the
        ' read-only colour.
        mcc.Read_Only = True
        Assert.False(mcc.HasError)
        Assert.False(mcc.TabStop)
        Assert.Equal(GobalConst.kgoFieldColorReadOnly, mcc.BackColor)
    End Sub

    <Fact>
    Public Sub MultiColumnCombo_F2F7AndTheToolTipPanel()
        Dim loHost As New Host
        App.MainReference = loHost
        Dim mcc As CustomControls.MultiColumnCombo = Colours()
        Dim txtName As New CustomControls.Textbox
        mcc.AddRefControl(txtName, "Desc_1")
        ' F2 goes to the host only with a combo type set; ecmDefault is passed through as given.
        mcc.ComboType = EnumComboType.ecmDefault
        ' The filter leaves only row R visible. After F2 all three rows count again, so F2 reloads
        ' or unfilters the list.
        mcc.DropDownList.RootTable.FilterCondition = New GridEXFilterCondition(mcc.DropDownList.Columns("CODE"), ConditionOperator.Equal, "R")
        Raise(mcc, "OnKeyUp", New KeyEventArgs(Keys.F2))
        Assert.Equal(New EnumComboType() {EnumComboType.ecmDefault}, loHost.ComboForms.ToArray())
        Assert.Equal(3, mcc.DropDownList.RowCount)

        ' F7 opens a CommonPopup. Answer handles that dialog: it picks grid row 2 and presses OK,
        ' which gives B.
        Answer(Of CustomControls.CommonPopup)(Sub() Raise(mcc, "OnKeyUp", New KeyEventArgs(Keys.F7)),
                                              Sub(f)
                                                  Part(Of CustomControls.GridEX)(f, "grdList").Row = 2
                                                  Click(Part(Of Button)(f, "btnOk"))
                                              End Sub)
        Assert.Equal("B", mcc.Value)
        ' The reference controls added before F2 still follow the value.
        mcc.UpdateRefControl()
        Assert.Equal("Blue", txtName.Text)

        ' On a data-entry page, hovering puts the description of the current value into the app's
        ' tooltip panel: "Blue", since Dispose has put the language back to 1.
        App.DataEntryPage = True
        Raise(mcc, "OnMouseEnter", EventArgs.Empty)
        Assert.Equal("Blue", App.ToolTipPanelText)
    End Sub

    ''' <summary>
    ''' The program's search form for codes: the chosen row's first column is the code.
    ''' </summary>
    Private Class CodeSearchForm
        Inherits System.Windows.Forms.Form
        ''' <summary>
        ''' The search button reads this after the dialog closes, and the row's first column becomes
        ''' the value.
        ''' </summary>
        Public SelectedRow As DataRowView
    End Class

    ''' <summary>
    ''' The program's search form for profiles: a grid of results and the chosen key.
    ''' </summary>
    Private Class ProfileSearchForm
        Inherits System.Windows.Forms.Form
        Public ReadOnly Grid As New CustomControls.GridEX
        Public IsSelected As Boolean
        Public SelectedKey As String
        ''' <summary>
        ''' Written by the combo before the dialog shows; the profile test expects the company code
        ''' in it.
        ''' </summary>
        Public PurchaseOwnerCode As String
        Public ReadOnly Property SelectedRow() As GridEXRow
            Get
                ' The row the grid is on, read when the search form is closed.
                Return Grid.GetRow()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Sets the inner code box, then raises Validating and Validated in that order, as leaving the
    ''' box would. It returns the inner box so its error text can be read.
    ''' </summary>
    Private Shared Function LeaveCode(ByVal aoCombo As Control, ByVal asCode As String) As TextBox
        Dim txtCode As TextBox = Part(Of TextBox)(aoCombo, "txtCode")
        txtCode.Text = asCode
        Raise(txtCode, "OnValidating", New CancelEventArgs())
        Raise(txtCode, "OnValidated", EventArgs.Empty)
        Return txtCode
    End Function

    <Fact>
    Public Sub TextboxCombo_LooksUpTheTypedCode()
        Login.CompanyCode = "C01"
        Login.LangSeqNum = 2
        Dim tbc As New CustomControls.TextboxCombo With {.SearchType = EnumSearchType.CustProfileSearch}
        Dim txtName As New CustomControls.Textbox
        ' ZeroValue makes a null Credit show as "0" instead of blank.
        Dim numCredit As New CustomControls.NumericEdit With {.NullBehavior = NumericEditNullBehavior.ZeroValue}
        tbc.AddRefControl(txtName, "CustName_", True)
        tbc.AddRefControl(numCredit, "Credit")
        Dim liSelected As Integer = 0
        ' Counts SelectedValue events. The count of 2 below shows the event fires on each leave,
        ' whether or not the code is found.
        AddHandler tbc.SelectedValue, Sub(s, e) liSelected += 1
        Dim txtCode As TextBox = LeaveCode(tbc, "CU01")
        Assert.Equal("頂點", txtName.Text)
        Assert.Equal("0", numCredit.Text)
        Assert.Equal("", ErrorText(txtCode))
        Assert.Equal("CU01", tbc.GetRow("Code"))

        ' An unknown code sets the error on the inner box, blanks txtName and leaves GetRow with
        ' no row.
        LeaveCode(tbc, "CU02")
        Assert.Equal(Message("INVALID"), ErrorText(txtCode))
        Assert.Equal("", txtName.Text)
        Assert.Null(tbc.GetRow)
        Assert.Equal(2, liSelected)

        Dim loRow As DataRowView = BoundRow(tbc, "Text", "Cust", GetType(String))
        ' SetText sets Value and writes through the Text binding into Cust.
        tbc.SetText("CU01")
        Assert.Equal("CU01", tbc.Value)
        Assert.Equal("CU01", loRow("Cust"))
        txtName.Text = "kept"
        ' After ClearData there is no row, so UpdateRefControl leaves txtName as it was.
        tbc.ClearData()
        tbc.UpdateRefControl()
        Assert.Equal("kept", txtName.Text)
    End Sub

    <Fact>
    Public Sub TextboxCombo_SearchFormsAndHasError()
        Dim loHost As New Host
        App.MainReference = loHost
        App.RuntimeFlag = True
        Dim tbc As New CustomControls.TextboxCombo With {.SearchType = EnumSearchType.ItemSearch, .Mandatory = True, .ComboType = EnumComboType.ecmDefault}
        Dim loCodes As New CodeSearchForm
        tbc.SearchForm = loCodes
        Dim loForm As System.Windows.Forms.Form = OnForm(tbc)
        loForm.Show()
        Try
            ' A mandatory empty combo reports an error before any validation has run.
            Assert.True(tbc.HasError)
            Dim loItems As CustDataSet = App.GetDataSet(SP_Tmp02.ItemSearchOne("IT9"))
            ' btnSch shows the CodeSearchForm. Answer sets the chosen row, whose first column is
            ' IT9, and closes with OK.
            Answer(Of CodeSearchForm)(Sub() Part(Of Button)(tbc, "btnSch").PerformClick(),
                                      Sub(f)
                                          f.SelectedRow = loItems.Tables(0).DefaultView(0)
                                          f.DialogResult = DialogResult.OK
                                      End Sub)
            Assert.Equal("IT9", tbc.Value)
            Assert.False(tbc.HasError)
            ' Typing alone, without leaving the box, makes HasError see the unknown code.
            Part(Of CustomControls.Textbox)(tbc, "txtCode").Text = "NOPE"
            Assert.True(tbc.HasError)

            Raise(Part(Of CustomControls.Textbox)(tbc, "txtCode"), "OnKeyUp", New KeyEventArgs(Keys.F2))
            Assert.Equal(New EnumComboType() {EnumComboType.ecmDefault}, loHost.ComboForms.ToArray())

            ' The profile search copies this company code into PurchaseOwnerCode before the dialog
            ' runs.
            Login.CompanyCode = "C02"
            Dim loProfiles As New ProfileSearchForm
            Dim tbcProfile As New CustomControls.TextboxCombo With {.SearchType = EnumSearchType.SuppProfileSearch, .SearchForm = loProfiles}
            Dim txtName As New CustomControls.Textbox
            Dim numCredit As New CustomControls.NumericEdit With {.NullBehavior = NumericEditNullBehavior.ZeroValue}
            tbcProfile.AddRefControl(txtName, "Name")
            tbcProfile.AddRefControl(numCredit, "Credit")
            Dim liSelected As Integer = 0
            AddHandler tbcProfile.SelectedValue, Sub(s, e) liSelected += 1
            loProfiles.Grid.Load(App.GetDataSet(SP_Tmp03.SuppProfileSearchOne("S01", "C02")))
            ' F7 on the inner box opens the profile form. The combo takes SelectedKey as the value
            ' and fills Name and Credit from the grid's current row, raising SelectedValue once.
            Answer(Of ProfileSearchForm)(Sub() Raise(Part(Of CustomControls.Textbox)(tbcProfile, "txtCode"), "OnKeyUp", New KeyEventArgs(Keys.F7)),
                                         Sub(f)
                                             f.Grid.Row = 0
                                             f.IsSelected = True
                                             f.SelectedKey = "S01"
                                         End Sub)
            Assert.Equal("C02", loProfiles.PurchaseOwnerCode)
            Assert.Equal("S01", tbcProfile.Value)
            Assert.Equal("Supplier One", txtName.Text)
            Assert.Equal("0", numCredit.Text)
            Assert.Equal(1, liSelected)
        Finally
            loForm.Close()
            ' CompanyCode is not reset by Dispose, so it is cleared here.
            Login.CompanyCode = ""
        End Try
    End Sub

    ''' <summary>
    ''' The program's search form for TCombo: the chosen row by column name.
    ''' </summary>
    Private Class RowSearchForm
        Inherits CustomControls.Form
        Public SelectedRow As DataRowView
    End Class

    Private Shared Function Customers(ByVal aoSearchForm As Object) As CustomControls.TCombo
        Dim tcb As New CustomControls.TCombo
        Dim loCommand As New SqlCommand("CustomerGet") With {.CommandType = CommandType.StoredProcedure}
        loCommand.Parameters.AddWithValue("@Code", "")
        ' The typed code goes into @Code and CustomerGet runs to look it up. Name_ is the display
        ' prefix and Code is the value column. A Nothing search form is allowed.
        tcb.LoadControl(aoSearchForm, EnumComboType.ecmDefault, "Name_", "Code", loCommand, "@Code")
        Return tcb
    End Function

    <Fact>
    Public Sub TCombo_LooksUpTheTypedCodeThroughItsCommand()
        App.RuntimeFlag = True
        Login.LangSeqNum = 2
        Dim tcb As CustomControls.TCombo = Customers(Nothing)
        tcb.Mandatory = True
        Dim txtCode As TextBox = LeaveCode(tcb, "CU01")
        Assert.Equal("CU01", tcb.SelectedRow("Code"))
        ' The tooltip on the inner code box shows the language-2 name of the found row.
        Assert.Equal("頂點", Part(Of ToolTip)(tcb, "ttpToolTip").GetToolTip(txtCode))
        Assert.False(tcb.HasError)
        LeaveCode(tcb, "CU07")
        Assert.Null(tcb.SelectedRow)
        Assert.True(tcb.HasError)
        ' The invalid message is set on the combo itself, not on its inner box.
        Assert.Equal(Message("INVALID"), Part(Of ErrorProvider)(tcb, "errShowError").GetError(tcb))
        ' Blanking the text, even without leaving the box, changes the error to the mandatory
        ' message.
        txtCode.Text = ""
        Assert.True(tcb.HasError)
        Assert.Equal(Message("MANDATORY"), Part(Of ErrorProvider)(tcb, "errShowError").GetError(tcb))

        Dim loSearch As New RowSearchForm
        Dim tcbSearch As CustomControls.TCombo = Customers(loSearch)
        Dim loCustomers As CustDataSet = App.GetDataSet(SP04.Getsqlcommand("CustomerGet"))
        Answer(Of RowSearchForm)(Sub() Part(Of Button)(tcbSearch, "btnSearch").PerformClick(),
                                 Sub(f)
                                     ' Row 1 of the CustomerGet result is CU02, which becomes the
                                     ' combo's text after OK.
                                     f.SelectedRow = loCustomers.Tables(0).DefaultView(1)
                                     f.DialogResult = DialogResult.OK
                                 End Sub)
        Assert.Equal("CU02", tcbSearch.Text)
        tcbSearch.SetText("CU01")
        Assert.Equal("CU01", tcbSearch.Text)
    End Sub

    <Fact>
    Public Sub TCombo_FillsAndClearsTheReferenceControls()
        App.RuntimeFlag = True
        Dim tcb As CustomControls.TCombo = Customers(Nothing)
        Dim txtName As New CustomControls.Textbox
        Dim calSince As New CustomControls.CalendarCombo
        Dim tbcLink As New CustomControls.TextboxCombo
        Dim chkVip As New CustomControls.CheckBox
        Dim loName As DataRowView = BoundRow(txtName, "Text", "Name", GetType(String))
        Dim loSince As DataRowView = BoundRow(calSince, "BindableValue", "Since", GetType(Object))
        Dim loLink As DataRowView = BoundRow(tbcLink, "Text", "Link", GetType(String))
        ' Name_1 names the column in full, so txtName gets the language-1 name whatever LangSeqNum
        ' is.
        tcb.AddRefControl(txtName, "Name_1")
        tcb.AddRefControl(calSince, "Since")
        ' A TextboxCombo used as a reference control gets the code as its Value and pushes it to
        ' its own bound row.
        tcb.AddRefControl(tbcLink, "Code")
        tcb.AddRefControl(chkVip, "Vip")
        LeaveCode(tcb, "CU01")
        tcb.UpdateRefControl()
        Assert.Equal("Acme", loName("Name"))
        Assert.True(chkVip.Checked)
        Assert.Equal(New Date(2020, 5, 6), calSince.BindableValue)
        Assert.Equal("CU01", tbcLink.Value)

        LeaveCode(tcb, "CU02")
        tcb.UpdateRefControl()
        Assert.Equal("Bolt Co", txtName.Text)
        ' CU02 has no Since, so DBNull reaches both the calendar and its bound row, and Vip false
        ' unchecks the box.
        Assert.True(IsDBNull(calSince.BindableValue))
        Assert.True(IsDBNull(loSince("Since")))
        Assert.Equal("CU02", loLink("Link"))
        Assert.False(chkVip.Checked)

        tcb.ClearRefControl()
        ' Clearing writes "" into the text box, the TextboxCombo and the bound Name and Link
        ' columns.
        Assert.Equal(New String() {"", "", ""}, {txtName.Text, tbcLink.Value, CStr(loName("Name"))})
        Assert.Equal("", loLink("Link"))

        LeaveCode(tcb, "CU01")
        ' The read-only refresh fills the reference controls from CU01 as well.
        tcb.UpdateRefControl4ReadOnly()
        Assert.Equal("Acme", txtName.Text)
    End Sub

End Class
