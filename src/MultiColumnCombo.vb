' Extends a multi-column drop-down combo so that picking a code finds the matching row in its
' drop-down grid and copies columns of that row into registered reference controls, writing each
' copied value into the DataRowView the target control is bound to. LoadData or LoadComboData must
' run first: they bind the grid to the first table of a dataset, set column captions and
' visibility from a caption lookup keyed by the dataset's SQL command, show only the login
' language's columns, and reset the reference-control list, so AddRefControl calls belong after
' loading. Validation, tooltips, ValidValue and UpdateRefControl all locate the current value with
' the grid's Find on the value-member column, which moves the grid's current row. Read-only and
' mandatory flags drive the back color and the checks, F2 and F7 open maintenance and search
' forms, and Reload refetches data through the stored command while keeping the reference
' controls.
Option Explicit On 
Imports Library

Namespace CustomControls
Public Class MultiColumnCombo

    Private Class TextBoxLink
        Public TextBoxObject As Object
        Public ColumnName As String
        Public DV As DataView
        Public DRV As DataRowView
        Public BindColumnName As String
        Public HasDV As Boolean
        Public HasDRV As Boolean
    End Class

    ''' <summary>
    ''' One registered reference control: the control to fill, the column of the matched drop-down
    ''' row to read for it, and two flags. IsMultiLang only matters inside AddRefControl, where it
    ''' decides the column name; DisplayOnly lets UpdateRefControl(True) limit refreshing to these
    ''' entries.
    ''' </summary>
    Private Class RefControl
        Public Ctrl As Control
        ''' <summary>
        ''' Already carries the language number when the entry was added as multi-language, so
        ''' UpdateRefControl reads it as is.
        ''' </summary>
        Public BindColumnName As String
        Public IsMultiLang As Boolean
        Public DisplayOnly As Boolean
    End Class

#Region " Variables Declaration "
    ' -- variable to store data source
    Private mDataSource As CustDataSet
    ' table name of the datasource
    Private msTableName As String
    ' column name of the code column
    Private msCodeColumnName As String
    ' column name of the language 1 column
    Private msLang1ColumnName As String
    ' column name of the language 2 column
    Private msLang2ColumnName As String
    ' column name of the language 3 column
    Private msLang3ColumnName As String

    ' -- variables to store textboxes that linked up with this multicolumncombo
    Private mTextBox As Textbox

    ' this flag indecates that if the value is what will be shown 
    Private mbIsValueEqualsToDisplay As Boolean

#Region " variables for textbox control "
    ' variable to store current column name
    Private msCurrentColumnName As String
    ' variable to store textbox(/es) been linked up with the combo
    Private miTextBoxCount As Integer
    Private muArrTextBoxLink() As TextBoxLink

#End Region

    Private mbIsMandatory As Boolean = False
    Private miIconAlignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight
    ''' <summary>
    ''' Control the error-provider icon alignment is applied to; starts as the combo itself and is
    ''' changed through SetIconLocation.
    ''' </summary>
    Private mControl As Control = Me
    ''' <summary>
    ''' Caption text returned by the lookup in fsuSetCtrlLbl, or an empty string when the dataset
    ''' has no SQL command; it is also handed to the F7 search popup.
    ''' </summary>
    Private msCtrlLbl As String
    ''' <summary>
    ''' Reference controls, filled from index 0 up to GetUpperBound(0) - 1 with the last slot always
    ''' left empty. After a load the array is ReDim(0): one empty slot, no entries. After two
    ''' AddRefControl calls the upper bound is 2, entries sit at 0 and 1 and slot 2 stays Nothing,
    ''' so every loop stops at the upper bound minus one.
    ''' </summary>
    Private moRefControl() As RefControl
    ''' <summary>
    ''' Result of the last validation or custom error; fsuShowError keeps it in step with whether
    ''' error text is shown.
    ''' </summary>
    Private mbHasError As Boolean
    Private mbIsCallByLoadData As Boolean
    ''' <summary>
    ''' Key of the drop-down column whose text becomes the tooltip, chosen by fsuGetLangColumnName
    ''' for the login language; Nothing until a load has run.
    ''' </summary>
    Private msToolTipMember As String
#End Region
    Private mbReadOnly As Boolean = False
    ''' <summary>
    ''' Records which language view was applied last: ShowAllLanguage sets it False,
    ''' ShowSingleLanguage sets it True.
    ''' </summary>
    Private mbShowSingleLanguage As Boolean = False
    ''' <summary>
    ''' Setting True disables the inner Textbox, drops the combo from the tab order and switches to
    ''' the read-only back color; the key handlers and fsuValidate also check this flag, so a
    ''' read-only combo blocks the shortcut keys and never reports an error.
    ''' </summary>
    Public Property Read_Only() As Boolean
        Get
            Read_Only = mbReadOnly
        End Get
        Set(ByVal abValue As Boolean)
            mbReadOnly = abValue
            Me.Textbox.Enabled = Not (abValue)
            Call fsuSetBackColor()
            Me.TabStop = Not (abValue)
        End Set
    End Property

    ''' <summary>
    ''' Only the back color changes at once; the mandatory check itself runs in fsuValidate when the
    ''' combo validates or HasError is read.
    ''' </summary>
    Public Property Mandatory() As Boolean
        Get
            Mandatory = mbIsMandatory
        End Get
        Set(ByVal Value As Boolean)
            mbIsMandatory = Value
            Call fsuSetBackColor()
        End Set
    End Property

    ''' <summary>
    ''' Applies the alignment on both error providers to whatever control mControl holds at that
    ''' moment, so set SetIconLocation first; changing the location later does not re-apply the
    ''' alignment.
    ''' </summary>
    Public Property SetIconAlignment() As System.Windows.Forms.ErrorIconAlignment
        Get
            SetIconAlignment = miIconAlignment
        End Get
        Set(ByVal Value As System.Windows.Forms.ErrorIconAlignment)
            miIconAlignment = Value
            erpShowMandatory.SetIconAlignment(mControl, miIconAlignment)
            erpShowError.SetIconAlignment(mControl, miIconAlignment)
        End Set
    End Property

    Public Property SetIconLocation() As System.Windows.Forms.Control
        Get
            SetIconLocation = mControl
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            mControl = Value
        End Set
    End Property


    ''' <summary>
    ''' Reading this re-runs the full validation, so it has side effects: a string Value is
    ''' upper-cased and the error icon is shown or cleared.
    ''' </summary>
    Public ReadOnly Property HasError() As Boolean
        Get
            Call fsuValidate()
            HasError = mbHasError
        End Get
    End Property

    Private miComboType As EnumComboType = EnumComboType.None
    ''' <summary>
    ''' Hidden from the property grid. Chooses the maintenance form that F2 opens; while it is None,
    ''' F2 only marks the key handled.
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

    ' constructor
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Handlers are attached only at run time, so the designer never runs code that touches
        ' App, Login or the data source.
        If System.ComponentModel.LicenseManager.UsageMode <> System.ComponentModel.LicenseUsageMode.Designtime Then
            Call fsuAddHandler()
        End If
    End Sub

    ''' <summary>
    ''' Runs the validation but never sets e.Cancel, so focus may leave the combo even when the
    ''' value is invalid or missing; the outcome shows only through the error icon and mbHasError.
    ''' </summary>
    Private Sub MultiColumnCombo_Validating_Handler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            Call fsuValidate()
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the tooltip in step with the selected value by putting the same text on the combo and
    ''' on its inner Textbox.
    ''' </summary>
    Private Sub MultiColumnCombo_ValueChanged_Handler(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim lsValue As String
            lsValue = Me.ffnGetToolTipValue

            Me.ToolTip1.SetToolTip(Me, lsValue)
            Me.ToolTip1.SetToolTip(Me.Textbox, lsValue)
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub MultiColumnCombo_DropDownHide_Handler(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.ComboDropDownHideEventArgs)
        Try
            ' An upper bound above 0 means at least one AddRefControl call since the last load;
            ' then every reference control, display-only or not, is refreshed from the chosen row.
            If IsNothing(moRefControl) = False AndAlso moRefControl.GetUpperBound(0) > 0 Then
                Call Me.UpdateRefControl(, True)
            End If
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub MultiColumnCombo_KeyDown_Handler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            ' Marks keys handled while read-only; Read_Only also disables the inner Textbox.
            If mbReadOnly = True Then
                e.Handled = True
            End If
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub MultiColumnCombo_KeyUp_Handler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            ' The read-only exit comes before the shortcut handling, so a read-only combo opens
            ' neither the F2 maintenance form nor the F7 search popup.
            If mbReadOnly = True Then
                e.Handled = True
                Exit Sub
            End If

            Select Case e.KeyData
                Case Keys.F2
                    ' F2 opens the maintenance form for this combo's type through the main window,
                    ' then reloads the list so rows added or changed there appear. Both steps are
                    ' skipped when there is no main window reference or ComboType is None.
                    If IsNothing(App.MainReference) = False Then
                        If miComboType <> EnumComboType.None Then
                            App.MainReference.LoadComboForm(miComboType)
                            Call Me.Reload()
                        End If
                    End If
                    e.Handled = True
                Case Keys.F7
                    Call Me.fsuLoadCommonPopup()
                    e.Handled = True
            End Select
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Entering and leaving both push the current tooltip text to the application's tooltip panel,
    ''' but only on data-entry pages.
    ''' </summary>
    Private Sub MultiColumnCombo_MouseEnter_Handler(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If App.DataEntryPage = True Then
                App.SetToolTipPanel(Me.ffnGetToolTipValue())
            End If
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub MultiColumnCombo_MouseLeave_Handler(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If App.DataEntryPage = True Then
                App.SetToolTipPanel(Me.ffnGetToolTipValue())
            End If
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    ' to load the database data into the combo
    Public Overloads Sub LoadData(ByVal aoDataSet As CustDataSet, ByVal asValueMember As String, _
                                  ByVal asDisplayMember As String, Optional ByVal aTextBox As Textbox = Nothing)

        ' Rebinds the drop-down to the first table of the dataset and regenerates its columns from
        ' that table, so earlier column setup is lost. Order matters: fsuSetCtrlLbl sets captions
        ' and visibility first, then ShowSingleLanguage overrides the language columns, so a
        ' column marked Y in the caption text stays hidden when it belongs to another language.
        With Me.DropDownList
            mDataSource = aoDataSet
            ' Tables(0).ToString supplies the table name used as data member, so the dataset must
            ' hold at least one table.
            .SetDataBinding(mDataSource, mDataSource.Tables(0).ToString)
            .RetrieveStructure()

            .Font = Me.Font
            .RowFormatStyle.BackColor = System.Drawing.Color.PeachPuff
            .RowFormatStyle.Alpha = -1
            .RowFormatStyle.BackColorGradient = System.Drawing.Color.Snow
            .RowFormatStyle.BackgroundGradientMode = Janus.Windows.GridEX.BackgroundGradientMode.Vertical
            .SelectedFormatStyle.BackColor = System.Drawing.Color.Navy
            .SelectedFormatStyle.Alpha = -1
            .SelectedFormatStyle.BackColorGradient = System.Drawing.Color.Navy
            .SelectedFormatStyle.BackgroundGradientMode = Janus.Windows.GridEX.BackgroundGradientMode.Vertical

            Call fsuSetCtrlLbl()
            Call fsuSetFormatString()
            Me.ShowSingleLanguage()
            .AutoSizeColumns()
            .ValueMember = asValueMember
            .DisplayMember = asDisplayMember

            ' -- initiate the column names for language
            Call fsuGetLangColumnName()
        End With

        ' Discards any reference controls registered before this load, leaving only the empty
        ' slot; register them again with AddRefControl after loading.
        ReDim moRefControl(0)
    End Sub

    ' to clean the data
    Public Sub ClearData()
        '-- empty the combo
        Me.DropDownList.ClearStructure()
        ' Clears the grid's columns, the data source and all reference controls. mDataSource is
        ' not cleared, so Reload can still rebind from the same command.
        Me.DataSource = Nothing

        '-- clear related control
        ReDim moRefControl(0)
    End Sub

    '----------------------------------------------------------------------------------------
    ' Description : To show all languange 
    '----------------------------------------------------------------------------------------
    Public Sub ShowAllLanguage()
        ' Shows every column of the first grid table whose key contains _1, _2 or _3 anywhere;
        ' other columns keep their visibility, so columns hidden by the caption text stay hidden.
        Dim loCol As Janus.Windows.GridEX.GridEXColumn

        For Each loCol In Me.DropDownList.Tables(0).Columns
            If InStr(loCol.Key, "_1") > 0 Then
                loCol.Visible = True
            ElseIf InStr(loCol.Key, "_2") > 0 Then
                loCol.Visible = True
            ElseIf InStr(loCol.Key, "_3") > 0 Then
                loCol.Visible = True
            End If
        Next
        mbShowSingleLanguage = False
    End Sub

    '----------------------------------------------------------------------------------------
    ' Description : To show single languange that is logined
    '----------------------------------------------------------------------------------------
    Public Sub ShowSingleLanguage()
        Dim loLangSeq As EnumLangSeq = Login.LangSeqNum
        Dim loCol As Janus.Windows.GridEX.GridEXColumn

        ' InStr matches the marker anywhere in the key and the tests run in the order _1, _2, _3,
        ' so a key holding both _1 and _2 counts as language 1. With language 2 logged in, Name_1
        ' and Name_3 are hidden and Name_2 shown; keys with no marker are untouched.
        For Each loCol In Me.DropDownList.Tables(0).Columns
            If InStr(loCol.Key, "_1") > 0 Then
                loCol.Visible = loLangSeq = EnumLangSeq.Lang1
            ElseIf InStr(loCol.Key, "_2") > 0 Then
                loCol.Visible = loLangSeq = EnumLangSeq.Lang2
            ElseIf InStr(loCol.Key, "_3") > 0 Then
                loCol.Visible = loLangSeq = EnumLangSeq.Lang3
            End If
        Next
        mbShowSingleLanguage = True
    End Sub

    '----------------------------------------------------------------------------------------
    ' Description : Add the reference control
    '----------------------------------------------------------------------------------------
    Public Sub AddRefControl(ByVal aoControl As Control, ByVal asBindColumnName As String, _
                             Optional ByVal abIsMultiLang As Boolean = False, _
                             Optional ByVal abOnlyDisplay As Boolean = False)

        ' Lets AddRefControl be called even before any load has created the array.
        If moRefControl Is Nothing Then
            ReDim moRefControl(0)
        End If

        ' Grows the array by one and fills the slot just below the new upper bound, which keeps
        ' one empty slot at the end: from upper bound 0 the array becomes 0..1 and the entry lands
        ' at 0.
        ReDim Preserve moRefControl(moRefControl.GetUpperBound(0) + 1)
        moRefControl(moRefControl.GetUpperBound(0) - 1) = New RefControl
        moRefControl(moRefControl.GetUpperBound(0) - 1).Ctrl = aoControl
        moRefControl(moRefControl.GetUpperBound(0) - 1).IsMultiLang = abIsMultiLang
        moRefControl(moRefControl.GetUpperBound(0) - 1).DisplayOnly = abOnlyDisplay

        ' -- multi lang handling
        If abIsMultiLang Then
            ' The login language's numeric value is appended to the base name, so with a value of
            ' 2 a base of "Desc_" reads column "Desc_2". The name is fixed at add time; a later
            ' language change does not alter it.
            moRefControl(moRefControl.GetUpperBound(0) - 1).BindColumnName = asBindColumnName & CStr(Login.LangSeqNum)
        Else
            moRefControl(moRefControl.GetUpperBound(0) - 1).BindColumnName = asBindColumnName
        End If
    End Sub

    '----------------------------------------------------------------------------------------
    ' Description : Update all the reference control base on the selected value
    '----------------------------------------------------------------------------------------
    Public Sub UpdateRefControl(Optional ByVal abOnlyUpdateDisplay As Boolean = False, _
                                Optional ByVal abSelectFromDropDown As Boolean = False)
        '-- no data in combo
        If Me.DataSource Is Nothing Or moRefControl Is Nothing Then
            Exit Sub
        End If

        Dim liCount As Integer
        Dim lbAllowUpdate As Boolean
        Dim liCurrentRow As Integer

        ' Find moves the grid's current row to the first row whose value-member column equals
        ' Me.Value, and every GetValue below reads from that row. On success the row is left
        ' there; on failure it is put back and all reference controls are cleared.
        With Me.DropDownList

            ' -- stire the current row position in case of no found 
            liCurrentRow = .Row

            ' -- perform find function , if not found , just clear all moRefControl
            If .Find(.Columns(Me.ValueMember), Janus.Windows.GridEX.ConditionOperator.Equal, Me.Value, -1, 1) = True Then
                ' Stopping at the upper bound minus one skips the empty last slot. With
                ' abOnlyUpdateDisplay True only DisplayOnly entries are refreshed; with False
                ' every entry is.
                For liCount = 0 To moRefControl.GetUpperBound(0) - 1
                    If abOnlyUpdateDisplay Then
                        ' -- only allow to update display field
                        If moRefControl(liCount).DisplayOnly Then
                            lbAllowUpdate = True
                        Else
                            lbAllowUpdate = False
                        End If
                    Else
                        ' -- allow to update all control regardless display only or not
                        lbAllowUpdate = True
                    End If

                    If lbAllowUpdate Then
                        ' Dispatch is on the exact runtime type name, so a control whose type has
                        ' a different name, derived types included, matches no case and is
                        ' skipped.
                        Select Case moRefControl(liCount).Ctrl.GetType.Name

                            Case "Textbox"
                                With CType(moRefControl(liCount).Ctrl, Textbox)
                                    ' A DBNull column becomes an empty string; other values go
                                    ' through CStr.
                                    If Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName) Is System.DBNull.Value Then
                                        .Text = ""
                                    Else
                                        .Text = CStr(Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName))
                                    End If

                                    ' Writes the new text straight into the field of the
                                    ' DataRowView behind the control's first binding, so the bound
                                    ' row changes now rather than when the binding next pushes its
                                    ' value. The cast expects that binding's data source to be a
                                    ' DataRowView.
                                    If .DataBindings.Count > 0 Then
                                        Dim loDRV As DataRowView
                                        loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                        loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Text
                                    End If
                                End With

                            Case "MultiColumnCombo"
                                With CType(moRefControl(liCount).Ctrl, MultiColumnCombo)
                                    If Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName) Is System.DBNull.Value Then
                                        ' DBNull is passed on as DBNull, so the nested combo shows
                                        ' no selection.
                                        .Value = System.DBNull.Value
                                    Else
                                        .Value = Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName)
                                    End If

                                    If .DataBindings.Count > 0 Then
                                        Dim loDRV As DataRowView
                                        loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                        loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Value
                                    End If
                                End With

                            Case "NumericEdit"
                                With CType(moRefControl(liCount).Ctrl, NumericEdit)
                                    ' DBNull becomes 0 only when the editor cannot hold nulls;
                                    ' when its NullBehavior is Null, the DBNull itself is passed
                                    ' on.
                                    If Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName) Is System.DBNull.Value And _
                                        .NullBehavior <> Janus.Windows.GridEX.NumericEditNullBehavior.Null Then
                                        .Value = 0
                                    Else
                                        .Value = Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName)
                                    End If

                                    If .DataBindings.Count > 0 Then
                                        Dim loDRV As DataRowView
                                        loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                        loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Value
                                    End If
                                End With

                            Case "CheckBox"
                                With CType(moRefControl(liCount).Ctrl, CheckBox)
                                    ' DBNull leaves the box unchecked; otherwise the column value
                                    ' is converted with CBool, and AndAlso keeps CBool from
                                    ' running on DBNull.
                                    .Checked = Not IsDBNull(Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName)) AndAlso CBool(Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName))
                                    If .DataBindings.Count > 0 Then
                                        Dim loDRV As DataRowView
                                        loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                        loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Checked
                                    End If
                                End With

                            Case "MaskedEdit"
                                With CType(moRefControl(liCount).Ctrl, MaskedEdit)
                                    If Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName) Is System.DBNull.Value Then
                                        .Text = ""
                                    Else
                                        .Text = CStr(Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName))
                                    End If

                                    If .DataBindings.Count > 0 Then
                                        Dim loDRV As DataRowView
                                        loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                        loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Text
                                    End If
                                End With

                            ' Handled exactly like MaskedEdit, but matched by its own type name.
                            Case "MaskedEdita"
                                With CType(moRefControl(liCount).Ctrl, MaskedEdita)
                                    If Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName) Is System.DBNull.Value Then
                                        .Text = ""
                                    Else
                                        .Text = CStr(Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName))
                                    End If

                                    If .DataBindings.Count > 0 Then
                                        Dim loDRV As DataRowView
                                        loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                        loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Text
                                    End If
                                End With

                            ' A DBNull column becomes an empty string Value.
                            Case "TextboxCombo"
                                With CType(moRefControl(liCount).Ctrl, TextboxCombo)
                                    If Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName) Is System.DBNull.Value Then
                                        .Value = ""
                                    Else
                                        .Value = CStr(Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName))
                                    End If

                                    If .DataBindings.Count > 0 Then
                                        Dim loDRV As DataRowView
                                        loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                        loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Value
                                    End If
                                End With

                            Case "CalendarCombo"
                                With CType(moRefControl(liCount).Ctrl, CalendarCombo)
                                    If Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName) Is System.DBNull.Value Then
                                        ' DBNull goes through BindableValue because Value takes a
                                        ' date; other values are converted with CDate.
                                        ' BindableValue, not Value, is written back to the bound
                                        ' row so a null survives.
                                        .BindableValue = System.DBNull.Value
                                    Else
                                        .Value = CDate(Me.DropDownList.GetValue(moRefControl(liCount).BindColumnName))
                                    End If

                                    ' -- update the value to the DataView or Datarow view
                                    If .DataBindings.Count > 0 Then
                                        Dim loDRV As DataRowView
                                        loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                        loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .BindableValue
                                    End If

                                End With
                        End Select
                    End If
                Next
            Else ' -- end find value
                ' -- no found , return to original row
                .Row = liCurrentRow
                ' No matching row: the saved row is restored first, then every reference control
                ' is emptied.
                Call ClearRefControl()
            End If
        End With
    End Sub

    '----------------------------------------------------------------------------------------
    ' Description : Clear the reference control (moRefControl)
    '----------------------------------------------------------------------------------------
    Public Sub ClearRefControl()
        ' Resets each registered reference control to an empty value and writes that value into
        ' the DataRowView of its first binding. The empty value depends on type: empty text for
        ' text controls, an empty string for combos, unchecked for check boxes, and DBNull or 0
        ' for NumericEdit according to NullBehavior. A control whose type name has no case here
        ' keeps its value.
        Dim liCount As Integer
        If moRefControl IsNot Nothing Then
            For liCount = 0 To moRefControl.GetUpperBound(0) - 1
                Select Case moRefControl(liCount).Ctrl.GetType.Name
                    Case "Textbox"
                        With CType(moRefControl(liCount).Ctrl, Textbox)
                            .Text = ""

                            ' -- update the value to the DataView or Datarow view
                            If .DataBindings.Count > 0 Then
                                Dim loDRV As DataRowView
                                loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Text
                            End If
                        End With

                    Case "MultiColumnCombo"
                        With CType(moRefControl(liCount).Ctrl, MultiColumnCombo)
                            ' A nested combo is cleared with an empty string here, while
                            ' UpdateRefControl gives it DBNull for a null column.
                            .Value = ""

                            ' -- update the value to the DataView or Datarow view
                            If .DataBindings.Count > 0 Then
                                Dim loDRV As DataRowView
                                loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Value
                            End If
                        End With

                    Case "NumericEdit"
                        With CType(moRefControl(liCount).Ctrl, NumericEdit)
                            ' An editor that accepts nulls is cleared to DBNull; any other is set
                            ' to 0.
                            If .NullBehavior = Janus.Windows.GridEX.NumericEditNullBehavior.Null Then
                                .Value = System.DBNull.Value
                            Else
                                .Value = 0
                            End If

                            ' -- update the value to the DataView or Datarow view
                            If .DataBindings.Count > 0 Then
                                Dim loDRV As DataRowView
                                loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Value
                            End If

                        End With

                    Case "CheckBox"
                        With CType(moRefControl(liCount).Ctrl, CheckBox)
                            .Checked = False

                            ' -- update the value to the DataView or Datarow view
                            If .DataBindings.Count > 0 Then
                                Dim loDRV As DataRowView
                                loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Checked
                            End If
                        End With
                    Case "MaskedEdit"
                        With CType(moRefControl(liCount).Ctrl, MaskedEdit)
                            .Text = ""

                            ' -- update the value to the DataView or Datarow view
                            If .DataBindings.Count > 0 Then
                                Dim loDRV As DataRowView
                                loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Text
                            End If
                        End With

                    Case "MaskedEdita"
                        With CType(moRefControl(liCount).Ctrl, MaskedEdita)
                            .Text = ""

                            ' -- update the value to the DataView or Datarow view
                            If .DataBindings.Count > 0 Then
                                Dim loDRV As DataRowView
                                loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Text
                            End If
                        End With

                    Case "TextboxCombo"
                        With CType(moRefControl(liCount).Ctrl, TextboxCombo)
                            .Value = ""

                            ' -- update the value to the DataView or Datarow view
                            If .DataBindings.Count > 0 Then
                                Dim loDRV As DataRowView
                                loDRV = CType(.DataBindings.Item(0).DataSource, DataRowView)
                                loDRV.Item(.DataBindings.Item(0).BindingMemberInfo.BindingField) = .Value
                            End If
                        End With
                End Select
            Next
        End If
    End Sub

#Region " load combo "
    ''' <summary>
    ''' Runs the same loading steps as LoadData without the optional textbox argument; Reload calls
    ''' this overload.
    ''' </summary>
    Public Sub LoadComboData(ByVal aoDataSet As CustDataSet, ByVal asValueMember As String, ByVal asDisplayMember As String)

        With Me.DropDownList
            mDataSource = aoDataSet
            .SetDataBinding(mDataSource, mDataSource.Tables(0).ToString)
            .RetrieveStructure()

            .Font = Me.Font
            .RowFormatStyle.BackColor = System.Drawing.Color.PeachPuff
            .RowFormatStyle.Alpha = -1
            .RowFormatStyle.BackColorGradient = System.Drawing.Color.Snow
            .RowFormatStyle.BackgroundGradientMode = Janus.Windows.GridEX.BackgroundGradientMode.Vertical
            .SelectedFormatStyle.BackColor = System.Drawing.Color.Navy
            .SelectedFormatStyle.Alpha = -1
            .SelectedFormatStyle.BackColorGradient = System.Drawing.Color.Navy
            .SelectedFormatStyle.BackgroundGradientMode = Janus.Windows.GridEX.BackgroundGradientMode.Vertical

            Call fsuSetCtrlLbl()
            Call fsuSetFormatString()
            Me.ShowSingleLanguage()
            .AutoSizeColumns()
            .ValueMember = asValueMember
            .DisplayMember = asDisplayMember

            ' -- initiate the column names for language
            Call fsuGetLangColumnName()
        End With

        ' Same reset as LoadData. Reload comes through here too but keeps the reference controls.
        ReDim moRefControl(0)
    End Sub

    ''' <summary>
    ''' Does nothing unless a dataset with an SQL command was loaded. The command runs again through
    ''' App.GetDataSet, the current value and display members are reused, and the reference-control
    ''' array is held in a local across LoadComboData and assigned back. The language view ends up
    ''' single-language even after ShowAllLanguage.
    ''' </summary>
    Public Sub Reload()
        Dim loDataSet As New CustDataSet

        If Not IsNothing(mDataSource) Then
            If Not IsNothing(mDataSource.SqlCommand) Then
                loDataSet = App.GetDataSet(mDataSource.SqlCommand)
                Dim loRefControl() As RefControl = moRefControl
                Me.LoadComboData(loDataSet, Me.ValueMember, Me.DisplayMember)
                moRefControl = loRefControl
                Me.ShowSingleLanguage()
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The text stays until the next validation replaces it, which happens on Validating and on
    ''' every read of HasError; empty text clears the icon and the flag.
    ''' </summary>
    Public Sub SetCustomError(ByVal asErrorText As String)
        Call fsuShowError(asErrorText)
    End Sub

    ''' <summary>
    ''' Also writes the value into the field of the first binding's DataRowView, so the bound row is
    ''' updated at once; without a binding only the combo changes.
    ''' </summary>
    Public Sub SetValue(ByVal aValue As Object)
        Me.Value = aValue
        If Me.DataBindings.Count > 0 Then
            CType(Me.DataBindings.Item(0).DataSource, DataRowView).Item(Me.DataBindings.Item(0).BindingMemberInfo.BindingField) = aValue
        End If
    End Sub

    '----------------------------------------------------------------------------------------
    ' Description : Search for new value , and return the row to original if not found
    '----------------------------------------------------------------------------------------
    Public Function ValidValue() As Boolean
        ' Unlike fsuValidate, this checks neither the data source nor an empty value and shows no
        ' error. When the value is found the grid row is restored; when it is not, the row is set
        ' to -3 instead.
        Dim liCurrentRow As Integer
        With Me.DropDownList
            liCurrentRow = .Row

            If .Find(Me.DropDownList.RootTable.Columns(Me.ValueMember), Janus.Windows.GridEX.ConditionOperator.Equal, Me.Value, -1, 1) = True Then
                .Row = liCurrentRow
                ValidValue = True
            Else
                .Row = -3
                ValidValue = False
            End If
        End With
    End Function

#Region " private function and sub "
    ''' <summary>
    ''' Each of the seven handlers wraps its body in a Try and reports exceptions through
    ''' ErrorHandler.ShowErrorBox instead of letting them leave the event.
    ''' </summary>
    Private Sub fsuAddHandler()
        AddHandler Me.Validating, AddressOf Me.MultiColumnCombo_Validating_Handler
        AddHandler Me.ValueChanged, AddressOf Me.MultiColumnCombo_ValueChanged_Handler
        AddHandler Me.DropDownHide, AddressOf Me.MultiColumnCombo_DropDownHide_Handler
        AddHandler Me.KeyDown, AddressOf Me.MultiColumnCombo_KeyDown_Handler
        AddHandler Me.KeyUp, AddressOf Me.MultiColumnCombo_KeyUp_Handler
        AddHandler Me.MouseEnter, AddressOf Me.MultiColumnCombo_MouseEnter_Handler
        AddHandler Me.MouseLeave, AddressOf Me.MultiColumnCombo_MouseLeave_Handler
    End Sub

    ''' <summary>
    ''' Needs mDataSource set. The caption lookup is keyed by "SP", the control's Tag and the
    ''' command text; when it hands back the command text itself, no caption entry is assumed and
    ''' every column is shown with its default caption.
    ''' </summary>
    Private Sub fsuSetCtrlLbl()
        Dim loCol As Janus.Windows.GridEX.GridEXColumn
        Dim arrCtrlLbl As String()
        Dim arrColLbl As String()
        Dim liOrd As Integer
        If Not mDataSource.SqlCommand Is Nothing Then
            msCtrlLbl = CtrlLbl.GetCaption("SP", Me.Tag, mDataSource.SqlCommand.CommandText.ToString, EnumEmptyCaptionBehaviour.ReturnKey)

            If msCtrlLbl = mDataSource.SqlCommand.CommandText.ToString Then
                For Each loCol In Me.DropDownList.Columns
                    loCol.Visible = True
                Next
            Else
                ' Otherwise every column starts hidden and captioned <EMPTY>, and only columns
                ' named in the caption text get a caption and possibly become visible.
                For Each loCol In Me.DropDownList.Columns
                    loCol.Caption = "<EMPTY>"
                    loCol.Visible = False
                Next

                ' Entries are separated by | and fields by ~: column index, caption, then Y to
                ' show. For "0~Code~Y|2~Name~N", column 0 is captioned Code and shown, column 2
                ' captioned Name and left hidden, and every other column stays hidden as <EMPTY>.
                arrColLbl = Split(msCtrlLbl, "|")
                For liOrd = 0 To arrColLbl.GetUpperBound(0)
                    arrCtrlLbl = Split(arrColLbl(liOrd), "~")
                    ' Entries without exactly three fields are ignored; a non-numeric or
                    ' out-of-range index is swallowed by the empty Catch, leaving that column
                    ' hidden.
                    If arrCtrlLbl.GetUpperBound(0) = 2 Then
                        Try
                            Me.DropDownList.Tables(0).Columns(CInt(arrCtrlLbl(0))).Caption = arrCtrlLbl(1)
                            If arrCtrlLbl(2) = "Y" Then
                                Me.DropDownList.Tables(0).Columns(CInt(arrCtrlLbl(0))).Visible = True
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
        Else
            ' Without an SQL command there is nothing to look up, so all columns show and the F7
            ' popup receives empty caption text.
            msCtrlLbl = ""
            For Each loCol In Me.DropDownList.Columns
                loCol.Visible = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only the exact lowercase "c" currency format is swapped for the "n" number format, so
    ''' amounts show without a currency symbol; formats such as "C2" are left alone.
    ''' </summary>
    Private Sub fsuSetFormatString()
        Dim liCount As Integer
        For liCount = 0 To Me.DropDownList.Tables(0).Columns.Count - 1
            If Me.DropDownList.Tables(0).Columns(liCount).FormatString = "c" Then
                Me.DropDownList.Tables(0).Columns(liCount).FormatString = "n"
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the search popup modally over the combo's data source and caption text. When a row is
    ''' picked, its value-member value becomes the combo value and the drop-down moves to that row's
    ''' position; closing without a row leaves the value unchanged. The popup is disposed
    ''' afterwards.
    ''' </summary>
    Private Sub fsuLoadCommonPopup()
        Dim loCommonPopup As New CommonPopup(Me.DataSource, msCtrlLbl)
        loCommonPopup.ShowDialog()

        If Not loCommonPopup.Row Is Nothing Then
            Me.Value = loCommonPopup.Row.GridEX.GetValue(Me.ValueMember)
            Me.DropDownList.Row = loCommonPopup.Row.Position
        End If
        loCommonPopup.Dispose()
    End Sub

    ''' <summary>
    ''' Read-only takes precedence over mandatory, which takes precedence over the normal color.
    ''' </summary>
    Private Sub fsuSetBackColor()
        With Me
            If mbReadOnly Then
                .BackColor = GobalConst.kgoFieldColorReadOnly
            ElseIf mbIsMandatory Then
                .BackColor = GobalConst.kgoFieldColorMandatory
            Else
                .BackColor = GobalConst.kgoFieldColorNormal
            End If
        End With
    End Sub

    ''' <summary>
    ''' Scans every grid table and keeps the last key found for each marker, tested in the order _1,
    ''' _2, _3; names from an earlier load remain when the new table has no such column. The tooltip
    ''' column follows the login language, and for a language outside the three cases
    ''' msToolTipMember keeps its earlier value.
    ''' </summary>
    Private Sub fsuGetLangColumnName()
        Dim loCol As Janus.Windows.GridEX.GridEXColumn
        Dim loGridEXTable As Janus.Windows.GridEX.GridEXTable

        For Each loGridEXTable In Me.DropDownList.Tables
            For Each loCol In loGridEXTable.Columns
                If InStr(loCol.Key, "_1") > 0 Then
                    msLang1ColumnName = loCol.Key
                ElseIf InStr(loCol.Key, "_2") > 0 Then
                    msLang2ColumnName = loCol.Key
                ElseIf InStr(loCol.Key, "_3") > 0 Then
                    msLang3ColumnName = loCol.Key
                End If
            Next
        Next
        Select Case Login.LangSeqNum
            Case EnumLangSeq.Lang1
                msToolTipMember = msLang1ColumnName
            Case EnumLangSeq.Lang2
                msToolTipMember = msLang2ColumnName
            Case EnumLangSeq.Lang3
                msToolTipMember = msLang3ColumnName
        End Select
    End Sub

    Private Sub fsuValidate()
        ' A read-only combo never reports an error; fsuShowError("") also clears mbHasError.
        If mbReadOnly = True Then
            fsuShowError("")
            Exit Sub
        End If
        Dim lsValue As String
        Dim liCurRow As Integer

        ' A DBNull value counts as empty; a Nothing value also takes the empty path, since VB
        ' compares a Nothing string as equal to "".
        If Me.Value Is System.DBNull.Value Then
            lsValue = ""
        Else
            ' A value whose type name contains String is upper-cased and written back to Value
            ' before the lookup, so typed codes are looked up in upper case.
            If Not IsNothing(Me.Value) AndAlso InStr(Me.Value.GetType.ToString, "String") > 0 Then
                Me.Value = Me.Value.ToUpper
            End If

            lsValue = CStr(Me.Value)
        End If

        If lsValue = "" Then
            ' -- empty string , check whether it is mandarory or not
            If mbIsMandatory = True Then
                ' -- if mandatory then shows error 
                Call fsuShowError(MsgText.GetText("MANDATORY", "", ""))
                ' Assigned after fsuShowError so the flag is True even if the message lookup
                ' returns empty text.
                mbHasError = True
            Else
                ' -- no error if it is non-mandatory
                Call fsuShowError("")
                mbHasError = False
            End If

        Else
            ' -- empty dataSource , hence no error
            If DataSource Is Nothing Then
                Call fsuShowError("")
                mbHasError = False
                Exit Sub
            End If

            ' -- validate whether it is valid value in the database
            With Me.DropDownList
                ' -- store current row
                liCurRow = .Row

                ' Find moves the grid row; the row saved above is put back afterwards whether or
                ' not the value was found.
                If .Find(Me.DropDownList.RootTable.Columns(Me.ValueMember), Janus.Windows.GridEX.ConditionOperator.Equal, Me.Value, -1, 1) = True Then
                    Call fsuShowError("")
                    mbHasError = False
                Else
                    Call fsuShowError(MsgText.GetText("INVALID", "", ""))
                    mbHasError = True
                End If

                ' -- restore the search result
                .Row = liCurRow
            End With
        End If
    End Sub

    Private Function ffnGetToolTipValue() As String
        ' Returns Nothing, not an empty string, when there is no data source, no tooltip column,
        ' or a null in that column of the matched row.
        If Not Me.DataSource Is Nothing And Not msToolTipMember Is Nothing Then
            Dim liCurRow As Integer

            With Me.DropDownList
                ' -- store current row
                liCurRow = .Row

                ' When found, the result is the tooltip column's text in the matched row; a value
                ' that matches no row gives an empty string.
                If .Find(Me.DropDownList.RootTable.Columns(Me.ValueMember), Janus.Windows.GridEX.ConditionOperator.Equal, Me.Value, -1, 1) = True Then
                    If Me.DropDownList.GetValue(msToolTipMember) IsNot System.DBNull.Value Then Return CStr(Me.DropDownList.GetValue(msToolTipMember))
                Else
                    Return ""
                End If
            End With
        End If
    End Function

    ''' <summary>
    ''' Empty text clears the icon on the combo and the error flag; any other text shows the icon
    ''' with that text and sets the flag.
    ''' </summary>
    Private Sub fsuShowError(ByVal asErrorText As String)
        Me.erpShowError.SetError(Me, asErrorText)

        If asErrorText = "" Then
            mbHasError = False
        Else
            mbHasError = True
        End If
    End Sub

#End Region

End Class
End Namespace
