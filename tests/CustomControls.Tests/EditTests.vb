Imports System.ComponentModel
Imports Library

''' <summary>
''' The mandatory and read-only rules of Textbox, CheckBox and RadioButton, and ListBox data.
''' </summary>
Public Class EditTests

    ''' <summary>
    ''' Text of only spaces counts as empty. Validating shows the MANDATORY message, while typing
    ''' text clears the error without validating again. Making the box read-only drops the mandatory
    ''' error. A custom error shows its text but does not set HasError.
    ''' </summary>
    <Fact>
    Public Sub Textbox_MandatoryEmptyText_ShowsMandatoryUntilFilled()
        Dim txt As New CustomControls.Textbox With {.Mandatory = True, .Text = "   "}
        Raise(txt, "OnValidating", New CancelEventArgs())
        Assert.Equal(Message("MANDATORY"), ErrorText(txt))
        Assert.NotEqual("", ErrorText(txt))

        txt.Text = "A1"
        Assert.False(txt.HasError)
        Assert.Equal("", ErrorText(txt))
        txt.Text = ""
        Assert.True(txt.HasError)

        txt.ReadOnly = True
        Assert.False(txt.HasError)
        Assert.Equal("", ErrorText(txt))

        txt.SetCustomError("Taken")
        Assert.Equal("Taken", ErrorText(txt))
        Assert.False(txt.HasError)
    End Sub

    <Fact>
    Public Sub Textbox_Colours_ReadOnlyWinsAndLeavesTheTabOrder()
        Dim txt As New CustomControls.Textbox()
        txt.Mandatory = True
        Assert.Equal(GobalConst.kgoFieldColorMandatory, txt.BackColor)
        txt.ReadOnly = True
        Assert.Equal(GobalConst.kgoFieldColorReadOnly, txt.BackColor)
        Assert.False(txt.TabStop)
        txt.ReadOnly = False
        Assert.Equal(GobalConst.kgoFieldColorMandatory, txt.BackColor)
        Assert.True(txt.TabStop)
        txt.Mandatory = False
        Assert.Equal(GobalConst.kgoFieldColorNormal, txt.BackColor)
    End Sub

    <Fact>
    Public Sub Textbox_SetTextAndTooltip_WriteTheBoundRowAndFollowTheText()
        Dim txt As New CustomControls.Textbox()
        Dim loRow As DataRowView = BoundRow(txt, "Text", "Name", GetType(String))
        txt.SetText("Alice")
        Assert.Equal("Alice", loRow("Name"))
        Assert.Equal("Alice", Part(Of ToolTip)(txt, "ToolTip1").GetToolTip(txt))
        txt.SetText(DBNull.Value)
        Assert.Equal("", txt.Text)
        Assert.True(IsDBNull(loRow("Name")))

        ' Each way of masking the text (a password character, another password character, or the
        ' system password character) leaves the tooltip empty, so a hidden value never shows in
        ' it.
        txt.PasswordChar = "*"c
        txt.Text = "secret"
        Assert.Equal("", Part(Of ToolTip)(txt, "ToolTip1").GetToolTip(txt))
        txt.PasswordChar = ChrW(&H25CF)
        txt.Text = "dotted"
        Assert.Equal("", Part(Of ToolTip)(txt, "ToolTip1").GetToolTip(txt))
        txt.PasswordChar = ChrW(0)
        txt.UseSystemPasswordChar = True
        txt.Text = "system"
        Assert.Equal("", Part(Of ToolTip)(txt, "ToolTip1").GetToolTip(txt))
    End Sub

    <Fact>
    Public Sub CheckBoxAndRadioButton_Mandatory_MustBeChecked()
        Dim chk As New CustomControls.CheckBox With {.Mandatory = True}
        Dim rdb As New CustomControls.RadioButton With {.Mandatory = True}
        Dim loChkRow As DataRowView = BoundRow(chk, "Checked", "Active", GetType(Boolean))
        Dim loRdbRow As DataRowView = BoundRow(rdb, "Checked", "Yes", GetType(Boolean))
        For Each loControl As Control In New Control() {chk, rdb}
            Raise(loControl, "OnValidating", New CancelEventArgs())
            Assert.Equal(Message("MANDATORY"), ErrorText(loControl))
        Next
        Assert.True(chk.HasError)
        Assert.True(rdb.HasError)

        chk.SetChecked(True)
        rdb.SetChecked(True)
        Assert.True(CBool(loChkRow("Active")))
        Assert.True(CBool(loRdbRow("Yes")))
        Assert.False(chk.HasError)
        Assert.False(rdb.HasError)

        chk.SetChecked(False) : rdb.SetChecked(False)
        ' Read_Only disables both controls and removes the mandatory error, even though they are
        ' unchecked again.
        chk.Read_Only = True : rdb.Read_Only = True
        Assert.False(chk.Enabled)
        Assert.False(rdb.Enabled)
        Assert.False(chk.HasError)
        Assert.False(rdb.HasError)
        Assert.Equal("", ErrorText(chk))
    End Sub

    <Fact>
    Public Sub ListBox_LoadData_BindsTheFirstTable()
        Dim loData As New DataSet()
        Dim loTable As DataTable = loData.Tables.Add("Colours")
        loTable.Columns.Add("Code") : loTable.Columns.Add("Name")
        loTable.Rows.Add("R", "Red") : loTable.Rows.Add("G", "Green")
        Dim lst As New CustomControls.ListBox()
        OnForm(lst).BindingContext = New BindingContext()
        lst.LoadData(loData, "Name", "Code")
        Assert.Equal(2, lst.Items.Count)
        Assert.Equal("Green", lst.GetItemText(lst.Items(1)))
        lst.SelectedIndex = 1
        Assert.Equal("G", lst.SelectedValue)
    End Sub

End Class
