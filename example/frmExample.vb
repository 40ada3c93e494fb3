Namespace Example
    ''' <summary>
    ''' One window with the library's controls; the form loads their captions on Load.
    ''' </summary>
    Public Class frmExample
        Inherits CustomControls.Form

        ''' <summary>
        ''' Load hands lblCode, txtCode and every other control to the library for captions; no
        ''' caption is set in this file.
        ''' </summary>
        Private lblCode As New CustomControls.Label With {.Name = "lblCode", .Location = New Point(12, 15), .AutoSize = True}
        Private txtCode As New CustomControls.Textbox With {.Name = "txtCode", .Location = New Point(120, 12), .Mandatory = True}
        Private chkActive As New CustomControls.CheckBox With {.Name = "chkActive", .Location = New Point(12, 45), .AutoSize = True}
        Private gpbType As New CustomControls.GroupBox With {.Name = "gpbType", .Location = New Point(12, 75), .Size = New Size(330, 55)}
        Private rdbRetail As New CustomControls.RadioButton With {.Name = "rdbRetail", .Location = New Point(10, 22), .AutoSize = True}
        Private rdbTrade As New CustomControls.RadioButton With {.Name = "rdbTrade", .Location = New Point(170, 22), .AutoSize = True}
        ''' <summary>
        ''' This holds the two tab pages that New creates. lstColour and tvwMenu fill those pages
        ''' with DockStyle.Fill, so their size comes from tabMain rather than from a Size of their
        ''' own.
        ''' </summary>
        Private tabMain As New CustomControls.TabControl With {.Name = "tabMain", .Location = New Point(12, 140), .Size = New Size(330, 150)}
        Private lstColour As New CustomControls.ListBox With {.Name = "lstColour", .Dock = DockStyle.Fill}
        Private tvwMenu As New CustomControls.TreeView With {.Name = "tvwMenu", .Dock = DockStyle.Fill}
        Private btnSave As New CustomControls.Button With {.Name = "btnSave", .Location = New Point(12, 300)}
        Private numQty As New CustomControls.NumericEdit With {.Name = "numQty", .Location = New Point(360, 12), .Mandatory = True, .AllowZero = False}
        Private mskCust As New CustomControls.MaskedEdit With {.Name = "mskCust", .Location = New Point(360, 42), .MaskType = CustomControls.MaskedEdit.EnumMaskType.CustCode}
        Private meaLocation As New CustomControls.MaskedEdita With {.Name = "meaLocation", .Location = New Point(360, 72), .Mandatory = True}
        Private calDue As New CustomControls.CalendarCombo With {.Name = "calDue", .Location = New Point(360, 102), .Width = 130, .Mandatory = True}
        Private bbrMain As New CustomControls.ButtonBar With {.Name = "bbrMain", .Location = New Point(360, 140), .Size = New Size(130, 150)}
        Private grdOrders As New CustomControls.GridEX With {.Name = "grdOrders", .Location = New Point(12, 340), .Size = New Size(486, 180)}
        Private mccColour As New CustomControls.MultiColumnCombo With {.Name = "mccColour", .Location = New Point(12, 530), .Width = 100, .Mandatory = True}
        ''' <summary>
        ''' This box is read-only. In Load it is registered with mccColour.AddRefControl under the
        ''' Desc_ field, and txtItem and txtCustomer are paired the same way with tbcItem and
        ''' tcbCustomer.
        ''' </summary>
        Private txtColour As New CustomControls.Textbox With {.Name = "txtColour", .Location = New Point(120, 530), .Width = 80, .ReadOnly = True}
        ''' <summary>
        ''' Besides SearchType, Load gives this control a frmSearch over the ItemSearchOne procedure
        ''' as its SearchForm. That form lists every row the procedure returns and hands back the
        ''' row chosen with OK or a double-click.
        ''' </summary>
        Private tbcItem As New CustomControls.TextboxCombo With {.Name = "tbcItem", .Location = New Point(210, 530), .SearchType = Library.EnumSearchType.ItemSearch}
        Private txtItem As New CustomControls.Textbox With {.Name = "txtItem", .Location = New Point(210, 560), .Width = 120, .ReadOnly = True}
        ''' <summary>
        ''' This control gets its search form, its query and its key parameter only in Load, through
        ''' LoadControl.
        ''' </summary>
        Private tcbCustomer As New CustomControls.TCombo With {.Name = "tcbCustomer", .Location = New Point(360, 530)}
        Private txtCustomer As New CustomControls.Textbox With {.Name = "txtCustomer", .Location = New Point(360, 560), .Width = 120, .ReadOnly = True}
        ' Its list is the Colours table of the SQL Server stand-in's sample database (see README).
        Private ccbColour As New CustomControls.CustomComboBox With {.Name = "ccbColour", .Location = New Point(12, 595), .ListBoxDataSource = "Sample", .ListBoxTable = "Colours"}

        ''' <summary>
        ''' The layout is built in code in three steps: children go into their containers first,
        ''' then the top-level controls go onto the form, then the button bar gets its groups and
        ''' items.
        ''' </summary>
        Public Sub New()
            Me.Name = "frmExample"
            Me.ClientSize = New Size(510, 700)
            gpbType.Controls.AddRange(New Control() {rdbRetail, rdbTrade})
            ' Both tab pages must exist before TabPages(0) and TabPages(1) are indexed below, or
            ' those lines would fail.
            tabMain.TabPages.Add(New CustomControls.TabPage())
            tabMain.TabPages.Add(New CustomControls.TabPage())
            tabMain.TabPages(0).Controls.Add(lstColour)
            tabMain.TabPages(1).Controls.Add(tvwMenu)
            ' rdbRetail, rdbTrade, lstColour and tvwMenu are left out here because they already
            ' belong to gpbType and the tab pages, and a control has only one parent.
            Me.Controls.AddRange(New Control() {lblCode, txtCode, chkActive, gpbType, tabMain, btnSave, numQty, mskCust, meaLocation, calDue, bbrMain, grdOrders, mccColour, txtColour, tbcItem, txtItem, tcbCustomer, txtCustomer, ccbColour})
            bbrMain.Groups.Add("Sales").Items.Add("Order")
            ' Groups(0) is Sales, the first group added on the line above, so Invoice follows
            ' Order in it. The same chaining on the next line then puts Count under a second
            ' group, Stock.
            bbrMain.Groups(0).Items.Add("Invoice")
            bbrMain.Groups.Add("Stock").Items.Add("Count")
        End Sub

        ''' <summary>
        ''' Each combo gets its data or its search form before AddRefControl ties a read-only box to
        ''' it. The handlers that call UpdateRefControl are attached only after those links exist.
        ''' </summary>
        Private Sub frmExample_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            grdOrders.FilterOn = True
            grdOrders.Load(Library.App.GetDataSet(Library.SP04.Getsqlcommand("OrderList")))

            mccColour.LoadComboData(Library.App.GetDataSet(Library.SP04.Getsqlcommand("ColourList")), "CODE", "CODE")
            mccColour.AddRefControl(txtColour, "Desc_", True)
            tbcItem.SearchForm = New frmSearch("ItemSearchOne")
            tbcItem.AddRefControl(txtItem, "Desc")
            ' This refreshes txtItem each time a value is chosen, so the description follows the
            ' chosen item.
            AddHandler tbcItem.SelectedValue, Sub(s, ev) tbcItem.UpdateRefControl()
            ' frmSearch builds its own command from the procedure name through Getsqlcommand,
            ' while the combo gets this command with @Code set to an empty string. The parameter's
            ' name goes to LoadControl as its last argument.
            Dim loCustomer As New SqlClient.SqlCommand("CustomerGet") With {.CommandType = CommandType.StoredProcedure}
            loCustomer.Parameters.AddWithValue("@Code", "")
            tcbCustomer.LoadControl(New frmSearch("CustomerGet"), Library.EnumComboType.ecmDefault, "Name_", "Code", loCustomer, "@Code")
            ' The field name carries the session language set in Main. With language 2 it is
            ' Name_2; with the default of 1 it is Name_1.
            tcbCustomer.AddRefControl(txtCustomer, "Name_" & Library.Login.LangSeqNum)
            ' Validated fires as the focus leaves the combo, so txtCustomer is brought up to date
            ' then rather than on each keystroke.
            AddHandler tcbCustomer.Validated, Sub(s, ev) tcbCustomer.UpdateRefControl()
            meaLocation.SetText("")
            calDue.SetValue(Date.Today)

            ' This list needs no database call; its data is a small in-memory DataSet. Rows.Add
            ' fills the columns in order, so ("R", "Red") gives Code R and Name Red. The list is
            ' then given Name and Code as its other two arguments.
            Dim loColours As New DataSet()
            loColours.Tables.Add("Colour").Columns.Add("Code")
            loColours.Tables(0).Columns.Add("Name")
            loColours.Tables(0).Rows.Add("R", "Red")
            loColours.Tables(0).Rows.Add("G", "Green")
            lstColour.LoadData(loColours, "Name", "Code")

            ' GrantAccessRight runs on the whole collection before any TreeNode is copied into
            ' tvwMenu.
            Dim loMenu As New CustomControls.cNode()
            loMenu.Add(New CustomControls.oNode("M01", "Orders", "1", True, "O", "frmOrder", "", True))
            loMenu.Add(New CustomControls.oNode("M02", "Reports", "2", True, "R", "frmReport", "", True))
            loMenu.GrantAccessRight()
            ' Each node's TreeNode is added at the top level of tvwMenu.
            For Each loNode As CustomControls.oNode In loMenu
                tvwMenu.Nodes.Add(loNode.TreeNode)
            Next
        End Sub

    End Class
End Namespace
