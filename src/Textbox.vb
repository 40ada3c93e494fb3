Option Explicit On 
Option Strict On

Imports Library
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Steema.TeeChart

Namespace CustomControls
Public Class Textbox

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region " Declarations "

    Private mbMandatory As Boolean
    Private mbHasError As Boolean
    Private miValidationLogic As EnumValidationLogic
    Private moIconAlignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight


#End Region

#Region " Custom Properties "
    ' let or get the mandatory status of the control
    ' to determine the mandatory status of the control or to set it to be mandatory
    Public Property Mandatory() As Boolean
        Get
            Return mbMandatory
        End Get
        Set(ByVal Value As Boolean)
            mbMandatory = Value
            fsuSetBackColor()
        End Set
    End Property


    ''' <summary>
    ''' Reading HasError reruns the mandatory check first, so the result follows the current text
    ''' and read-only state, and any error set through SetCustomError is replaced by that check.
    ''' </summary>
    Public Property HasError() As Boolean
        Get
            fsuValidate()
            Return mbHasError
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ' this flage is used to get or set information about what type of validation should be applied to the control
    Public Property ValidationLogic() As EnumValidationLogic
        Get
            Return miValidationLogic
        End Get

        Set(ByVal Value As EnumValidationLogic)
            miValidationLogic = Value

        End Set
    End Property

    ''' <summary>
    ''' Both providers get the same alignment so their icons share one position.
    ''' </summary>
    Public Property IconAlignment() As ErrorIconAlignment
        Get
            IconAlignment = moIconAlignment
        End Get
        Set(ByVal Value As ErrorIconAlignment)
            moIconAlignment = Value
            erpShowMandatory.SetIconAlignment(Me, moIconAlignment)
            erpShowError.SetIconAlignment(Me, moIconAlignment)
        End Set
    End Property

#End Region

#Region " General Subs "

    Private Sub CustomTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating
        fsuValidate()

    End Sub

    Private Sub Textbox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        ' Text is copied into the tooltip only when no password character masks it, so masked
        ' input is not revealed on hover.
        If PasswordChar = ChrW(0) AndAlso Not UseSystemPasswordChar Then
            ' reset the tooltip
            ToolTip1.SetToolTip(Me, Me.Text)
        End If
    End Sub

#End Region

#Region " General Functions "

    ''' <summary>
    ''' Read-only wins over mandatory, so a mandatory read-only field gets the read-only colour.
    ''' </summary>
    Private Sub fsuSetBackColor()
        If Me.ReadOnly Then
            Me.BackColor = GobalConst.kgoFieldColorReadOnly
        Else
            If mbMandatory Then
                Me.BackColor = GobalConst.kgoFieldColorMandatory
            Else
                Me.BackColor = GobalConst.kgoFieldColorNormal
            End If
        End If
    End Sub


    ''' <summary>
    ''' Read-only fields are also taken out of the tab order.
    ''' </summary>
    Private Sub Textbox_ReadOnlyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReadOnlyChanged
        fsuSetBackColor()
        Me.TabStop = Not Me.ReadOnly
    End Sub


    ''' <summary>
    ''' Read-only always clears the error. Text of only spaces counts as empty because it is trimmed
    ''' before the mandatory test.
    ''' </summary>
    Private Sub fsuValidate()
        'if the control is not editable then don't do anything
        If Me.ReadOnly Then
            fsuShowError("")

            'check if control is mandatory
        ElseIf (mbMandatory And (Trim(Me.Text) = "")) Then
            fsuShowError(MsgText.GetText("MANDATORY", "", ""))

        Else
            fsuShowError("")
        End If
    End Sub

#End Region

#Region " additional Functions "

    Public Sub SetCustomError(ByVal asErrorText As String)
        fsuShowError(asErrorText)
    End Sub

    ''' <summary>
    ''' DBNull shows as empty text, but the original value, DBNull included, is written to the field
    ''' of the first binding. That binding's DataSource must be a DataRowView.
    ''' </summary>
    Public Sub SetText(ByVal aText As Object)
        If IsDBNull(aText) Then
            Me.Text = Nothing
        Else
            Me.Text = CType(aText, String)
        End If
        If MyBase.DataBindings.Count > 0 Then
            CType(Me.DataBindings(0).DataSource, DataRowView).Item(Me.DataBindings(0).BindingMemberInfo.BindingField) = aText
        End If

    End Sub

    ' THE following is used to display an error
    Private Sub fsuShowError(ByVal asErrorText As String)
        erpShowError.SetError(Me, asErrorText)

        If asErrorText = "" Then
            mbHasError = False
        Else
            mbHasError = True
        End If

    End Sub
#End Region

#Region " Mouse Events "
    Private Sub Textbox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
    End Sub

    Private Sub Textbox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
    End Sub

#End Region


End Class
End Namespace
