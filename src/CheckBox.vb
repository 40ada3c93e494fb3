' A check box that can be made mandatory or read-only and shows its validation result through an
' error provider. Both the Validating event and the HasError property run fsuValidate, which
' always ends in fsuShowError, so the error icon and mbHasError stay in step. In debug mode a
' right-click lets the caption be edited.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Windows.Forms

Namespace CustomControls
	Public Class CheckBox

		Private mbMandatory As Boolean
        Private moIconAlignment As System.Windows.Forms.ErrorIconAlignment = System.Windows.Forms.ErrorIconAlignment.MiddleRight
		Private mbReadOnly As Boolean
        Private mbHasError As Boolean

		Public Property Mandatory() As Boolean
			Get
				Mandatory = mbMandatory
			End Get
			Set(ByVal Value As Boolean)
				mbMandatory = Value
			End Set
		End Property

		Public Property IconAlignment() As System.Windows.Forms.ErrorIconAlignment
			Get
				IconAlignment = moIconAlignment
			End Get
			Set(ByVal Value As System.Windows.Forms.ErrorIconAlignment)
				moIconAlignment = Value
				' Both error providers get the alignment. The field's default reaches them only
				' through this setter.
				erpShowMandatory.SetIconAlignment(Me, moIconAlignment)
				erpShowError.SetIconAlignment(Me, moIconAlignment)
			End Set
		End Property

		Public Property Read_Only() As Boolean
			Get
				Read_Only = mbReadOnly
			End Get
			Set(ByVal Value As Boolean)
				mbReadOnly = Value
				' Read-only is shown by disabling the control. While this flag is set, fsuValidate
				' clears any error.
				Me.Enabled = Not Value
			End Set
		End Property

		Public ReadOnly Property HasError() As Boolean
			Get
				' Every read validates again, which refreshes the icon and replaces any custom
				' error text.
				Call fsuValidate()
				HasError = mbHasError
			End Get
		End Property

		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()
			' At design time the debug mouse handler is not attached, so it is added only at run
			' time.
			If System.ComponentModel.LicenseManager.UsageMode <> System.ComponentModel.LicenseUsageMode.Designtime Then
				fsuAddHandler()
			End If
			'Add any initialization after the InitializeComponent() call

		End Sub

		Public Sub LoadCaption()
			Me.Text = Library.CtrlLbl.GetCaption(Me.FindForm.Name, CStr(Me.Tag), Me.Name, Library.EnumEmptyCaptionBehaviour.ecbWithName)
		End Sub

		Private Sub CheckBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating
			fsuValidate()
		End Sub

		Private Sub fsuValidate()
			If mbReadOnly = True Then
				Call fsuShowError("")
			ElseIf mbMandatory And Me.Checked = False Then
				Call fsuShowError(Library.MsgText.GetText("MANDATORY", "", ""))
			Else
				Call fsuShowError("")
			End If
		End Sub
		Public Sub SetCustomError(ByVal asErrorText As String)
			Call fsuShowError(asErrorText)
		End Sub

		Public Sub SetChecked(ByVal aChecked As Boolean)
			Me.Checked = aChecked
			'if checkbox is bound to a datasource must update record
			If Me.DataBindings.Count > 0 Then
                ' The value is written straight into the bound row's column named by the first
                ' binding, so that binding's source must be a DataRowView.
                CType(Me.DataBindings(0).DataSource, DataRowView)(Me.DataBindings(0).BindingMemberInfo.BindingField) = aChecked
			End If
		End Sub

		Private Sub fsuShowError(ByVal asErrorText As String)
			Call erpShowError.SetError(Me, asErrorText)
			If asErrorText = "" Then
				mbHasError = False
			Else
				mbHasError = True
			End If
		End Sub

        Private Sub fsuAddHandler()
            'add mouse down handler only for Debug Mode
            If Library.App.DebugMode Then
                AddHandler Me.MouseDown, AddressOf CheckBox_MouseDown_Handler
            End If
        End Sub

        Private Sub CheckBox_MouseDown_Handler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            If e.Button = MouseButtons.Right Then
                If Not IsNothing(Library.App.MainReference) Then
                    ' The form's name and Tag, this control's name and its current caption go to
                    ' the main reference, and the text it returns becomes the caption.
                    Me.Text = Library.App.MainReference.LoadPopUpdateCtrlLbl(Me.FindForm.Name, Me.FindForm.Tag, Me.Name, Me.Text)
                End If
            End If
        End Sub
	End Class
End Namespace
