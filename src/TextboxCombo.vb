' A lookup box for a user control: the user types or picks a code, the code is checked against the
' database, and the matching record fills other registered controls. The search type decides which
' SqlCommand ffnGetValidateSP builds from the typed code and, for some types, the warehouse,
' customer, purchase-owner or hidden code. ffnValidate runs that command and keeps the first row
' in moDRV, which UpdateRefControl then copies into the controls registered with AddRefControl.
' The lookup runs when the user leaves the box; F7 or the search button opens the search form
' instead. SearchType must be set before AddRefControl, because setting it drops every registered
' control.
Imports Janus.Windows.GridEX
Imports Library
Imports Library.Login
Imports Library.App
Imports Library.ErrorHandler
Imports Library.SP
Imports Library.SP_Tmp02
Imports Library.SP_Tmp03
Imports Library.SP04
Namespace CustomControls
''' <summary>
''' Results move in one direction: a match found by typing or by the popup is pushed into the
''' registered controls and, where those controls are data-bound, straight into their bound rows.
''' The control then raises SelectedValue so the host form can react.
''' </summary>
Public Class TextboxCombo

#Region " Events "
    ''' <summary>
    ''' Re-raised from txtCode.TextChanged with txtCode as sender, so handlers see every keystroke
    ''' and not only confirmed codes.
    ''' </summary>
    Public Event TextChanged (ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised by txtCode_Validating after a lookup, whether or not it matched, and by the popup
    ''' search after a pick. Handlers can read Value or GetRow to see the result.
    ''' </summary>
    Public Event SelectedValue (ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region " Private/Public Member "
    Private mbReadOnly As Boolean = False
    Private msKeyValue As String = ""
    Private mbMandatory As Boolean = False
    ''' <summary>
    ''' Registered target controls. The array always keeps one unused slot at its end, so n
    ''' registered controls sit at indexes 0 to n-1 and every loop runs to GetUpperBound(0) - 1.
    ''' </summary>
    Private moRefControl() As RefControl

    ''' <summary>
    ''' Late-bound search dialog. ShowDialog, SelectedRow, IsSelected, SelectedKey and
    ''' PurchaseOwnerCode are resolved at run time, so a form that lacks the member a search type
    ''' uses fails only when the popup opens.
    ''' </summary>
    Private moSearchForm As Object = Nothing
    ''' <summary>
    ''' Nothing gives the enum's zero value, which the code treats as "no search type set".
    ''' </summary>
    Private miSearchType As EnumSearchType = Nothing
    ''' <summary>
    ''' First row of the last lookup, or Nothing when that lookup found no row. Each ffnValidate
    ''' call overwrites it.
    ''' </summary>
    Private moDRV As DataRowView
    ''' <summary>
    ''' Text of txtCode when it got focus. Validating skips the lookup while the text still equals
    ''' it.
    ''' </summary>
    Private msTextImage As String
    Private msWarehouseCode As String
    Private msCustCode As String
    Private mbHasError As Boolean
    Private miComboType As EnumComboType = Nothing
    ''' <summary>
    ''' Starts as the CompanyCode value at construction and is passed to the profile, invoice and
    ''' item-return lookups.
    ''' </summary>
    Private msPurchaseOwnerCode As String = CompanyCode
    Public msHideCode As String
    Private mbTextCodeEnable As Boolean = True

    ''' <summary>
    ''' The setter only recolours txtCode. txtCode.Mandatory itself is copied once in
    ''' TextboxCombo_Load. Mandatory also makes fsuValidate require a successful lookup.
    ''' </summary>
    Public Property Mandatory() As Boolean
        Get
            Mandatory = mbMandatory
        End Get
        Set(ByVal Value As Boolean)
            mbMandatory = Value
            Call fsuSetBackColor()
        End Set
    End Property

    ''' <summary>
    ''' Locks the code box and the search button together, removes the control from the tab order
    ''' and recolours it. Read-only also makes Validating and fsuValidate skip the lookup.
    ''' </summary>
    Public Property Read_Only() As Boolean
        Get
            Read_Only = mbReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mbReadOnly = Value
            btnSch.Enabled = Not Value
            txtCode.ReadOnly = Value
            Call fsuSetBackColor()
            MyBase.TabStop = Not Value
        End Set
    End Property

    ''' <summary>
    ''' Value is the raw text of txtCode. Setting it neither runs the lookup nor fills the
    ''' registered controls; only Validating, the popup or UpdateRefControl do that.
    ''' </summary>
    Public Property Value() As String
        Get
            Return txtCode.Text
        End Get
        Set(ByVal Value As String)
            txtCode.Text = Value
        End Set
    End Property

    Public Property SearchForm() As Object
        Get
            SearchForm = moSearchForm
        End Get
        Set(ByVal Value As Object)
            moSearchForm = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting a search type discards all registered controls (moRefControl becomes Nothing), so
    ''' call AddRefControl only after this.
    ''' </summary>
    Public Property SearchType() As EnumSearchType
        Get
            SearchType = miSearchType
        End Get
        Set(ByVal Value As EnumSearchType)
            miSearchType = Value
            moRefControl = Nothing
        End Set
    End Property

    Public Property WarehouseCode() As String
        Get
            WarehouseCode = msWarehouseCode
        End Get
        Set(ByVal Value As String)
            msWarehouseCode = Value
        End Set
    End Property
    Public Property CustCode() As String
        Get
            CustCode = msCustCode
        End Get
        Set(ByVal Value As String)
            msCustCode = Value
        End Set
    End Property

    ''' <summary>
    ''' At run time each read calls fsuValidate, which for a mandatory control queries the database
    ''' and sets or clears the error on txtCode. At design time the getter returns Nothing, which is
    ''' False. Writes are ignored.
    ''' </summary>
    Public Property HasError() As Boolean
        Get
            If RuntimeFlag = True Then
                Call fsuValidate()
                HasError = mbHasError
            Else
                HasError = Nothing
            End If
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The SuppProfileSearch1, DeliveryCompany and Basic lookups read this hidden code instead of,
    ''' or alongside, the visible text.
    ''' </summary>
    Public Property HideCode() As String
        Get
            Return txtHideCode.Text
        End Get
        Set(ByVal Value As String)
            txtHideCode.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes CharacterCasing as its integer value: 0 is Normal, 1 is Upper and 2 is Lower.
    ''' </summary>
    Public Property txtCodeCasing() As Integer
        Get
            Return CType(txtCode.CharacterCasing, Integer)
        End Get
        Set(ByVal Value As Integer)
            txtCode.CharacterCasing = CType(Value, CharacterCasing)
        End Set
    End Property

    ''' <summary>
    ''' Copied into txtCode.Enabled only when the control loads. A later change is stored but not
    ''' applied.
    ''' </summary>
    Public Property TextCodeEnable() As Boolean
        Get
            TextCodeEnable = mbTextCodeEnable
        End Get
        Set(ByVal Value As Boolean)
            mbTextCodeEnable = Value
        End Set
    End Property

    ''' <summary>
    ''' Form type passed to MainReference.LoadComboForm when F2 is pressed. Leaving it as Nothing
    ''' turns F2 off.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property ComboType() As EnumComboType
        Get
            ComboType = miComboType
        End Get
        Set(ByVal Value As EnumComboType)
            miComboType = Value
        End Set
    End Property
    ''' <summary>
    ''' Each read re-runs the lookup on the current text, so it returns a fresh first row, or
    ''' Nothing when no row matches.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    ReadOnly Property GetRow() As DataRowView
        Get
            Call ffnValidate()
            Return moDRV
        End Get
    End Property

    ''' <summary>
    ''' Nothing is stored as an empty string, so the lookups always receive a string.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Property PurchaseOwnerCode() As String
        Get
            Return msPurchaseOwnerCode
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then
                msPurchaseOwnerCode = ""
            Else
                msPurchaseOwnerCode = Value
            End If
        End Set
    End Property

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Load "
    ''' <summary>
    ''' Pushes the Mandatory and TextCodeEnable settings into txtCode once the control has loaded.
    ''' </summary>
    Private Sub TextboxCombo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            txtCode.Mandatory = mbMandatory
            txtCode.Enabled = mbTextCodeEnable

        Catch ex As Exception
            ShowErrorBox(ex, False)
        End Try

    End Sub

#End Region

#Region " Button "
    ''' <summary>
    ''' The button opens the same popup as F7.
    ''' </summary>
    Private Sub btnSch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSch.Click
        Try
            Call fsuPopupSearch(sender, e)

        Catch ex As Exception
            ShowErrorBox(ex, False)
        End Try
    End Sub
#End Region

#Region " Keyboard "
    ''' <summary>
    ''' F7 opens the popup search. F2 asks MainReference to open the form for ComboType, but only
    ''' when MainReference exists and ComboType is set.
    ''' </summary>
    Private Sub txtCode_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCode.KeyUp
        Try
            Select Case e.KeyCode
                Case Keys.F7 ' Popup Search
                    Call fsuPopupSearch(sender, e)
                    e.Handled = True
                Case Keys.F2
                    ' Nothing here is the zero value of EnumComboType, which the code reads as "no
                    ' form to open".
                    If Not IsNothing(MainReference) AndAlso miComboType <> Nothing Then
                        MainReference.LoadComboForm(miComboType)
                    End If
                    e.Handled = True
            End Select

        Catch ex As Exception
            ShowErrorBox(ex, False)
        End Try
    End Sub
#End Region

#Region " Data Validation "

    ''' <summary>
    ''' Runs the lookup when the user leaves txtCode with a non-empty code that differs from the
    ''' text it had on focus. A match clears the error and refreshes the registered controls. A miss
    ''' marks txtCode as INVALID and clears those controls. SelectedValue is raised in both cases.
    ''' Because an empty box exits early, clearing the code does not clear the registered controls.
    ''' </summary>
    Private Sub txtCode_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCode.Validating
        Try
            If txtCode.Text = "" Then Exit Sub
            If Read_Only = True Then Exit Sub

            'Prevent double-post if Mandatory = True
            If msTextImage = txtCode.Text Then Exit Sub
            'nothing changed

            If miSearchType = Nothing Then
                ' Reached only when no SearchType is set; nothing is validated.
                MsgBox("SearchType not specified!")
            Else
                ' ffnValidate sets moDRV here. UpdateRefControl then repeats the lookup before
                ' copying fields, so moDRV reflects that second query.
                If ffnValidate() Then
                    txtCode.SetCustomError("")
                    Call UpdateRefControl()

                    RaiseEvent SelectedValue(sender, e)
                Else
                    txtCode.SetCustomError(MsgText.GetText("INVALID", "", ""))
                    ' Clearing also blanks the bound fields, so a miss does not leave the previous
                    ' record's values in the row.
                    Call ClearRefControl()
                    RaiseEvent SelectedValue(sender, e)
                End If
            End If
        Catch ex As Exception
            ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.TextChanged
        Try
            RaiseEvent TextChanged(sender, e)

        Catch ex As Exception
            ShowErrorBox(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Takes a snapshot of the text on focus so Validating can tell whether it changed. For
    ''' example, focusing with "A100" and leaving with "A100" runs no query.
    ''' </summary>
    Private Sub txtCode_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.GotFocus
        Try
            msTextImage = txtCode.Text

        Catch ex As Exception
            ShowErrorBox(ex, False)
        End Try
    End Sub

#End Region

#Region " Binding "
    ''' <summary>
    ''' One target control. It holds the row column the control shows (already suffixed when the
    ''' column is multi-language) and whether the control belongs to the display-only subset.
    ''' </summary>
    Private Class RefControl
        Public Ctrl As Control
        Public BindColumnName As String
        Public IsMultiLang As Boolean
        Public DisplayOnly As Boolean
    End Class

    ''' <summary>
    ''' Appends a target. When abIsMultiLang is set, LangSeqNum is appended to the column name, so
    ''' "Desc" is stored as "Desc" &amp; LangSeqNum. Array growth, for example: the first call turns
    ''' Nothing into one slot, grows it to two slots and fills index 0. The second call grows it to
    ''' three slots and fills index 1. The last slot is left empty each time.
    ''' </summary>
    Public Sub AddRefControl(ByVal aoControl As Control, _
                                ByVal asBindColumnName As String, _
                                Optional ByVal abIsMultiLang As Boolean = False, _
                                Optional ByVal abOnlyDisplay As Boolean = False)

        ' Starting with one empty slot lets the grow-then-fill-second-to-last steps below work the
        ' same way on the first call.
        If moRefControl Is Nothing Then ReDim moRefControl(0)

        ' Grows the array by one. The new last slot stays empty, and the slot at upper bound minus
        ' 1 is filled next.
        ReDim Preserve moRefControl(moRefControl.GetUpperBound(0) + 1)
        moRefControl(moRefControl.GetUpperBound(0) - 1) = New RefControl()
        moRefControl(moRefControl.GetUpperBound(0) - 1).Ctrl = aoControl
        moRefControl(moRefControl.GetUpperBound(0) - 1).IsMultiLang = abIsMultiLang
        moRefControl(moRefControl.GetUpperBound(0) - 1).DisplayOnly = abOnlyDisplay
        If abIsMultiLang Then
            moRefControl(moRefControl.GetUpperBound(0) - 1).BindColumnName = asBindColumnName & LangSeqNum
        Else
            moRefControl(moRefControl.GetUpperBound(0) - 1).BindColumnName = asBindColumnName
        End If

    End Sub

    ''' <summary>
    ''' Empties every registered control and writes the empty value into the field of each control's
    ''' first binding, so the bound record does not keep values from an earlier match. A NumericEdit
    ''' gets DBNull when it keeps nulls in the field and 0 otherwise; a CheckBox is unchecked.
    ''' </summary>
    Public Sub ClearRefControl()
        If moRefControl IsNot Nothing Then
            For i As Integer = 0 To moRefControl.GetUpperBound(0) - 1
                ' Dispatch is by the exact runtime type name. A control whose type name matches
                ' none of the cases is left as it is.
                Dim lsCtrlName As String = moRefControl(i).Ctrl.GetType().Name
                Select Case (lsCtrlName)
                    Case "Textbox"
                        Dim loTxt As Textbox = CType(moRefControl(i).Ctrl, Textbox)
                        loTxt.Text = ""
                        If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                            ' The first binding's DataSource must be a DataRowView for this cast.
                            ' The field named by that binding is set directly, so the row holds
                            ' the new value at once.
                            Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                            loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Text
                        End If
                    Case "MultiColumnCombo"
                        Dim loTxt As MultiColumnCombo = CType(moRefControl(i).Ctrl, MultiColumnCombo)
                        loTxt.Value = ""
                        If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                            Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                            loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Value
                        End If
                    Case "NumericEdit"
                        Dim loTxt As NumericEdit = CType(moRefControl(i).Ctrl, NumericEdit)
                        If loTxt.NullBehavior = NumericEditNullBehavior.KeepInField Then
                            loTxt.Value = DBNull.Value
                        Else
                            loTxt.Value = 0
                        End If
                        If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                            Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                            loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Value
                        End If
                    Case "CheckBox"
                        Dim loTxt As CheckBox = CType(moRefControl(i).Ctrl, CheckBox)
                        loTxt.Checked = False
                        If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                            Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                            loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Checked
                        End If
                    Case "MaskedEdit"
                        Dim loTxt As MaskedEdit = CType(moRefControl(i).Ctrl, MaskedEdit)
                        loTxt.Text = ""
                        If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                            Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                            loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Text
                        End If
                    Case "MaskedEdita"
                        Dim loTxt As MaskedEdita = CType(moRefControl(i).Ctrl, MaskedEdita)
                        loTxt.Text = ""
                        If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                            Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                            loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Text
                        End If
                End Select
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies fields of the looked-up row into the registered controls. It needs both registered
    ''' controls and a SearchType. It re-runs ffnValidate on the current text and clears all targets
    ''' when nothing matches. With abOnlyUpdateDisplay set, only entries added as display-only are
    ''' refreshed, and the others keep their values.
    ''' </summary>
    Public Sub UpdateRefControl(Optional ByVal abOnlyUpdateDisplay As Boolean = False, Optional ByVal abSelectFromDropDown As Boolean = False)
        If moRefControl IsNot Nothing AndAlso miSearchType <> Nothing Then
            Dim blnDisplay As Boolean
            If ffnValidate() Then

                For i As Integer = 0 To moRefControl.GetUpperBound(0) - 1
                    If abOnlyUpdateDisplay Then
                        If moRefControl(i).DisplayOnly Then
                            blnDisplay = True
                        Else
                            blnDisplay = False
                        End If
                    Else
                        blnDisplay = True
                    End If

                    If blnDisplay Then
                        Dim lsCtrlName As String = moRefControl(i).Ctrl.GetType().Name
                        Select Case (lsCtrlName)
                            Case "Textbox"
                                Dim loTxt As Textbox = CType(moRefControl(i).Ctrl, Textbox)
                                ' DBNull becomes an empty string instead of reaching the String
                                ' conversion.
                                If moDRV(moRefControl(i).BindColumnName) Is DBNull.Value Then
                                    loTxt.Text = ""
                                Else
                                    loTxt.Text = CType(moDRV(moRefControl(i).BindColumnName), String)
                                End If
                                If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                    Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                    loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Text
                                End If

                            Case "MultiColumnCombo"
                                Dim loTxt As MultiColumnCombo = CType(moRefControl(i).Ctrl, MultiColumnCombo)
                                If moDRV(moRefControl(i).BindColumnName) Is DBNull.Value Then
                                    loTxt.Value = ""
                                Else
                                    loTxt.Value = moDRV(moRefControl(i).BindColumnName)
                                End If
                                If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                    Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                    loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Value
                                End If

                            Case "NumericEdit"
                                Dim loTxt As NumericEdit = CType(moRefControl(i).Ctrl, NumericEdit)
                                ' A null column gives 0 unless the editor keeps nulls in the
                                ' field, in which case the DBNull itself is assigned.
                                If moDRV(moRefControl(i).BindColumnName) Is DBNull.Value And loTxt.NullBehavior <> Janus.Windows.GridEX.NumericEditNullBehavior.KeepInField Then
                                    loTxt.Value = 0
                                Else
                                    loTxt.Value = moDRV(moRefControl(i).BindColumnName)
                                End If
                                If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                    Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                    loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Value
                                End If

                            Case "CheckBox"
                                Dim loTxt As CheckBox = CType(moRefControl(i).Ctrl, CheckBox)
                                ' AndAlso stops the Boolean conversion from running on DBNull, so
                                ' a null column leaves the box unchecked.
                                loTxt.Checked = Not IsDBNull(moDRV(moRefControl(i).BindColumnName)) AndAlso CType(moDRV(moRefControl(i).BindColumnName), Boolean)
                                If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                    Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                    loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Checked
                                End If

                            Case "MaskedEdit"
                                Dim loTxt As MaskedEdit = CType(moRefControl(i).Ctrl, MaskedEdit)
                                If moDRV(moRefControl(i).BindColumnName) Is DBNull.Value Then
                                    loTxt.Text = ""
                                Else
                                    loTxt.Text = CType(moDRV(moRefControl(i).BindColumnName), String)
                                End If
                                If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                    Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                    loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Text
                                End If

                            Case "MaskedEdita"
                                Dim loTxt As MaskedEdita = CType(moRefControl(i).Ctrl, MaskedEdita)
                                If moDRV(moRefControl(i).BindColumnName) Is DBNull.Value Then
                                    loTxt.Text = ""
                                Else
                                    loTxt.Text = CType(moDRV(moRefControl(i).BindColumnName), String)
                                End If
                                If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                    Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                    loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Text
                                End If

                        End Select
                    End If
                Next

            Else  'Else (Validation)
                Call ClearRefControl()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Performs the same copy as the other overload, but takes values from the cells of a grid row
    ''' picked in the popup, so no database query is made here. Each stored BindColumnName must
    ''' exist as a column in that grid.
    ''' </summary>
    Public Sub UpdateRefControl(ByVal aoSelectedRow As GridEXRow, Optional ByVal abOnlyUpdateDisplay As Boolean = False, Optional ByVal abSelectFromDropDown As Boolean = False)
        If moRefControl IsNot Nothing Then
            Dim blnDisplay As Boolean

            For i As Integer = 0 To moRefControl.GetUpperBound(0) - 1
                If abOnlyUpdateDisplay Then
                    If moRefControl(i).DisplayOnly Then
                        blnDisplay = True
                    Else
                        blnDisplay = False
                    End If
                Else
                    blnDisplay = True
                End If

                If blnDisplay Then
                    Dim lsCtrlName As String = moRefControl(i).Ctrl.GetType().Name
                    Select Case (lsCtrlName)
                        Case "Textbox"
                            Dim loTxt As Textbox = CType(moRefControl(i).Ctrl, Textbox)
                            If aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value Is DBNull.Value Then
                                loTxt.Text = ""
                            Else
                                loTxt.Text = CType(aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value, String)
                            End If
                            If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Text
                            End If

                        Case "MultiColumnCombo"
                            Dim loTxt As MultiColumnCombo = CType(moRefControl(i).Ctrl, MultiColumnCombo)
                            If aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value Is DBNull.Value Then
                                loTxt.Value = ""
                            Else
                                loTxt.Value = aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value
                            End If
                            If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Value
                            End If

                        Case "NumericEdit"
                            Dim loTxt As NumericEdit = CType(moRefControl(i).Ctrl, NumericEdit)
                            If aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value Is DBNull.Value And loTxt.NullBehavior <> Janus.Windows.GridEX.NumericEditNullBehavior.KeepInField Then
                                loTxt.Value = 0
                            Else
                                loTxt.Value = aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value
                            End If
                            If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Value
                            End If

                        Case "CheckBox"
                            Dim loTxt As CheckBox = CType(moRefControl(i).Ctrl, CheckBox)
                            loTxt.Checked = Not IsDBNull(aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value) AndAlso CType(aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value, Boolean)
                            If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Checked
                            End If

                        Case "MaskedEdit"
                            Dim loTxt As MaskedEdit = CType(moRefControl(i).Ctrl, MaskedEdit)
                            If aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value Is DBNull.Value Then
                                loTxt.Text = ""
                            Else
                                loTxt.Text = CType(aoSelectedRow.Cells(moRefControl(i).BindColumnName).Value, String)
                            End If
                            If loTxt.DataBindings.Count > 0 Then  'Bind only if .DataField <> ""
                                Dim loDRV As System.Data.DataRowView = CType(loTxt.DataBindings(0).DataSource, System.Data.DataRowView)
                                loDRV(loTxt.DataBindings(0).BindingMemberInfo.BindingField) = loTxt.Text
                            End If
                    End Select
                End If
            Next
        End If
    End Sub
#End Region

#Region " SetDefault "
    ''' <summary>
    ''' Resets to a fresh state: no lookup row, no search form, no search type, and an empty
    ''' one-slot target array, so AddRefControl can be called again at once. The current text and
    ''' hidden code are kept.
    ''' </summary>
    Public Sub ClearData()
        moDRV = Nothing
        moSearchForm = Nothing
        miSearchType = Nothing
        ReDim moRefControl(0)
    End Sub
    ''' <summary>
    ''' Sets the code without running a lookup. The raw value, DBNull included, is then written into
    ''' the field of this control's first binding, whose DataSource must be a DataRowView. The bound
    ''' row therefore receives DBNull while the box shows empty text.
    ''' </summary>
    Public Sub SetText(ByVal aText As Object)

        If (IsDBNull(aText)) Then
            txtCode.Text = Nothing
        Else
            txtCode.Text = aText
        End If
        If Me.DataBindings.Count > 0 Then
           CType(Me.DataBindings(0).DataSource, DataRowView).Item(Me.DataBindings(0).BindingMemberInfo.BindingField) = aText
        End If

    End Sub
#End Region

#Region " Validation "
    ''' <summary>
    ''' Decides HasError in priority order. An error that txtCode already reports wins. A read-only
    ''' control never has an error. A mandatory control has an error when the lookup finds no row,
    ''' and txtCode is then marked INVALID. Any other control is cleared, so a non-mandatory control
    ''' never queries here.
    ''' </summary>
    Private Sub fsuValidate()
        If txtCode.HasError = True Then
            mbHasError = True
        ElseIf Read_Only = True Then
            txtCode.SetCustomError("")
            mbHasError = False
        ElseIf Mandatory = True Then
            If ffnValidate() Then
                txtCode.SetCustomError("")
                mbHasError = False
            Else
                txtCode.SetCustomError(MsgText.GetText("INVALID", "", ""))
                mbHasError = True
            End If
        Else
            txtCode.SetCustomError("")
            mbHasError = False
        End If
    End Sub

    ''' <summary>
    ''' Runs the command for the current search type and keeps the first row of the first table as
    ''' moDRV. Returns True when at least one row comes back; if there are several, only the first
    ''' is used.
    ''' </summary>
    Private Function ffnValidate() As Boolean
        Dim loDs As CustDataSet = GetDataSet(ffnGetValidateSP(miSearchType))
        If loDs.Tables(0).Rows.Count > 0 Then
            moDRV = loDs.Tables(0).DefaultView().Item(0)
            Return True
        Else
            moDRV = Nothing
            Return False
        End If
    End Function
#End Region

#Region " Utility "
    ''' <summary>
    ''' The read-only colour takes precedence over the mandatory colour, so a control that is both
    ''' read-only and mandatory shows the read-only colour.
    ''' </summary>
    Private Sub fsuSetBackColor()
        If mbReadOnly = True Then
            txtCode.BackColor = GobalConst.kgoFieldColorReadOnly
        ElseIf mbMandatory = True Then
            txtCode.BackColor = GobalConst.kgoFieldColorMandatory
        Else
            txtCode.BackColor = GobalConst.kgoFieldColorNormal
        End If
    End Sub


    ''' <summary>
    ''' Maps the search type to a command built from the current text and, for some types, the
    ''' warehouse, customer, purchase-owner or hidden code. Argument order differs between types:
    ''' the item-return types pass the purchase-owner code first, and CustItemSearch7 passes the
    ''' customer code first.
    ''' </summary>
    Private Function ffnGetValidateSP(ByVal aiSearchType As EnumSearchType) As SqlClient.SqlCommand
        Select Case aiSearchType
            Case EnumSearchType.PaperSearch
                Return PaperSearchOne(txtCode.Text)
            Case EnumSearchType.PaperSearch0
                Return PaperSearchOne4UnplanIssue(txtCode.Text)
            Case EnumSearchType.PaperSearch1
                Return PaperSearchOne4Adjustment(txtCode.Text)
            Case EnumSearchType.PaperSearch2
                Return PaperSearchOne4Movement(txtCode.Text)
            Case EnumSearchType.PaperSearch3
                Return PaperSearchOne4ChangeType(txtCode.Text)
            Case EnumSearchType.PaperSearch4
                Return PaperSearchOne4Split(txtCode.Text)
            Case EnumSearchType.PaperSearch5
                Return PaperSearchOne4Reserve(txtCode.Text)
            Case EnumSearchType.PaperSearch6
                Return PaperSearchOne4MIDet_Popup2(txtCode.Text, msWarehouseCode)
            Case EnumSearchType.PaperSearch7
                Return PaperSearchOne4CPM(txtCode.Text)
            Case EnumSearchType.PaperSearch8
                Return PaperSearchOne4CPD(txtCode.Text)
            Case EnumSearchType.ItemSearch
                Return ItemSearchOne(txtCode.Text)
            Case EnumSearchType.ItemSearch0
                Return ItemSearchOne4UnplanIssue(txtCode.Text)
            Case EnumSearchType.ItemSearch1
                Return ItemSearchOne4Adjustment(txtCode.Text)
            Case EnumSearchType.ItemSearch2
                Return ItemSearchOne4Movement(txtCode.Text)
            Case EnumSearchType.ItemSearch3
                Return ItemSearchOne4ChangeType(txtCode.Text)
            Case EnumSearchType.ItemSearch4
                Return ItemSearchOne4Split(txtCode.Text)
            Case EnumSearchType.CustItemSearch
                Return CustItemSearchOne(txtCode.Text)
            Case EnumSearchType.CustItemSearch0
                Return CustItemSearchOne4UnplanIssue(txtCode.Text)
            Case EnumSearchType.CustItemSearch1
                Return CustItemSearchOne4Adjustment(txtCode.Text)
            Case EnumSearchType.CustItemSearch2
                Return CustItemSearchOne4Movement(txtCode.Text)
            Case EnumSearchType.CustItemSearch3
                Return CustItemSearchOne4ChangeType(txtCode.Text)
            Case EnumSearchType.CustItemSearch4
                Return CustItemSearchOne4Split(txtCode.Text)
            Case EnumSearchType.CustItemSearch5
                Return CustItemSearchOne4Reserve(txtCode.Text)
            Case EnumSearchType.CustProfileSearch
                Return CustProfileSearchOne(txtCode.Text, msPurchaseOwnerCode)
            Case EnumSearchType.SuppProfileSearch
                Return SuppProfileSearchOne(txtCode.Text, msPurchaseOwnerCode)
            Case EnumSearchType.ItemSearchMID3
                Return ItemSearchOne4MID3(txtCode.Text, msWarehouseCode)

            Case EnumSearchType.PaperSearch9
                Return PaperSearchOne4ItemReturn(msPurchaseOwnerCode, txtCode.Text)
            Case EnumSearchType.ItemSearch5
                Return ItemSearchOne4ItemReturn(msPurchaseOwnerCode, txtCode.Text)
            Case EnumSearchType.CustItemSearch6
                Return CustItemSearchOne4ItemReturn(msPurchaseOwnerCode, txtCode.Text)

            Case EnumSearchType.PaperSearch10
                Return PaperSearchOne4PMDet(txtCode.Text)
            Case EnumSearchType.ItemSearch6
                Return ItemSearchOne4PMDet(txtCode.Text)
            Case EnumSearchType.CustItemSearch7
                Return CustItemSearchOne4PMDet(msCustCode, txtCode.Text)
            Case EnumSearchType.CustItemSearch8
                Return CustItemSearchOne4CPM(txtCode.Text)
            Case EnumSearchType.CustItemSearch9
                Return CustItemSearchOne4CPD(txtCode.Text)


            Case EnumSearchType.PaperSearch11
                Return PaperSearchOne4ShipOut(txtCode.Text)
            Case EnumSearchType.ItemSearch7
                Return ItemSearchOne4ShipOut(txtCode.Text)
            Case EnumSearchType.CustItemSearch10
                Return CustItemSearchOne4ShipOut(txtCode.Text)
            Case EnumSearchType.MaterialSearch
                Return MaterialSearchOne4Reserve(txtCode.Text)
            Case EnumSearchType.SuppProfileSearch1
                ' This type looks up by the hidden code only and ignores the visible text.
                Return GETSuppByFGV(txtHideCode.Text)
            Case EnumSearchType.SISearch
                Return SISearchOne(txtCode.Text)
            Case EnumSearchType.GetPrintNameByPrintNum
                Return GetPrintNameByPrintNum(txtCode.Text)
            Case EnumSearchType.PackingListFileGetOne
                Return PackingListFileGetOne(txtCode.Text)
            Case EnumSearchType.GetSuppProfileNameByCode
                Return GetSuppProfileNameByCode(txtCode.Text)
            Case EnumSearchType.SuppProfileGetOne
                Return SuppProfileGetOne(txtCode.Text)
            Case EnumSearchType.DeliveryCompany
                ' This type overwrites the visible text with the hidden code before querying, so
                ' any validation replaces what the user typed.
                txtCode.Text = txtHideCode.Text
                Return GETDeliveryCompany(txtHideCode.Text)
            Case EnumSearchType.Basic
                ' Uses the hidden code together with the visible text.
                Return GetBasicByCompany(txtHideCode.Text, txtCode.Text)
            Case EnumSearchType.CustBack
                Return CustProfileSearchOne4Invoice(txtCode.Text, msPurchaseOwnerCode)
            Case EnumSearchType.CustBack2
                Return GetCustBackbyCode(txtCode.Text)
            Case Else
                Return Nothing  'Never happen
        End Select
    End Function

    ''' <summary>
    ''' The popup has two paths. The paper, item, customer-item and material types check the dialog
    ''' result, take column 0 of SelectedRow as the code and raise SelectedValue, without filling
    ''' the registered controls or refreshing moDRV. All other types use IsSelected and SelectedKey,
    ''' fill the registered controls from SelectedRow, and then refresh moDRV.
    ''' </summary>
    Private Sub fsuPopupSearch(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case miSearchType
            Case EnumSearchType.PaperSearch, _
                EnumSearchType.PaperSearch0, _
                EnumSearchType.PaperSearch1, _
                EnumSearchType.PaperSearch2, _
                EnumSearchType.PaperSearch3, _
                EnumSearchType.PaperSearch4, _
                EnumSearchType.PaperSearch5, _
                EnumSearchType.PaperSearch6, _
                EnumSearchType.PaperSearch9, _
                EnumSearchType.PaperSearch10, _
                EnumSearchType.PaperSearch7, _
                EnumSearchType.PaperSearch8, _
                EnumSearchType.PaperSearch11, _
                EnumSearchType.MaterialSearch, _
                EnumSearchType.ItemSearch, _
                EnumSearchType.ItemSearch0, _
                EnumSearchType.ItemSearch1, _
                EnumSearchType.ItemSearch2, _
                EnumSearchType.ItemSearch3, _
                EnumSearchType.ItemSearch4, _
                EnumSearchType.ItemSearchMID3, _
                EnumSearchType.ItemSearch5, _
                EnumSearchType.ItemSearch6, _
                EnumSearchType.ItemSearch7, _
                EnumSearchType.CustItemSearch, _
                EnumSearchType.CustItemSearch0, _
                EnumSearchType.CustItemSearch1, _
                EnumSearchType.CustItemSearch2, _
                EnumSearchType.CustItemSearch3, _
                EnumSearchType.CustItemSearch4, _
                EnumSearchType.CustItemSearch5, _
                EnumSearchType.CustItemSearch6, _
                EnumSearchType.CustItemSearch7, _
                EnumSearchType.CustItemSearch8, _
                EnumSearchType.CustItemSearch9, _
                EnumSearchType.CustItemSearch10
                ' AndAlso keeps ShowDialog from being called when there is no form. In that case
                ' this path does nothing and shows no message.
                If Not IsNothing(moSearchForm) AndAlso _
                    moSearchForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    If Not IsNothing(moSearchForm.SelectedRow) Then
                        ' Column 0 of the picked row is taken as the key.
                        msKeyValue = moSearchForm.SelectedRow(0)
                        txtCode.Text = msKeyValue
                        txtCode.SetCustomError("")

                        RaiseEvent SelectedValue(sender, e)
                    End If
                End If

            Case Else
                If miSearchType = Nothing OrElse _
                    IsNothing(moSearchForm) Then
                    MsgBox("SearchForm or SearchType not specified!")
                Else
                    ' Only the supplier-profile search passes the purchase-owner code to the form
                    ' before showing it.
                    If miSearchType = EnumSearchType.SuppProfileSearch Then
                        moSearchForm.PurchaseOwnerCode = msPurchaseOwnerCode
                    End If
                    ' The dialog result is not checked on this path; IsSelected alone decides
                    ' whether a pick happened.
                    moSearchForm.ShowDialog()
                    If (moSearchForm.IsSelected) Then
                        msKeyValue = moSearchForm.SelectedKey
                        txtCode.Text = msKeyValue
                        txtCode.SetCustomError("")

                        'Load Data and Bind into Reference Control
                        Call UpdateRefControl(moSearchForm.SelectedRow)

                        ' Refreshes moDRV for GetRow callers. The registered controls were already
                        ' filled from the grid row just above.
                        Call ffnValidate()
                        RaiseEvent SelectedValue(sender, e)
                    End If
                End If
        End Select
    End Sub

#End Region

End Class
End Namespace
