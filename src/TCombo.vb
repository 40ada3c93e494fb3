' Implements a code-entry control made of a text box and a search button; the button opens a
' caller-supplied modal search form, and a caller-supplied SqlCommand checks the typed code
' against the database. LoadControl must run first: it stores the search form, the display and
' value column names, the command and its parameter name, then attaches the inner event handlers.
' On validation, fsuValidate runs the command with the typed code and keeps the first returned row
' in mSelectedRow, showing its display column as a tooltip; otherwise it flags an error through
' the error provider. UpdateRefControl then copies columns of that row into registered companion
' controls and their bound rows, while any text edit discards the row.
Option Explicit On

Imports Library
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Janus.Windows.GridEX
Imports System.Data
Imports System.Data.SqlClient

Namespace CustomControls
Public Class TCombo

	Public Sub New()
		MyBase.New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call

	End Sub

#Region " Nested class "

    ''' <summary>
    ''' Pairs a companion control with the column of the selected row whose value UpdateRefControl
    ''' copies into it.
    ''' </summary>
    Private Class RefControl
        Public Ctrl As Control
        Public BindColumnName As String
    End Class
#End Region

#Region " Event declarations "

    ''' <summary>
    ''' These hide the base events and are raised from the inner text box handlers, so subscribers
    ''' receive the text box, not this control, as sender.
    ''' </summary>
    Public Shadows Event Validated As EventHandler
    Public Shadows Event TextChanged As EventHandler
#End Region

#Region " Private variables "
    Private mbMandatory As Boolean = False
    Private mbReadOnly As Boolean = False
    ''' <summary>
    ''' Held as Object and called late-bound, so any form exposing ShowDialog and SelectedRow works
    ''' here; LoadControl disposes it by casting to Form when it is replaced.
    ''' </summary>
    Private mSearchForm As Object = Nothing
    ''' <summary>
    ''' Row found by the last successful lookup; every text change clears it, so it is current only
    ''' after validation with unchanged text.
    ''' </summary>
    Private mSelectedRow As DataRowView = Nothing
    Private mDisplayMember As String = ""
    Private mValueMember As String = ""
    Private miComboType As EnumComboType = EnumComboType.ecmDefault
    ''' <summary>
    ''' AddRefControl grows this so the last slot always stays empty, and loops over it stop one
    ''' before the upper bound.
    ''' </summary>
    Private moRefControl() As RefControl
    ''' <summary>
    ''' Once passed to LoadControl the command belongs to this control, which disposes the previous
    ''' one on the next LoadControl call.
    ''' </summary>
    Private mSQLCommand As SqlCommand = Nothing
    ''' <summary>
    ''' Name of the parameter of mSQLCommand that receives the typed code during validation.
    ''' </summary>
    Private mSearchMember As String = ""
    Private mbHasError As Boolean = False
#End Region

#Region " Properties "

    Public Property Mandatory() As Boolean
        Get
            Return mbMandatory
        End Get
        Set(ByVal Value As Boolean)
            mbMandatory = Value
            ' Read-only takes precedence over mandatory when choosing the back color, so both
            ' setters recompute it.
            fsuSetBackColor()
        End Set
    End Property

    Public Shadows Property [ReadOnly]() As Boolean
        Get
            Return mbReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mbReadOnly = Value
            ' Disabling the button and locking the text box together close both ways of changing
            ' the code.
            btnSearch.Enabled = Not Value
            txtCode.ReadOnly = Value
            fsuSetBackColor()
        End Set
    End Property

    <Browsable(False)> _
    Public Overrides Property Text() As String
        Get
            ' Maps straight to the inner text box; assigning it fires the TextChanged handler,
            ' which drops mSelectedRow, unless SetText has detached the handlers first.
            Return txtCode.Text
        End Get
        Set(ByVal Value As String)
            txtCode.Text = Value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ComboType() As EnumComboType
        Get
            Return miComboType
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SearchForm() As Object
        Get
            Return mSearchForm
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SelectedRow() As Object
        Get
            Return mSelectedRow
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SelectedRow(ByVal aProperty As String) As Object
        Get
            ' Before any row has been found, the indexers return Nothing instead of failing on the
            ' empty field.
            If IsNothing(mSelectedRow) Then Return Nothing
            Return mSelectedRow(aProperty)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SelectedRow(ByVal aIndex As Integer) As Object
        Get
            If IsNothing(mSelectedRow) Then Return Nothing
            Return mSelectedRow(aIndex)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property DisplayMember() As String
        Get
            Return mDisplayMember
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ValueMember() As String
        Get
            Return mValueMember
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property HasError() As Boolean
        Get
            ' Re-validates on every read, which may query the database; when App.RuntimeFlag is
            ' False the getter falls through and returns the Boolean default False.
            If App.RuntimeFlag Then
                fsuValidate()
                Return mbHasError
            End If
        End Get
    End Property
#End Region

#Region " Control events (handlers) methods "
    Private Sub btnSearch_Click_Handler(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Not IsNothing(mSearchForm) Then
                ' ShowDialog and SelectedRow are resolved at run time because mSearchForm is typed
                ' Object.
                If mSearchForm.ShowDialog = DialogResult.OK Then
                    If Not IsNothing(mSearchForm.SelectedRow) Then
                        ' Assigning the code fires the TextChanged handler, which clears the
                        ' tooltip, so the tooltip must be set after it; mSelectedRow stays Nothing
                        ' until the text box is validated.
                        txtCode.Text = mSearchForm.SelectedRow(mValueMember).ToString
                        ttpToolTip.SetToolTip(txtCode, mSearchForm.SelectedRow(mDisplayMember).ToString)
                    End If
                End If
            End If
            ' Focus goes back to the text box so that leaving it later triggers Validating and
            ' Validated, which load the row for the picked code.
            txtCode.Focus()
        Catch oExcep As Exception
            ShowErrorBox(oExcep, False)
        End Try
    End Sub

    Private Sub txtCode_TextChanged_Handler(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Any edit invalidates the previously looked-up row and its error, so UpdateRefControl
            ' can't copy stale data.
            mSelectedRow = Nothing
            ttpToolTip.SetToolTip(txtCode, "")
            fsuShowError("")
            RaiseEvent TextChanged(sender, e)
        Catch oExcep As Exception
            ShowErrorBox(oExcep, False)
        End Try
    End Sub

    Private Sub txtCode_Validating_Handler(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' Raises this control's Validating event with the text box's arguments, so a
            ' subscriber that sets e.Cancel keeps focus in the text box.
            Me.OnValidating(e)
        Catch oExcep As Exception
            ShowErrorBox(oExcep, False)
        End Try
    End Sub

    Private Sub txtCode_Validated_Handler(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The lookup runs before Validated is raised, so subscribers can read SelectedRow or
            ' call UpdateRefControl at once.
            fsuValidate()
            RaiseEvent Validated(sender, e)
        Catch oExcep As Exception
            ShowErrorBox(oExcep, False)
        End Try
    End Sub

#End Region

#Region " Public methods "

    Public Sub LoadControl(ByVal aSearchForm As Object, ByVal aComboType As EnumComboType, _
                           ByVal aDisplayMember As String, ByVal aValueMember As String, _
                           ByVal aSQLCommand As SqlCommand, ByVal aSearchMember As String)

        ' Handlers are detached here and reattached at the end, so repeated calls never stack
        ' duplicate subscriptions; removing a handler that isn't attached does nothing.
        fsuRemoveHandler()

        If Not IsNothing(mSearchForm) Then
            ' The previous search form is cast to Form and disposed, so the control owns any form
            ' passed in.
            CType(mSearchForm, Form).Dispose()
            mSearchForm = Nothing
        End If
        mSearchForm = aSearchForm
        miComboType = aComboType
        ' Mid takes the last character; a display column ending in an underscore gets LangSeqNum
        ' appended, so "Desc_" with LangSeqNum 2 becomes "Desc_2", while "Desc" is kept unchanged.
        mDisplayMember = CStr(IIf(Mid(aDisplayMember, Len(aDisplayMember), 1) = "_", _
                                aDisplayMember & LangSeqNum.ToString, aDisplayMember))
        mValueMember = aValueMember

        If Not IsNothing(mSQLCommand) Then
            mSQLCommand.Dispose()
            mSQLCommand = Nothing
        End If
        mSQLCommand = aSQLCommand
        mSearchMember = aSearchMember

        fsuAddHandler()
    End Sub

    Public Sub AddRefControl(ByVal aoControl As Control, ByVal asBindColumnName As String)
        ' First call: ReDim(0) gives one slot, ReDim Preserve raises the upper bound to 1 (two
        ' slots), and the entry goes to index 0; the second call grows the array to three slots
        ' and fills index 1, so the last slot is always empty.
        If moRefControl Is Nothing Then
            ReDim moRefControl(0)
        End If
        ReDim Preserve moRefControl(moRefControl.GetUpperBound(0) + 1)
        moRefControl(moRefControl.GetUpperBound(0) - 1) = New RefControl
        moRefControl(moRefControl.GetUpperBound(0) - 1).Ctrl = aoControl
        moRefControl(moRefControl.GetUpperBound(0) - 1).BindColumnName = asBindColumnName
    End Sub

    Public Sub UpdateRefControl()
        ' Does nothing when no control is registered or validation hasn't found a row yet.
        If Not IsNothing(moRefControl) AndAlso Not IsNothing(mSelectedRow) Then
            Dim liInd As Integer
            Dim loRefCtrl As RefControl

            ' Stops before the upper bound because the final slot is the empty spare left by
            ' AddRefControl.
            For liInd = 0 To moRefControl.GetUpperBound(0) - 1
                loRefCtrl = moRefControl(liInd)
                ' Dispatch compares the exact simple name of the runtime type, so a control whose
                ' type name matches no case is skipped.
                Select Case loRefCtrl.Ctrl.GetType.Name
                    Case "Textbox"
                        Dim loText As Textbox = CType(loRefCtrl.Ctrl, Textbox)
                        ' DBNull is mapped to an empty string because casting DBNull to String
                        ' would throw.
                        If mSelectedRow(loRefCtrl.BindColumnName) Is DBNull.Value Then
                            loText.Text = ""
                        Else
                            loText.Text = CType(mSelectedRow(loRefCtrl.BindColumnName), String)
                        End If
                        ' Setting the control alone doesn't commit the value to its data source,
                        ' so it is also written into the first binding's DataRowView under the
                        ' bound field; that DataSource must be a DataRowView or the cast throws.
                        If loText.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loText.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loText.DataBindings(0).BindingMemberInfo.BindingField) = loText.Text
                        End If
                    Case "MultiColumnCombo"
                        Dim loCombo As MultiColumnCombo = CType(loRefCtrl.Ctrl, MultiColumnCombo)
                        If mSelectedRow(loRefCtrl.BindColumnName) Is DBNull.Value Then
                            loCombo.Value = ""
                        Else
                            loCombo.Value = mSelectedRow(loRefCtrl.BindColumnName)
                        End If
                        If loCombo.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loCombo.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loCombo.DataBindings(0).BindingMemberInfo.BindingField) = loCombo.Value
                        End If
                    Case "NumericEdit"
                        Dim loEdit As NumericEdit = CType(loRefCtrl.Ctrl, NumericEdit)
                        ' DBNull becomes 0 only when the editor doesn't accept nulls; otherwise
                        ' the raw value, DBNull included, is assigned.
                        If mSelectedRow(loRefCtrl.BindColumnName) Is DBNull.Value And Not loEdit.NullBehavior = NumericEditNullBehavior.Null Then
                            loEdit.Value = 0
                        Else
                            loEdit.Value = mSelectedRow(loRefCtrl.BindColumnName)
                        End If
                        If loEdit.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loEdit.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loEdit.DataBindings(0).BindingMemberInfo.BindingField) = loEdit.Value
                        End If
                    Case "CheckBox"
                        Dim loCheck As CheckBox = CType(loRefCtrl.Ctrl, CheckBox)
                        ' AndAlso stops the Boolean cast from running on DBNull, which leaves the
                        ' box unchecked.
                        loCheck.Checked = Not IsDBNull(mSelectedRow(loRefCtrl.BindColumnName)) AndAlso CType(mSelectedRow(loRefCtrl.BindColumnName), Boolean)
                        If loCheck.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loCheck.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loCheck.DataBindings(0).BindingMemberInfo.BindingField) = loCheck.Checked
                        End If
                    Case "MaskedEdit"
                        Dim loEdit As MaskedEdit = CType(loRefCtrl.Ctrl, MaskedEdit)
                        If mSelectedRow(loRefCtrl.BindColumnName) Is DBNull.Value Then
                            loEdit.Text = ""
                        Else
                            loEdit.Text = CType(mSelectedRow(loRefCtrl.BindColumnName), String)
                        End If
                        If loEdit.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loEdit.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loEdit.DataBindings(0).BindingMemberInfo.BindingField) = loEdit.Text
                        End If
                    Case "MaskedEdita"
                        Dim loEdit As MaskedEdita = CType(loRefCtrl.Ctrl, MaskedEdita)
                        If mSelectedRow(loRefCtrl.BindColumnName) Is DBNull.Value Then
                            loEdit.Text = ""
                        Else
                            loEdit.Text = CType(mSelectedRow(loRefCtrl.BindColumnName), String)
                        End If
                        If loEdit.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loEdit.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loEdit.DataBindings(0).BindingMemberInfo.BindingField) = loEdit.Text
                        End If
                    Case "TextboxCombo"
                        Dim loCombo As TextboxCombo = CType(loRefCtrl.Ctrl, TextboxCombo)
                        If mSelectedRow(loRefCtrl.BindColumnName) Is DBNull.Value Then
                            loCombo.Value = ""
                        Else
                            loCombo.Value = CType(mSelectedRow(loRefCtrl.BindColumnName), String)
                        End If
                        If loCombo.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loCombo.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loCombo.DataBindings(0).BindingMemberInfo.BindingField) = loCombo.Value
                        End If
                    Case "TCombo"
                        Dim loCombo As TCombo = CType(loRefCtrl.Ctrl, TCombo)
                        If mSelectedRow(loRefCtrl.BindColumnName) Is DBNull.Value Then
                            loCombo.Text = ""
                        Else
                            loCombo.Text = CType(mSelectedRow(loRefCtrl.BindColumnName), String)
                        End If
                        If loCombo.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loCombo.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loCombo.DataBindings(0).BindingMemberInfo.BindingField) = loCombo.Text
                        End If
                    Case "CalendarCombo"
                        Dim loCombo As CalendarCombo = CType(loRefCtrl.Ctrl, CalendarCombo)
                        If mSelectedRow(loRefCtrl.BindColumnName) Is DBNull.Value Then
                            ' DBNull goes through BindableValue because Value takes a Date; in
                            ' both branches the bound field then receives BindableValue.
                            loCombo.BindableValue = DBNull.Value
                        Else
                            loCombo.Value = CDate(mSelectedRow(loRefCtrl.BindColumnName))
                        End If
                        If loCombo.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loCombo.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loCombo.DataBindings(0).BindingMemberInfo.BindingField) = loCombo.BindableValue
                        End If
                End Select
            Next liInd
        End If
    End Sub

    Public Sub UpdateRefControl4ReadOnly()
        ' fsuValidate skips the lookup while ReadOnly is set, so the flag is cleared around the
        ' lookup and copy, then restored; the setter also re-locks the button and text box and
        ' resets the back color.
        Dim lbReadOnly As Boolean = [ReadOnly]
        [ReadOnly] = False
        fsuValidate()
        UpdateRefControl()
        [ReadOnly] = lbReadOnly
    End Sub

    ''' <summary>
    ''' Walks the same registered controls as UpdateRefControl but writes empty values, so it needs
    ''' no selected row.
    ''' </summary>
    Public Sub ClearRefControl()
        If Not IsNothing(moRefControl) Then
            Dim liInd As Integer
            Dim loRefCtrl As RefControl

            For liInd = 0 To moRefControl.GetUpperBound(0) - 1
                loRefCtrl = moRefControl(liInd)
                Select Case loRefCtrl.Ctrl.GetType.Name
                    Case "Textbox"
                        Dim loText As Textbox = CType(loRefCtrl.Ctrl, Textbox)
                        loText.Text = ""
                        If loText.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loText.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loText.DataBindings(0).BindingMemberInfo.BindingField) = loText.Text
                        End If
                    Case "MultiColumnCombo"
                        Dim loCombo As MultiColumnCombo = CType(loRefCtrl.Ctrl, MultiColumnCombo)
                        loCombo.Value = ""
                        If loCombo.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loCombo.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loCombo.DataBindings(0).BindingMemberInfo.BindingField) = loCombo.Value
                        End If
                    Case "NumericEdit"
                        Dim loEdit As NumericEdit = CType(loRefCtrl.Ctrl, NumericEdit)
                        ' Editors that accept nulls get DBNull and the others 0, matching
                        ' UpdateRefControl's handling of DBNull.
                        If loEdit.NullBehavior = NumericEditNullBehavior.Null Then
                            loEdit.Value = DBNull.Value
                        Else
                            loEdit.Value = 0
                        End If
                        If loEdit.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loEdit.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loEdit.DataBindings(0).BindingMemberInfo.BindingField) = loEdit.Value
                        End If
                    Case "CheckBox"
                        Dim loCheck As CheckBox = CType(loRefCtrl.Ctrl, CheckBox)
                        loCheck.Checked = False
                        If loCheck.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loCheck.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loCheck.DataBindings(0).BindingMemberInfo.BindingField) = loCheck.Checked
                        End If
                    Case "MaskedEdit"
                        Dim loEdit As MaskedEdit = CType(loRefCtrl.Ctrl, MaskedEdit)
                        loEdit.Text = ""
                        If loEdit.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loEdit.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loEdit.DataBindings(0).BindingMemberInfo.BindingField) = loEdit.Text
                        End If
                    Case "MaskedEdita"
                        Dim loEdit As MaskedEdita = CType(loRefCtrl.Ctrl, MaskedEdita)
                        loEdit.Text = ""
                        If loEdit.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loEdit.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loEdit.DataBindings(0).BindingMemberInfo.BindingField) = loEdit.Text
                        End If
                    Case "TextboxCombo"
                        Dim loCombo As TextboxCombo = CType(loRefCtrl.Ctrl, TextboxCombo)
                        loCombo.Value = ""
                        If loCombo.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loCombo.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loCombo.DataBindings(0).BindingMemberInfo.BindingField) = loCombo.Value
                        End If
                    Case "TCombo"
                        Dim loCombo As TCombo = CType(loRefCtrl.Ctrl, TCombo)
                        loCombo.Text = ""
                        If loCombo.DataBindings.Count > 0 Then
                            Dim oDataRow As DataRowView = CType(loCombo.DataBindings(0).DataSource, DataRowView)
                            oDataRow(loCombo.DataBindings(0).BindingMemberInfo.BindingField) = loCombo.Text
                        End If
                End Select
            Next liInd
        End If
    End Sub

    Public Sub SetText(ByVal aText As Object)
        ' Detaching the handlers keeps the assignment from clearing mSelectedRow, tooltip and
        ' error and from raising TextChanged; they are reattached at the end even if LoadControl
        ' never attached them.
        fsuRemoveHandler()

        If IsDBNull(aText) Then
            ' DBNull is turned into Nothing, which the text box shows as empty text.
            Text = Nothing
        Else
            Text = CStr(aText)
        End If
        If Me.DataBindings.Count > 0 Then
            Dim oDataRow As DataRowView = CType(Me.DataBindings(0).DataSource, DataRowView)
            ' The bound field receives the original argument, DBNull included, rather than the
            ' converted text.
            oDataRow(Me.DataBindings(0).BindingMemberInfo.BindingField) = aText
        End If

        fsuAddHandler()
    End Sub
#End Region

#Region " Private methods "
    Private Sub fsuSetBackColor()
        If mbReadOnly Then
            txtCode.BackColor = GobalConst.kgoFieldColorReadOnly
        ElseIf mbMandatory Then
            txtCode.BackColor = GobalConst.kgoFieldColorMandatory
        Else
            txtCode.BackColor = GobalConst.kgoFieldColorNormal
        End If
    End Sub

    Private Sub fsuAddHandler()
        AddHandler btnSearch.Click, AddressOf btnSearch_Click_Handler
        AddHandler txtCode.TextChanged, AddressOf txtCode_TextChanged_Handler
        AddHandler txtCode.Validating, AddressOf txtCode_Validating_Handler
        AddHandler txtCode.Validated, AddressOf txtCode_Validated_Handler
    End Sub

    Private Sub fsuRemoveHandler()
        RemoveHandler btnSearch.Click, AddressOf btnSearch_Click_Handler
        RemoveHandler txtCode.TextChanged, AddressOf txtCode_TextChanged_Handler
        RemoveHandler txtCode.Validating, AddressOf txtCode_Validating_Handler
        RemoveHandler txtCode.Validated, AddressOf txtCode_Validated_Handler
    End Sub

    Private Sub fsuShowError(ByVal asErrorText As String)
        ' mbHasError follows only whether the message is empty, and every path through fsuValidate
        ' ends in one call here, so the flag always reflects the last validation.
        errShowError.SetError(Me, asErrorText)
        If asErrorText = "" Then
            mbHasError = False
        Else
            mbHasError = True
        End If
    End Sub

    Private Sub fsuValidate()
        ' ------------------------------------------------------------------------------------------
        ' Purpose : Validate input data
        ' ------------------------------------------------------------------------------------------
        Dim loDataSet As DataSet

        ' Read-only controls are never flagged, and since no lookup runs, their mSelectedRow is
        ' left as it is.
        If [ReadOnly] Then
            fsuShowError("")
            Exit Sub
        End If

        ' An empty mandatory code is rejected before any query, leaving mSelectedRow unchanged.
        If mbMandatory AndAlso txtCode.Text = "" Then
            fsuShowError(MsgText.GetText("MANDATORY", "", ""))
            Exit Sub
        End If

        ' A lookup needs a non-empty code and a command; mSearchMember starts as an empty string,
        ' so that test fails only when LoadControl was given Nothing.
        If txtCode.Text <> "" AndAlso Not IsNothing(mSQLCommand) AndAlso Not IsNothing(mSearchMember) Then
            ' The typed code goes into the command parameter whose name was passed to LoadControl
            ' as the search member.
            mSQLCommand.Parameters(mSearchMember).Value = txtCode.Text
            loDataSet = GetDataSet(mSQLCommand)
            If loDataSet.Tables(0).Rows.Count > 0 Then
                ' Only the first row of the first table is kept, and its display column becomes
                ' the text box tooltip.
                mSelectedRow = loDataSet.Tables(0).DefaultView.Item(0)
                ttpToolTip.SetToolTip(txtCode, mSelectedRow(mDisplayMember).ToString)
            Else
                mSelectedRow = Nothing
                ' No match clears the row and sets the invalid-code error, returning before the
                ' error is cleared below.
                fsuShowError(MsgText.GetText("INVALID", "", ""))
                Exit Sub
            End If
        Else
            ' An empty code, or no command, leaves the control with no selected row and no error.
            mSelectedRow = Nothing
        End If

        fsuShowError("")
        Exit Sub
    End Sub
#End Region

End Class
End Namespace
