Imports System.ComponentModel
Imports Library
Imports Janus.Windows.GridEX.EditControls

''' <summary>
''' The edit controls built on the Janus boxes: NumericEdit, MaskedEdit, MaskedEdita,
''' CalendarCombo and ButtonBar.
''' </summary>
Public Class JanusEditTests
    Implements IDisposable

    ''' <summary>
    ''' Resets the language that the calendar and button-bar tests change; xUnit disposes each
    ''' test's instance after it runs.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Login.LangSeqNum = 1
    End Sub

    <Fact>
    Public Sub NumericEdit_ShowsTheFirstRuleThatFails()
        ' The rules are expected to apply in order, so an empty mandatory box reports MANDATORY
        ' before any zero or range rule. OnValidating is raised directly because nothing has
        ' focus.
        Dim num As New CustomControls.NumericEdit With {.Mandatory = True, .AllowZero = False, .MinValue = 5}
        Raise(num, "OnValidating", New CancelEventArgs())
        Assert.Equal(Message("MANDATORY"), ErrorText(num))
        Assert.True(num.HasError)

        ' From here HasError is read before the error text, and the test expects that call to
        ' refresh the text on the error icon.
        num.Text = "0"
        Assert.True(num.HasError)
        Assert.Equal(Message("NOZERO"), ErrorText(num))
        ' The minimum now allows -3, yet negatives are still refused, so NONEG shows: the negative
        ' rule comes before the minimum.
        num.MinValue = -10
        num.Text = "-3"
        Assert.True(num.HasError)
        Assert.Equal(Message("NONEG"), ErrorText(num))
        ' With negatives allowed, -10.5 lies below the minimum -10, giving EXCEEDMIN with -10 as
        ' its parameter; likewise 100.25 above the maximum 100 gives EXCEEDMAX.
        num.AllowNegative = True
        num.Text = "-10.5"
        Assert.True(num.HasError)
        Assert.Equal(Message("EXCEEDMIN", "-10"), ErrorText(num))
        Assert.Contains("-10", ErrorText(num))
        num.MaxValue = 100
        num.Text = "100.25"
        Assert.True(num.HasError)
        Assert.Equal(Message("EXCEEDMAX", "100"), ErrorText(num))
        ' 12.5 is non-zero and between -10 and 100, so it passes every rule and the icon text is
        ' cleared.
        num.Text = "12.5"
        Assert.Equal(12.5D, num.Value)
        Assert.False(num.HasError)
        Assert.Equal("", ErrorText(num))

        ' An empty box is no error while read-only, nor once it is no longer mandatory.
        num.Text = ""
        num.ReadOnly = True
        Assert.False(num.HasError)
        num.ReadOnly = False
        num.Mandatory = False
        Assert.False(num.HasError)
    End Sub

    <Fact>
    Public Sub NumericEdit_ColoursSetValueAndCustomError()
        ' Mandatory and read-only each have their own back colour; read-only also takes the
        ' control out of the tab order until it is editable again.
        Dim num As New CustomControls.NumericEdit With {.Mandatory = True}
        Assert.Equal(GobalConst.kgoFieldColorMandatory, num.BackColor)
        num.ReadOnly = True
        Assert.Equal(GobalConst.kgoFieldColorReadOnly, num.BackColor)
        Assert.False(num.TabStop)
        num.ReadOnly = False
        Assert.True(num.TabStop)

        ' SetValue is expected to write through the binding to the Decimal column, and DBNull
        ' clears both the control and the row.
        Dim loRow As DataRowView = BoundRow(num, "Text", "Qty", GetType(Decimal))
        num.SetValue(7D)
        Assert.Equal(7D, num.Value)
        Assert.Equal(7D, loRow("Qty"))
        num.SetValue(DBNull.Value)
        Assert.True(IsDBNull(num.Value))
        Assert.True(IsDBNull(loRow("Qty")))

        num.SetCustomError("Too many")
        Assert.Equal("Too many", ErrorText(num))
    End Sub

    <Fact>
    Public Sub MaskedEdit_MaskTypeSetsThePresetMask()
        Dim msk As New CustomControls.MaskedEdit()
        Dim loMasks As New Dictionary(Of CustomControls.MaskedEdit.EnumMaskType, String) From {
            {CustomControls.MaskedEdit.EnumMaskType.CustCode, "LL00##\/LL0"},
            {CustomControls.MaskedEdit.EnumMaskType.SuppCode, "LL00##\/LL0"},
            {CustomControls.MaskedEdit.EnumMaskType.WHLocation, "Aa\-Aaa\-Aa"},
            {CustomControls.MaskedEdit.EnumMaskType.Code, "Aaaaaaaaaa"},
            {CustomControls.MaskedEdit.EnumMaskType.PrintNum, "L?0000?"},
            {CustomControls.MaskedEdit.EnumMaskType.SONum, "Aaaaaaaaaaaaaaa"},
            {CustomControls.MaskedEdit.EnumMaskType.DateTime, "00/00/0000 00:00:00"}}
        For Each loPair As KeyValuePair(Of CustomControls.MaskedEdit.EnumMaskType, String) In loMasks
            msk.MaskType = loPair.Key
            Assert.Equal(loPair.Value, msk.Mask)
        Next
        ' After NotSpecify the mask is expected to equal the DateTime mask, the last one set in
        ' the loop.
        msk.MaskType = CustomControls.MaskedEdit.EnumMaskType.NotSpecify
        Assert.Equal("00/00/0000 00:00:00", msk.Mask)
    End Sub

    <Fact>
    Public Sub MaskedEdit_TextThatFailsItsMask_ShowsInvalid()
        ' Against the CustCode mask, spaces are accepted in the two positions after "12". A
        ' leading digit, a missing last digit or an extra character is expected to give INVALID on
        ' validating.
        Dim msk As New CustomControls.MaskedEdit With {.MaskType = CustomControls.MaskedEdit.EnumMaskType.CustCode, .Mandatory = True}
        For Each lsText As String In {"AB1234/CD5", "AB12  /CD5"}
            msk.Text = lsText
            Assert.False(msk.HasError)
        Next
        For Each lsText As String In {"1B1234/CD5", "AB1234/CD", "AB1234/CD56"}
            msk.Text = lsText
            Raise(msk, "OnValidating", New CancelEventArgs())
            Assert.Equal(Message("INVALID"), ErrorText(msk))
        Next
        msk.Text = ""
        Assert.True(msk.HasError)
        Assert.Equal(Message("MANDATORY"), ErrorText(msk))
        msk.ReadOnly = True
        Assert.False(msk.HasError)

        ' For the DateTime mask, neither a part-typed value nor a full one is expected to be an
        ' error in a mandatory box.
        Dim loDate As New CustomControls.MaskedEdit With {.MaskType = CustomControls.MaskedEdit.EnumMaskType.DateTime, .Mandatory = True, .Text = "12/31"}
        Assert.False(loDate.HasError)
        loDate.Text = "12/31/2024 23:59:00"
        Assert.False(loDate.HasError)
    End Sub

    <Fact>
    Public Sub MaskedEdit_ColoursSetTextAndTooltip()
        Dim msk As New CustomControls.MaskedEdit With {.Mandatory = True}
        Assert.Equal(GobalConst.kgoFieldColorMandatory, msk.BackColor)
        msk.ReadOnly = True
        Assert.Equal(GobalConst.kgoFieldColorReadOnly, msk.BackColor)
        Assert.False(msk.TabStop)

        ' SetText writes through to the bound String column and sets the tooltip to the same text;
        ' DBNull gives an empty Text and DBNull in the row.
        Dim loRow As DataRowView = BoundRow(msk, "Text", "Code", GetType(String))
        msk.SetText("AB1")
        Assert.Equal("AB1", loRow("Code"))
        Assert.Equal("AB1", Part(Of ToolTip)(msk, "ToolTip1").GetToolTip(msk))
        msk.SetText(DBNull.Value)
        Assert.Equal("", msk.Text)
        Assert.True(IsDBNull(loRow("Code")))
    End Sub

    ''' <summary>
    ''' The three inner MaskEdit boxes, read from the designer fields jmeCode1 to jmeCode3 through
    ''' reflection.
    ''' </summary>
    Private Shared Function Parts(ByVal aoCode As CustomControls.MaskedEdita) As MaskEdit()
        Return {Part(Of MaskEdit)(aoCode, "jmeCode1"), Part(Of MaskEdit)(aoCode, "jmeCode2"), Part(Of MaskEdit)(aoCode, "jmeCode3")}
    End Function

    <Fact>
    Public Sub MaskedEdita_JoinsItsThreeUpperCaseParts()
        Dim loCode As New CustomControls.MaskedEdita()
        loCode.SetText("")
        Dim loParts() As MaskEdit = Parts(loCode)
        ' Lower-case input in the parts is expected to come back upper-cased and joined with
        ' hyphens.
        loParts(0).Text = "ab" : loParts(1).Text = "cde" : loParts(2).Text = "fg"
        Assert.Equal("AB-CDE-FG", loCode.Text)

        ' Setting Text splits on the hyphens into parts of 2, 1 and 2 characters, and joining them
        ' gives the same text back.
        loCode.Text = "XY-Z-W1"
        Assert.Equal(New String() {"XY", "Z", "W1"}, (From p In loParts Select p.Text).ToArray())
        Assert.Equal("XY-Z-W1", loCode.Text)
    End Sub

    <Fact>
    Public Sub MaskedEdita_HasErrorAndColours()
        Dim loCode As New CustomControls.MaskedEdita With {.Mandatory = True}
        loCode.SetText("AB-CDE-FG")
        Dim loParts() As MaskEdit = Parts(loCode)
        Assert.False(loCode.HasError)
        ' Spaces alone in the middle part count as empty, so MANDATORY is shown. Symbols in all
        ' parts, or only in the first two, give INVALID, and an error leaves the mandatory colour
        ' in place.
        loParts(1).Text = "   "
        Assert.True(loCode.HasError)
        Assert.Equal(Message("MANDATORY"), ErrorText(loCode))
        loCode.Text = "!!-??-##"
        Assert.True(loCode.HasError)
        Assert.Equal(Message("INVALID"), ErrorText(loCode))
        loCode.Text = "!!-??-FG"
        Assert.True(loCode.HasError)
        Assert.Equal(Message("INVALID"), ErrorText(loCode))
        Assert.Equal(GobalConst.kgoFieldColorMandatory, loParts(2).BackColor)

        loCode.Text = "!!-??-##"
        ' Read-only removes the error even with invalid text and is expected to pass down to every
        ' part: each becomes read-only, leaves the tab order and takes the read-only colour.
        loCode.ReadOnly = True
        Assert.False(loCode.HasError)
        Assert.True(loParts.All(Function(p) p.ReadOnly AndAlso Not p.TabStop AndAlso p.BackColor = GobalConst.kgoFieldColorReadOnly))
    End Sub

    <Fact>
    Public Sub MaskedEdita_LeavingTheControl_ValidatesIt()
        Dim loCode As New CustomControls.MaskedEdita With {.Mandatory = True}
        loCode.SetText("")
        Dim loNext As New System.Windows.Forms.TextBox()
        Dim loForm As System.Windows.Forms.Form = OnForm(loCode, loNext)
        Dim liValidated As Integer = 0
        AddHandler loCode.Validated, Sub(s, e) liValidated += 1
        ' The form is shown so focus can move, and DoEvents lets each focus change be processed
        ' before the checks.
        loForm.Show()
        Try
            Parts(loCode)(0).Focus()
            Application.DoEvents()
            loNext.Focus()
            Application.DoEvents()
            ' Leaving the control with every part empty is expected to raise Validated exactly
            ' once and show MANDATORY.
            Assert.Equal(1, liValidated)
            Assert.Equal(Message("MANDATORY"), ErrorText(loCode))
        Finally
            loForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CalendarCombo_LanguageFormatAndColours()
        Dim lasTexts As New List(Of String)
        For liLanguage As Integer = 1 To 3
            Login.LangSeqNum = liLanguage
            ' A new calendar is built after each language is set; languages 2 and 3 are expected
            ' to share button texts, and all use the calendar back colour.
            Dim loCalendar As New CustomControls.CalendarCombo()
            lasTexts.Add(loCalendar.TodayButtonText & "/" & loCalendar.NullButtonText)
            Assert.Equal(GobalConst.kgoCalendarBackColor, loCalendar.DropDownCalendar.BackColor)
        Next
        Assert.Equal(New String() {"Today/Null", "今天/空白", "今天/空白"}, lasTexts.ToArray())

        Dim cal As New CustomControls.CalendarCombo()
        ' The inner TextBox shows year/month/day zero-padded, so 5 March 2024 gives "2024/03/05".
        cal.BindableValue = New Date(2024, 3, 5)
        Assert.Equal("2024/03/05", cal.Controls.OfType(Of System.Windows.Forms.TextBox)().Single().Text)
    End Sub

    <Fact>
    Public Sub CalendarCombo_MandatoryReadOnlyAndSetValue()
        Dim cal As New CustomControls.CalendarCombo With {.Mandatory = True}
        Dim loRow As DataRowView = BoundRow(cal, "BindableValue", "Due", GetType(Date))
        cal.SetValue(DBNull.Value)
        Raise(cal, "OnValidating", New CancelEventArgs())
        Assert.Equal(Message("MANDATORY"), ErrorText(cal))
        Assert.True(cal.HasError)
        cal.SetValue(New Date(2025, 1, 2))
        Assert.Equal(New Date(2025, 1, 2), loRow("Due"))
        Assert.False(cal.HasError)
        Assert.Equal(GobalConst.kgoFieldColorMandatory, cal.BackColor)

        cal.SetValue(DBNull.Value)
        ' Read_Only is expected to set ReadOnly, drop the tab stop, apply the read-only colour and
        ' clear the mandatory error, though the value is empty.
        cal.Read_Only = True
        Assert.True(cal.ReadOnly)
        Assert.False(cal.TabStop)
        Assert.Equal(GobalConst.kgoFieldColorReadOnly, cal.BackColor)
        Assert.False(cal.HasError)
    End Sub

    <Fact>
    Public Sub ButtonBar_LoadCaption_NamesGroupsAndItems()
        Dim bbr As New CustomControls.ButtonBar With {.Name = "bbrMain", .ShowShortCutKeys = True}
        Dim loSales = bbr.Groups.Add("Sales")
        loSales.Items.Add("Order")
        loSales.Items.Add("Invoice")
        bbr.Groups.Add("Stock").Items.Add("Count")
        OnForm(bbr)
        ' With ShowShortCutKeys, each text is expected to end with its 1-based position among its
        ' siblings: the groups are 1 and 2, and the items are numbered from 1 within each group.
        ' Sales and Invoice get other texts; Order, Stock and Count keep theirs.
        bbr.LoadCaption()
        Assert.Equal(New String() {"Selling (1)", "Order (1)", "Bills (2)", "Stock (2)", "Count (1)"},
                     {bbr.Groups(0).Text, bbr.Groups(0).Items(0).Text, bbr.Groups(0).Items(1).Text, bbr.Groups(1).Text, bbr.Groups(1).Items(0).Text})

        bbr.ShowShortCutKeys = False
        Login.LangSeqNum = 2
        ' The numbers are expected to disappear, so the texts are rebuilt rather than appended to.
        ' In language 2 only Sales changes, and Invoice shows its own name, not Bills.
        bbr.LoadCaption()
        Assert.Equal(New String() {"銷售", "Order", "Invoice", "Stock"},
                     {bbr.Groups(0).Text, bbr.Groups(0).Items(0).Text, bbr.Groups(0).Items(1).Text, bbr.Groups(1).Text})
    End Sub

End Class
