' A MaskedTextBox with preset masks, a Mandatory colour, and validation shown through the
' erpShowError provider. Setting MaskType applies a preset mask. Mandatory and ReadOnly both
' recolour the box through fsuSetBackColor. Validation runs on Validating and on every read of
' HasError, and fsuShowError keeps mbHasError in step with the error text. SetText writes to the
' control and also to the first data binding's DataRowView field.
Imports Library

Namespace CustomControls
Public Class MaskedEdit

#Region "Masking Type Constant"

    ''' <summary>
    ''' 03 Nov 2010
    ''' Add datetime masking
    ''' </summary>
    Public Enum EnumMaskType
        NotSpecify
        CustCode
        SuppCode
        WHLocation
        Code
        PrintNum
        SONum
        DateTime
    End Enum

    Private Const kmsNotSpecify As String = ""
    ''' <summary>
    ''' In MaskedTextBox syntax, L is a required letter, 0 a required digit, # an optional digit or
    ''' space, and \/ a literal slash. Customer and supplier codes share this mask.
    ''' </summary>
    Private Const kmsCustCode As String = "LL00##\/LL0"
    Private Const kmsSuppCode As String = "LL00##\/LL0"
    Private Const kmsWHLocation As String = "Aa\-Aaa\-Aa"
    Private Const kmsCode As String = "Aaaaaaaaaa"
    Private Const kmsPrintNum As String = "L?0000?"
    Private Const kmsSONum As String = "Aaaaaaaaaaaaaaa"
    ''' <summary>
    ''' This mask accepts digits only. fsuValidate ignores IsTextValid failures for this type, so
    ''' the digits are not checked as a real date.
    ''' </summary>
    Private Const kmsDateTime As String = "00/00/0000 00:00:00"

#End Region

#Region "Property"

    ''' <summary>
    ''' Mandatory field setting
    ''' </summary>
    Public Property Mandatory() As Boolean
        Get
            Return mbMandatory
        End Get
        Set(ByVal Value As Boolean)
            mbMandatory = Value
            ' The colour updates as soon as the flag changes, without waiting for validation.
            Call fsuSetBackColor()
        End Set
    End Property
    Private mbMandatory As Boolean

    ''' <summary>
    ''' Show validation error status
    ''' </summary>
    Public Property HasError() As Boolean
        Get
            ' Each read runs the full validation, so reading HasError also refreshes the error
            ' icon. The setter ignores its value.
            Call fsuValidate()
            Return mbHasError
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Private mbHasError As Boolean

    ''' <summary>
    ''' Validation Logic of Text Box field
    ''' </summary>
    Private miValidationLogic As EnumValidationLogic

    ''' <summary>
    ''' Control error icon display position
    ''' </summary>
    Public Property IconAlignment() As System.Windows.Forms.ErrorIconAlignment
        Get
            Return moIconAlignment
        End Get
        Set(ByVal value As System.Windows.Forms.ErrorIconAlignment)
            moIconAlignment = value
            ' The new alignment is applied to the error provider straight away.
            erpShowError.SetIconAlignment(Me, moIconAlignment)
        End Set
    End Property
    Private moIconAlignment As System.Windows.Forms.ErrorIconAlignment = Windows.Forms.ErrorIconAlignment.MiddleRight

    ''' <summary>
    ''' Determine the mask type for current masked edit
    ''' </summary>
    Public Property MaskType() As EnumMaskType
        Get
            Return miMaskType
        End Get
        Set(ByVal value As EnumMaskType)
            miMaskType = value
            Select Case miMaskType
                ' NotSpecify leaves the current Mask as it is, for example one set in the
                ' designer.
                Case CustomControls.MaskedEdit.EnumMaskType.NotSpecify
                Case CustomControls.MaskedEdit.EnumMaskType.CustCode
                    Me.Mask = kmsCustCode
                Case CustomControls.MaskedEdit.EnumMaskType.SuppCode
                    Me.Mask = kmsSuppCode
                Case CustomControls.MaskedEdit.EnumMaskType.WHLocation
                    Me.Mask = kmsWHLocation
                Case CustomControls.MaskedEdit.EnumMaskType.Code
                    Me.Mask = kmsCode
                Case CustomControls.MaskedEdit.EnumMaskType.PrintNum
                    Me.Mask = kmsPrintNum
                Case EnumMaskType.SONum
                    Me.Mask = kmsSONum
                Case EnumMaskType.DateTime
                    Me.Mask = kmsDateTime
                Case Else
                    'do nothing
            End Select
        End Set
    End Property
    Private miMaskType As EnumMaskType = EnumMaskType.NotSpecify

#End Region

#Region "Private Sub & Function"

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Change background color according to the requirement
    ''' </summary>
    Private Sub fsuSetBackColor()
        ' ReadOnly comes first, so a read-only mandatory field gets the read-only colour.
        If Me.ReadOnly = True Then
            Me.BackColor = GobalConst.kgoFieldColorReadOnly
        ElseIf Me.mbMandatory = True Then
            Me.BackColor = GobalConst.kgoFieldColorMandatory
        Else
            Me.BackColor = GobalConst.kgoFieldColorNormal
        End If
    End Sub

    ''' <summary>
    ''' Validate Entry
    ''' </summary>
    Private Sub fsuValidate()
        ' The checks run in order: read-only clears the error, then an invalid mask gives INVALID,
        ' then a blank mandatory field gives MANDATORY. For example, Mandatory with Text "   "
        ' trims to "" and shows MANDATORY.
        If Me.ReadOnly = True Then
            fsuShowError("")
        ElseIf Me.IsTextValid = False Then
            ' For DateTime, an invalid mask clears the error instead of reporting it.
            If miMaskType <> EnumMaskType.DateTime Then
                fsuShowError(MsgText.GetText("INVALID"))
            Else
                fsuShowError("")
            End If
        ElseIf (mbMandatory And Trim(Me.Text) = "") Then
            fsuShowError(MsgText.GetText("MANDATORY"))
        Else
            fsuShowError("")
        End If
    End Sub

    ''' <summary>
    ''' To set customized error message
    ''' </summary>
    Public Sub SetCustomError(ByVal asErrorText As String)
        ' A custom error lasts only until the next validation, which a Validating event or a
        ' HasError read can replace.
        fsuShowError(asErrorText)
    End Sub


    ''' <summary>
    ''' Validate entry of the maskedEdit
    ''' </summary>
    Private Sub MaskedEdit_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        ' e.Cancel is never set, so focus can still leave a field that has an error.
        fsuValidate()
    End Sub


    Private Sub MaskedEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        ' The tooltip repeats the text so a long value can be read in full.
        ToolTip1.SetToolTip(Me, Me.Text)
    End Sub

    Public Sub SetText(ByVal aText As Object)
        ' DBNull shows as empty text, but the original aText, DBNull included, is what gets
        ' written to the bound field.
        If IsDBNull(aText) Then
            Me.Text = Nothing
        Else
            Me.Text = CStr(aText)
        End If
        If Me.DataBindings.Count > 0 Then
            ' The first binding's DataSource must be a DataRowView, or CType throws. The field is
            ' set directly rather than through the binding.
            CType(Me.DataBindings(0).DataSource, DataRowView)(Me.DataBindings(0).BindingMemberInfo.BindingField) = aText
        End If
    End Sub

    ''' <summary>
    ''' Set error provider
    ''' </summary>
    Private Sub fsuShowError(ByVal asErrorText As String)
        erpShowError.SetError(Me, asErrorText)
        ' The error flag depends only on whether the text is empty, so SetCustomError("") clears
        ' it.
        If asErrorText = "" Then
            mbHasError = False
        Else
            mbHasError = True
        End If
    End Sub

    Private Sub MaskedEdit_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
    End Sub

    Private Sub MaskedEdit_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
    End Sub

    Private Sub MaskedEdit_ReadOnlyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReadOnlyChanged
        Call fsuSetBackColor()
        ' Read-only fields are also taken out of the tab order.
        Me.TabStop = Not Me.ReadOnly
    End Sub

#End Region

End Class
End Namespace
