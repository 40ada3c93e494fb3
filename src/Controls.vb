Namespace CustomControls

Partial Public Class TreeView
	Inherits System.Windows.Forms.TreeView

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		AddHandler MouseMove, AddressOf MouseMove_Handler
	End Sub

	Private Sub MouseMove_Handler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		Dim loNode As CustomControls.TreeNode = GetNodeAt(e.X, e.Y)
		' A node built from its own data has no oNode and carries the flags itself.
		If loNode IsNot Nothing AndAlso loNode.oNode Is Nothing Then
			Cursor = If(loNode.IsNode AndAlso (Not Library.AccessRight.Enabled OrElse (loNode.IsGranted AndAlso loNode.IsEnable)), Cursors.Hand, Cursors.Default)
		' Non-item nodes get the default pointer before any access check, so headings never show a
		' hand.
		ElseIf loNode Is Nothing OrElse Not loNode.oNode.IsNode Then
			Cursor = Cursors.Default
		ElseIf Not Library.AccessRight.Enabled Then
			Cursor = Cursors.Hand
		ElseIf loNode.oNode.IsGranted AndAlso loNode.oNode.IsEnable Then
			Cursor = Cursors.Hand
		Else
			Cursor = Cursors.Default
		End If
	End Sub

End Class

Public Class TreeNode
	Inherits System.Windows.Forms.TreeNode

	Private msCode As String
	Private msName As String
	Private msGroupCode As String
	Private msParentCode As String
	Private miSeqNum As Integer
	Private msFormName As String
	Private msInstanceName As String
	Private mbIsNode As Boolean
	Private msNodeNature As String
	Private mbIsGranted As Boolean
	Private mbIsEnable As Boolean
	Private moNode As oNode

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	''' <summary>
	''' Only the oNode is kept here; code, name, sequence and flags stay at their defaults.
	''' </summary>
	Sub New(ByVal aoNode As oNode)
		moNode = aoNode
	End Sub

	Public Sub New(ByVal aText As String, ByVal aImageIndex As Integer, ByVal aSelectedImageIndex As Integer, _
								ByVal aCode As String, ByVal aName As String, ByVal aGroupCode As String, _
								ByVal aParentCode As String, ByVal aSeqNum As String, ByVal aFormName As String, _
								ByVal aInstanceName As String, ByVal aIsNode As Boolean, ByVal aNodeNature As String, _
								ByVal aIsGranted As Boolean, ByVal aIsEnable As Boolean)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Me.Text = aText
		Me.ImageIndex = aImageIndex
		Me.SelectedImageIndex = aSelectedImageIndex
		' Code, group code and parent code are trimmed here and in their setters, so they hold no
		' leading or trailing spaces; name, form name and instance name keep theirs.
		msCode = Trim(aCode)
		msName = aName
		msGroupCode = Trim(aGroupCode)
		msParentCode = Trim(aParentCode)
		' The sequence arrives as text; CInt throws on empty or non-numeric text and rounds halves
		' to even, so "2.5" gives 2.
		miSeqNum = CInt(aSeqNum)
		msFormName = aFormName
		msInstanceName = aInstanceName
		mbIsNode = aIsNode
		msNodeNature = aNodeNature
		mbIsGranted = aIsGranted
		mbIsEnable = aIsEnable

	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

	Public Property Code() As String
		Get
			Return msCode
		End Get
		Set(ByVal Value As String)
			msCode = Trim(Value)
		End Set
	End Property

	Public Property Name() As String
		Get
			Return msName
		End Get
		Set(ByVal Value As String)
			msName = Value
		End Set
	End Property

	Public Property GroupCode() As String
		Get
			Return msGroupCode
		End Get
		Set(ByVal Value As String)
			msGroupCode = Trim(Value)
		End Set
	End Property

	Public Property ParentCode() As String
		Get
			Return msParentCode
		End Get
		Set(ByVal Value As String)
			msParentCode = Trim(Value)
		End Set
	End Property

	Public Property SeqNum() As Integer
		Get
			Return miSeqNum
		End Get
		Set(ByVal Value As Integer)
			miSeqNum = Value
		End Set
	End Property

	Public Property IsNode() As Boolean
		Get
			Return mbIsNode
		End Get
		Set(ByVal Value As Boolean)
			mbIsNode = Value
		End Set
	End Property

	Public Property NodeNature() As String
		Get
			Return msNodeNature
		End Get
		Set(ByVal Value As String)
			msNodeNature = Value
		End Set
	End Property

	Public Property IsGranted() As Boolean
		Get
			Return mbIsGranted
		End Get
		Set(ByVal Value As Boolean)
			mbIsGranted = Value
		End Set
	End Property

	Public Property FormName() As String
		Get
			Return msFormName
		End Get
		Set(ByVal Value As String)
			msFormName = Value
		End Set
	End Property

	Public Property InstanceName() As String
		Get
			Return msInstanceName
		End Get
		Set(ByVal Value As String)
			msInstanceName = Value
		End Set
	End Property

	Public Property IsEnable() As Boolean
		Get
			Return mbIsEnable
		End Get
		Set(ByVal Value As Boolean)
			mbIsEnable = Value
		End Set
	End Property

	''' <summary>
	''' The mouse handler reads its flags from this object when there is one, else from this node's
	''' own IsNode, IsGranted and IsEnable properties.
	''' </summary>
	Public ReadOnly Property oNode() As oNode
		Get
			Return moNode
		End Get
	End Property

End Class

End Namespace
