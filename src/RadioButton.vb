Option Explicit On 

Namespace CustomControls
Public Class RadioButton
    Inherits System.Windows.Forms.RadioButton


    Public Sub New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If System.ComponentModel.LicenseManager.UsageMode <> System.ComponentModel.LicenseUsageMode.Designtime Then
            Me.fsuAddHandler()
        End If

    End Sub

#Region " Definition of Control's Property "
    Dim mbMandatory As Boolean

    Public Property Mandatory() As Boolean
        Get
            Return mbMandatory
        End Get
        Set(ByVal Value As Boolean)
            mbMandatory = Value
        End Set
    End Property

    Dim moIconAlignment As System.Windows.Forms.ErrorIconAlignment = ErrorIconAlignment.MiddleRight

    Public Property IconAlignment() As System.Windows.Forms.ErrorIconAlignment
        Get
            Return moIconAlignment
        End Get
        Set(ByVal Value As System.Windows.Forms.ErrorIconAlignment)
            moIconAlignment = Value
            ' Both providers get the same alignment, so the mandatory icon and the error icon sit
            ' in the same place.
            erpShowMandatory.SetIconAlignment(Me, moIconAlignment)
            erpShowError.SetIconAlignment(Me, moIconAlignment)
        End Set
    End Property

    Dim mbReadOnly As Boolean

    ''' <summary>
    ''' Read-only disables the whole control, so it cannot be checked or focused, and validation
    ''' reports no error.
    ''' </summary>
    Public Property Read_Only() As Boolean
        Get
            Return mbReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mbReadOnly = Value

            'Enable  --> Editable
            'Disable --> Not Editable
            Me.Enabled = Not Value
        End Set
    End Property

    Dim mbHasError As Boolean

    Public ReadOnly Property HasError() As Boolean
        Get
            ' Each read re-runs validation, so the result follows the current Checked state and
            ' replaces any error set through SetCustomError.
            Call Me.fsuValidate()
            Return mbHasError
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Load Caption 
    ''' Description : For get label from page library that related to this screen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadCaption()
        'Display Data Load From Database
        Me.Text = Library.CtrlLbl.GetCaption(Me.FindForm().Name, Me.Tag, Me.Name, Library.EnumEmptyCaptionBehaviour.None)

    End Sub

#Region " Definition Control's Handle for Validating "
    Private Sub RadioButton_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        Call Me.fsuValidate()
    End Sub

    Private Sub fsuValidate()
        If mbReadOnly = True Then
            Call Me.fsuShowError("")
            Return
        End If

        'Mandatory Control
        If mbMandatory = True And Me.Checked = False Then
            Call Me.fsuShowError(Library.MsgText.GetText("MANDATORY", "", ""))
        Else
            Call Me.fsuShowError("")
        End If
    End Sub

    ''' <summary>
    ''' Set Checked value and Binding value 
    ''' </summary>
    ''' <param name="aChecked"></param>
    ''' <remarks>
    ''' This function used to set aChecked value to RadioButton.Checked property and Binding
    ''' </remarks>
    Public Sub SetChecked(ByVal aChecked As Boolean)
        Me.Checked = aChecked

        If Me.DataBindings.Count > 0 Then
            ' The value is written straight into the bound row. The first binding's DataSource
            ' must be a DataRowView, or the cast throws.
            CType(Me.DataBindings.Item(0).DataSource, System.Data.DataRowView).Item(Me.DataBindings.Item(0).BindingMemberInfo.BindingField) = aChecked
        End If
    End Sub

    Private Sub fsuShowError(ByVal asErrorText As String)
        Me.erpShowError.SetError(Me, asErrorText)
        ' Empty text means no error; any other text sets HasError.
        If asErrorText = "" Then
            mbHasError = False
        Else
            mbHasError = True
        End If
    End Sub

    ''' <summary>
    ''' The custom error lasts only until the next validation, which overwrites it.
    ''' </summary>
    Public Sub SetCustomError(ByVal asErrorText As String)
        Call Me.fsuShowError(asErrorText)
    End Sub

#End Region

#Region " Definition Control's Handle for Development test "
    Private Sub fsuAddHandler()
        ' DebugMode is read once, at construction; changing it later neither adds nor removes the
        ' handler.
        If Library.App.DebugMode = True Then
            AddHandler Me.MouseDown, AddressOf RadioButton_MouseDown_Handler
        End If
    End Sub

    Private Sub RadioButton_MouseDown_Handler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        '------------------------------------------------------------------------------------
        ' Add handler for mouse right key 
        '------------------------------------------------------------------------------------
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Without a main reference, a right-click does nothing.
            If Not IsNothing(Library.App.MainReference) Then
                '------------------------------------------------------------------------------------
                ' Show Language Tool when right key pressing on the controls
                '------------------------------------------------------------------------------------
                ' The caption returned by the language tool replaces the text at once.
                Me.Text = Library.App.MainReference.LoadPopUpdateCtrlLbl(Me.FindForm.Name, Me.FindForm.Tag, Me.Name, Me.Text)
            End If
        End If

    End Sub
#End Region
End Class
End Namespace
