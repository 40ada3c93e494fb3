' Holds one value split across three masked fields, jmeCode1 to jmeCode3, and mirrors it in
' txtCode as "a-b-c". An edit in any of the three fields rebuilds txtCode's text, and txtCode's
' change clears the error and is re-raised as this control's TextChanged. Setting Text runs the
' other way: handlers are detached, txtCode is assigned and the value is split on "-" into the
' fields, then the handlers are reattached. Validation runs when focus leaves the control or when
' HasError is read. ReadOnly and Mandatory drive the fields' read-only state, tab stops and back
' colors.
Option Explicit On 
Option Strict On

Imports System.Data
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Library

Namespace CustomControls
Public Class MaskedEdita

    ''' <summary>
    ''' Validated is raised when focus leaves the control; TextChanged from the txtCode handler, so
    ''' its sender is txtCode rather than this control.
    ''' </summary>
    Public Shadows Event Validated As EventHandler
    Public Shadows Event TextChanged As EventHandler

    Private mbMandatory As Boolean
    Private mbReadOnly As Boolean
    ''' <summary>
    ''' Changed only by fsuShowError or the HasError setter, and reading HasError re-runs
    ''' validation, so a value stored through the setter is replaced on the next read.
    ''' </summary>
    Private mbHasError As Boolean

    Private miValidationLogic As EnumValidationLogic
    ''' <summary>
    ''' Applied to erpShowError only when IconAlignment is assigned, not at construction.
    ''' </summary>
    Private moIconAlignment As System.Windows.Forms.ErrorIconAlignment = ErrorIconAlignment.MiddleRight

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Property Mandatory, ReadOnly, ValidationLogic "

    Public Property Mandatory() As Boolean
        Get
            Return mbMandatory
        End Get
        Set(ByVal Value As Boolean)
            mbMandatory = Value
            ' The field colors update at once, but the error state is not recomputed until the
            ' next focus loss or HasError read.
            fsuSetBackColor()
        End Set
    End Property

    Public Property [ReadOnly]() As Boolean
        Get
            Return mbReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mbReadOnly = Value
            fsuSetReadOnly()
            fsuSetTabStop()
            ' Back color runs last and reads mbReadOnly, which is already updated here.
            fsuSetBackColor()
        End Set
    End Property

#End Region

    Public Overrides Property Text() As String
        Get
            Return txtCode.Text
        End Get
        Set(ByVal Value As String)

            ' Handlers are detached so the split below is not echoed back. Setting "12-34-56"
            ' would otherwise make jmeCode1's change rebuild txtCode as "12-old-old" before
            ' jmeCode2 and jmeCode3 were written.
            fsuRemoveHandler()
            txtCode.Text = Value
            ' A value without exactly two dashes leaves the three fields as they were, and only
            ' txtCode takes the new text.
            fsuSetText(Value)
            fsuAddHandler()

        End Set
    End Property

    Public Property HasError() As Boolean

        Get
            ' Reading this property has side effects: it validates and updates the shown error.
            Call fsuValidate()
            Return mbHasError
        End Get
        Set(ByVal Value As Boolean)
            mbHasError = Value
        End Set

    End Property

    Public Property IconAlignment() As System.Windows.Forms.ErrorIconAlignment
        Get
            Return moIconAlignment
        End Get
        Set(ByVal Value As ErrorIconAlignment)
            moIconAlignment = Value
            erpShowError.SetIconAlignment(Me, moIconAlignment)
        End Set
    End Property

    Private Sub txtCode_TextChanged_Handler(ByVal sender As Object, _
           ByVal e As System.EventArgs)

        Try
            ' Any text change clears a shown error, which then returns only on the next
            ' validation.
            Call fsuShowError("")

            RaiseEvent TextChanged(sender, e)

        Catch ex As Exception
            Call ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub txtCode_Validating_Handler(ByVal sender As Object, _
             ByVal e As CancelEventArgs)
        Try
            Call MyBase.OnValidating(e)

        Catch ex As Exception
            Call ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub txtCode_Validated_Handler(ByVal sender As Object, _
                 ByVal e As System.EventArgs)
        Try
            Call fsuValidate()
            ' Validation runs before the event is raised, so listeners see the current error
            ' state.
            RaiseEvent Validated(sender, e)
        Catch ex As Exception
            Call ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub jmeCode_TextChanged_Handler(ByVal sender As Object, _
            ByVal e As System.EventArgs)
        Try
            Call fsuShowError("")
            ' Assigning txtCode fires txtCode_TextChanged_Handler, which raises this control's
            ' TextChanged. Fields "12", " 34 " and "56" give "12-34-56".
            txtCode.Text = ffnGetText()

        Catch ex As Exception
            Call ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub fsuAddHandler()
        ' Removing first keeps repeated calls from stacking duplicate subscriptions, so each
        ' handler stays attached at most once.
        fsuRemoveHandler()
        AddHandler txtCode.TextChanged, AddressOf txtCode_TextChanged_Handler
        AddHandler MyBase.Validated, AddressOf txtCode_Validated_Handler
        AddHandler jmeCode1.TextChanged, AddressOf jmeCode_TextChanged_Handler
        AddHandler jmeCode2.TextChanged, AddressOf jmeCode_TextChanged_Handler
        AddHandler jmeCode3.TextChanged, AddressOf jmeCode_TextChanged_Handler
    End Sub

    Private Sub fsuRemoveHandler()
        ' Removing a handler that is not attached has no effect, so this is safe to call in any
        ' state.
        RemoveHandler txtCode.TextChanged, AddressOf txtCode_TextChanged_Handler
        RemoveHandler MyBase.Validated, AddressOf txtCode_Validated_Handler
        RemoveHandler jmeCode1.TextChanged, AddressOf jmeCode_TextChanged_Handler
        RemoveHandler jmeCode2.TextChanged, AddressOf jmeCode_TextChanged_Handler
        RemoveHandler jmeCode3.TextChanged, AddressOf jmeCode_TextChanged_Handler
    End Sub

    Private Sub fsuSetBackColor()
        ' Read-only takes precedence over mandatory when choosing the color.
        If mbReadOnly = True Then
            jmeCode1.BackColor = GobalConst.kgoFieldColorReadOnly
            jmeCode2.BackColor = GobalConst.kgoFieldColorReadOnly
            jmeCode3.BackColor = GobalConst.kgoFieldColorReadOnly
        Else
            If mbMandatory = True Then
                jmeCode1.BackColor = GobalConst.kgoFieldColorMandatory
                jmeCode2.BackColor = GobalConst.kgoFieldColorMandatory
                jmeCode3.BackColor = GobalConst.kgoFieldColorMandatory
            Else
                jmeCode1.BackColor = GobalConst.kgoFieldColorNormal
                jmeCode2.BackColor = GobalConst.kgoFieldColorNormal
                jmeCode3.BackColor = GobalConst.kgoFieldColorNormal
            End If
        End If
    End Sub

    Private Sub fsuSetReadOnly()
        jmeCode1.ReadOnly = mbReadOnly
        jmeCode2.ReadOnly = mbReadOnly
        jmeCode3.ReadOnly = mbReadOnly
    End Sub

    Private Sub fsuSetTabStop()
        ' Read-only fields drop out of the tab order.
        jmeCode1.TabStop = Not mbReadOnly
        jmeCode2.TabStop = Not mbReadOnly
        jmeCode3.TabStop = Not mbReadOnly
    End Sub

    Private Sub fsuValidate()
        ' A read-only control never reports an error, whatever its fields hold.
        If mbReadOnly = True Then
            Call fsuShowError("")
            Return
        End If

        ' Checked before the mandatory rule, and reported when any of the three fields fails
        ' IsTextValid.
        If jmeCode1.IsTextValid = False OrElse _
        jmeCode2.IsTextValid = False OrElse jmeCode3.IsTextValid = False Then
            Call fsuShowError(MsgText.GetText("INVALID", "", ""))
            Return
        End If

        ' Blank is judged after Trim. With Mandatory set, fields "12", "  " and "56" give the
        ' MANDATORY message.
        If mbMandatory = True Then

            If Trim(jmeCode1.Text) = "" OrElse _
            Trim(jmeCode2.Text) = "" OrElse Trim(jmeCode3.Text) = "" Then
                Call fsuShowError(MsgText.GetText("MANDATORY", "", ""))
                Return
            End If
        End If
        Call fsuShowError("")

    End Sub

    Private Sub fsuShowError(ByVal asErrorText As String)
        erpShowError.SetError(Me, asErrorText)
        ' VB string comparison treats Nothing as equal to "", so Nothing also clears the error and
        ' the flag.
        If asErrorText = "" Then
            mbHasError = False
        Else
            mbHasError = True
        End If

    End Sub

    Private Sub fsuSetText(ByVal asValue As String)
        Dim lsaArr() As String = Split(asValue, "-")
        ' Only exactly three parts are accepted. "12-34" has upper bound 1 and "1-2-3-4" has upper
        ' bound 3, so both are ignored.
        If lsaArr.GetUpperBound(0) = 2 Then
            jmeCode1.Text = lsaArr(0)
            jmeCode2.Text = lsaArr(1)
            jmeCode3.Text = lsaArr(2)
        End If
    End Sub
    Private Function ffnGetText() As String
        ' The two dashes are always present, so three empty fields give "--".
        Return Trim(jmeCode1.Text) & "-" & Trim(jmeCode2.Text) & _
        "-" & Trim(jmeCode3.Text)
    End Function


    Public Sub SetCustomError(ByVal asErrorText As String)
        ' The text stays until the next validation or text change replaces it.
        fsuShowError(asErrorText)

    End Sub
    Public Sub SetText(ByVal aText As Object)
        fsuRemoveHandler()
        ' DBNull becomes Nothing for Text, but the raw aText, including DBNull, is written back to
        ' the bound field.
        If IsDBNull(aText) = True Then
            Text = Nothing
        Else
            Text = CType(aText, String)
        End If
        If Me.DataBindings.Count > 0 Then
            Dim lodrv As DataRowView
            ' The first binding's DataSource must be a DataRowView, otherwise CType throws
            ' InvalidCastException.
            lodrv = CType(Me.DataBindings(0).DataSource, DataRowView)
            lodrv(Me.DataBindings(0).BindingMemberInfo.BindingField) = aText
        End If
        fsuAddHandler()
    End Sub
End Class
End Namespace
