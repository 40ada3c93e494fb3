' A base form that, on load, fills blank Tag values with the instance tag and then asks each
' recognised control for its caption. It also counts controls that report errors when asked. Both
' passes walk the control tree depth-first, handling children before their parent, and choose the
' action by the control's short type name. Tags are filled before captions because LoadCaption
' uses the Tag as one lookup key. HasError resets miErrorCount, lets the recursive fsuValidate add
' one for each control reporting an error, and answers True when the count is above zero.
Option Explicit On 

Imports System.Windows.Forms
Imports Janus.Windows.ButtonBar
Imports Janus.Windows.ExplorerBar
Imports Janus.Windows.GridEX
Imports Janus.Windows.Schedule
Imports Janus.Windows.TimeLine

Namespace CustomControls
Public Class Form

    ''' <summary>
    ''' This is a shared tally written by fsuValidate(Control). HasError sets it to zero before each
    ''' pass, so it counts only the current check.
    ''' </summary>
    Private miErrorCount As Integer = 0
    ''' <summary>
    ''' When False, Form_Load leaves all tags and captions as designed.
    ''' </summary>
    Private mbFillCaption As Boolean = True
    ''' <summary>
    ''' This tag is given to each handled control whose own Tag is empty. It is empty by default, so
    ''' unset tags stay empty unless it is set.
    ''' </summary>
    Private msInstanceTag As String = ""

	Public Sub New()
		MyBase.New()

		' The busy cursor shows while the designer-generated controls are built.
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	''' <summary>
	''' Form_Load reads this once, so it must be set before the form loads to have any effect.
	''' </summary>
	Public Property InstanceTag() As String
		Get
			InstanceTag = msInstanceTag
		End Get
		Set(ByVal Value As String)
			msInstanceTag = Value
		End Set
	End Property

	''' <summary>
	''' Like InstanceTag, this is read only in Form_Load, so changes after loading do nothing.
	''' </summary>
	Public Property FillCaption() As Boolean
		Get
			FillCaption = mbFillCaption
		End Get
		Set(ByVal Value As Boolean)
			mbFillCaption = Value
		End Set
	End Property

	'Purpose : Load form with correct CtrlLbl.Caption.
	Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Both passes cover the whole tree. Running them the other way round would look up
		' captions before blank tags are filled.
		If mbFillCaption Then
			fsuFillTag(Me, msInstanceTag)
			fsuFillCaption(Me)
		End If
	End Sub

	'fill missing tag with instancetag
	Private Sub fsuFillTag(ByVal aoControl As Control, ByVal asTag As String)
		Dim loControl As Control

		'recurse controls collection
		For Each loControl In aoControl.Controls
			' Children are tagged first and each one gets asTag itself, not its parent's tag.
			fsuFillTag(loControl, asTag)
		Next loControl

		'Add caption
		Try
            ' Only the listed type names are tagged. Other controls keep their Tag, but their
            ' children were still visited above.
            Select Case aoControl.GetType().Name
                Case "Button"
                    Dim loCtrl As Button
                    ' If aoControl is not the class used in this cast, CType throws
                    ' InvalidCastException and the Catch below ends this call quietly. Because
                    ' children were handled first, only this control is skipped.
                    loCtrl = CType(aoControl, Button)
                    ' An empty tag takes asTag, and a non-empty tag is kept as it is.
                    loCtrl.Tag = IIf(loCtrl.Tag = "", asTag, loCtrl.Tag)
                    loCtrl = Nothing
                Case "ButtonBar"
                    Dim loCtrl As ButtonBar
                    loCtrl = CType(aoControl, ButtonBar)
                    loCtrl.Tag = IIf(loCtrl.Tag = "", asTag, loCtrl.Tag)
                    loCtrl = Nothing
                Case "CheckBox"
                    Dim loCtrl As CheckBox
                    loCtrl = CType(aoControl, CheckBox)
                    loCtrl.Tag = IIf(loCtrl.Tag = "", asTag, loCtrl.Tag)
                    loCtrl = Nothing
                Case "Label"
                    Dim loCtrl As Label
                    loCtrl = CType(aoControl, Label)
                    loCtrl.Tag = IIf(loCtrl.Tag = "", asTag, loCtrl.Tag)
                    loCtrl = Nothing
                Case "GroupBox"
                    Dim loCtrl As GroupBox
                    loCtrl = CType(aoControl, GroupBox)
                    loCtrl.Tag = IIf(loCtrl.Tag = "", asTag, loCtrl.Tag)
                    loCtrl = Nothing
                Case "RadioButton"
                    Dim loCtrl As RadioButton
                    loCtrl = CType(aoControl, RadioButton)
                    loCtrl.Tag = IIf(loCtrl.Tag = "", asTag, loCtrl.Tag)
                    loCtrl = Nothing
                Case "TabControl"
                    Dim loCtrl As TabControl
                    loCtrl = CType(aoControl, TabControl)
                    loCtrl.Tag = IIf(loCtrl.Tag = "", asTag, loCtrl.Tag)
                    loCtrl = Nothing
                ' This case is reached only when no earlier case matched. The type name is
                ' compared with the containing form's Name, which matches for the form itself when
                ' the form is named after its class, as designer-created forms are.
                Case aoControl.FindForm().Name
                    Dim loCtrl As Form
                    loCtrl = CType(aoControl, Form)
                    loCtrl.Tag = IIf(loCtrl.Tag = "", asTag, loCtrl.Tag)
                    loCtrl = Nothing
            End Select
		Catch eException As InvalidCastException

		End Try
	End Sub

	Private Sub fsuFillCaption(ByVal aoControl As Control)
		Dim loControl As Control
        Dim lsName As String

		'recurse controls collection
		For Each loControl In aoControl.Controls
			fsuFillCaption(loControl)
		Next loControl

		'Add caption
		Try
            ' Only these type names get a caption. Since children were handled above, a failed
            ' cast below skips only this control's caption.
            lsName = aoControl.GetType().Name
            Select Case lsName
                Case "Button"
                    Dim loCtrl As Button
                    loCtrl = CType(aoControl, Button)
                    ' Each custom control's LoadCaption reads the Tag that fsuFillTag has just
                    ' filled.
                    loCtrl.LoadCaption()
                    loCtrl = Nothing
                Case "ButtonBar"
                    Dim loCtrl As ButtonBar
                    loCtrl = CType(aoControl, ButtonBar)
                    loCtrl.LoadCaption()
                    loCtrl = Nothing
                Case "CheckBox"
                    Dim loCtrl As CheckBox
                    loCtrl = CType(aoControl, CheckBox)
                    loCtrl.LoadCaption()
                    loCtrl = Nothing
                Case "Label"
                    Dim loCtrl As Label
                    loCtrl = CType(aoControl, Label)
                    loCtrl.LoadCaption()
                    loCtrl = Nothing
                Case "GroupBox"
                    Dim loCtrl As GroupBox
                    loCtrl = CType(aoControl, GroupBox)
                    loCtrl.LoadCaption()
                    loCtrl = Nothing
                Case "RadioButton"
                    Dim loCtrl As RadioButton
                    loCtrl = CType(aoControl, RadioButton)
                    loCtrl.LoadCaption()
                    loCtrl = Nothing
                Case "TabControl"
                    Dim loCtrl As TabControl
                    loCtrl = CType(aoControl, TabControl)
                    loCtrl.LoadCaption()
                    loCtrl = Nothing
                    'forms
                Case aoControl.FindForm().Name
                    ' For the form itself, this sets the title text from the caption library.
                    Dim loCtrl As Form
                    loCtrl = CType(aoControl, Form)
                    loCtrl.LoadCaption()
                    loCtrl = Nothing

            End Select
		Catch eException As InvalidCastException

		End Try
	End Sub

	Public Sub LoadCaption()
		' For a form, FindForm returns the form itself, so the form's name, Tag and Name are the
		' lookup keys.
		Me.Text = Library.CtrlLbl.GetCaption(Me.FindForm.Name, CStr(Me.Tag), Me.Name, Library.EnumEmptyCaptionBehaviour.ecbWithName)
	End Sub

	 'Purpose : Loop thru the contol collection of the form and validate child
	'          Only checks for Mandatory, does not check database constraints
	Private Sub fsuValidate(ByVal aoControl As Control)
		Dim loControl As Control
        Dim lsName As String

		'recurse controls collection
		For Each loControl In aoControl.Controls
			fsuValidate(loControl)
		Next loControl

        'Validate data
		Try
            ' Matching is on the exact short type name, so a control is counted only when its
            ' class name is one of these. A matched control that is not the referenced class fails
            ' the cast and is skipped by the catch.
            lsName = aoControl.GetType().Name
            Select Case lsName
                Case "MultiColumnCombo"
                    Dim loCtrl As MultiColumnCombo
                    loCtrl = CType(aoControl, MultiColumnCombo)
                    ' Each control reporting an error adds one. Every control in the tree is
                    ' visited, so the result is a total: two controls with errors give 2.
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "Textbox"
                    Dim loCtrl As Textbox
                    loCtrl = CType(aoControl, Textbox)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "NumericEdit"
                    Dim loCtrl As NumericEdit
                    loCtrl = CType(aoControl, NumericEdit)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "CalendarCombo"
                    Dim loCtrl As CalendarCombo
                    loCtrl = CType(aoControl, CalendarCombo)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "MaskedEdit"
                    Dim loCtrl As MaskedEdit
                    loCtrl = CType(aoControl, MaskedEdit)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "MaskedEdita"
                    Dim loCtrl As MaskedEdita
                    loCtrl = CType(aoControl, MaskedEdita)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "TextboxCombo"
                    Dim loCtrl As TextboxCombo
                    loCtrl = CType(aoControl, TextboxCombo)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "TCombo"
                    Dim loCtrl As TCombo
                    loCtrl = CType(aoControl, TCombo)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
            End Select
		Catch eException As InvalidCastException

		End Try
	End Sub

	'this routine will store the error count into miErrorCount

	Private Sub fsuValidate()
		Dim loControl As Control
        Dim sName As String

		Call Library.App.SetErrorMsgPanel("")
		loControl = Me.GetNextControl(Me, True)

		Do While Not loControl Is Nothing And miErrorCount = 0
            sName = loControl.GetType().ToString()
            Select Case sName
                Case "CustomControls.Textbox"
                    Dim loCtrl As CustomControls.Textbox
                    loCtrl = CType(loControl, CustomControls.Textbox)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "CustomControls.MultiColumnCombo"
                    Dim loCtrl As CustomControls.MultiColumnCombo
                    loCtrl = CType(loControl, CustomControls.MultiColumnCombo)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "CustomControls.NumericEdit"
                    Dim loCtrl As CustomControls.NumericEdit
                    loCtrl = CType(loControl, CustomControls.NumericEdit)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "CustomControls.CalendarCombo"
                    Dim loCtrl As CustomControls.CalendarCombo
                    loCtrl = CType(loControl, CustomControls.CalendarCombo)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "CustomControls.MaskedEdit"
                    Dim loCtrl As CustomControls.MaskedEdit
                    loCtrl = CType(loControl, CustomControls.MaskedEdit)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "CustomControls.MaskedEdita"
                    Dim loCtrl As CustomControls.MaskedEdita
                    loCtrl = CType(loControl, CustomControls.MaskedEdita)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "CustomControls.TextboxCombo"
                    Dim loCtrl As CustomControls.TextboxCombo
                    loCtrl = CType(loControl, CustomControls.TextboxCombo)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "CustomControls.RadioButton"
                    Dim loCtrl As CustomControls.RadioButton
                    loCtrl = CType(loControl, CustomControls.RadioButton)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
                Case "CustomControls.CheckBox"
                    Dim loCtrl As CustomControls.CheckBox
                    loCtrl = CType(loControl, CustomControls.CheckBox)
                    If loCtrl.HasError = True Then miErrorCount += 1
                    loCtrl = Nothing
            End Select
			loControl = Me.GetNextControl(loControl, True)
		Loop
	End Sub

	Public Function HasError() As Boolean
		'loop for each control in form and display any mandatory errors
		miErrorCount = 0
		' Starting at the form, the recursive overload visits every control before the count is
		' examined.
		Call Me.fsuValidate(Me)
		' Any count above zero means at least one control reported an error.
		If miErrorCount > 0 Then
			HasError = True
		Else
			HasError = False
		End If
	End Function

	Private Sub Form_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
	End Sub

End Class
End Namespace
