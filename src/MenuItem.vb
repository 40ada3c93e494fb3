' A Windows Forms menu item that also carries menu metadata: codes, group and parent codes, a
' sequence number, form and instance names, node flags, and granted and enable flags. It can be
' built empty, from an oNode, which it only stores, or from a full argument list that also sets
' the caption. Code, GroupCode and ParentCode are trimmed only through their property setters. The
' full constructor writes the fields directly, so its values keep their spaces.
Option Strict On
Option Explicit On
Imports System.ComponentModel

Namespace CustomControls
    Public Class MenuItem
        Inherits System.Windows.Forms.MenuItem

#Region " Windows Form Designer generated code "

        ''' <summary>
        ''' Set only by the oNode constructor and exposed through the read-only oNode property.
        ''' Otherwise it is Nothing.
        ''' </summary>
        Private moNode As oNode

        ' Class property variable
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


        ''' <summary>
        ''' Code, GroupCode and ParentCode trim on assignment. Name, FormName, InstanceName and
        ''' NodeNature store values as given.
        ''' </summary>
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
        ''' <summary>
        ''' No range check is applied, so any Integer, including negatives, is kept.
        ''' </summary>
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
        ''' <summary>
        ''' Stored only; nothing in this class reads it to change the item's own Enabled or Visible
        ''' state.
        ''' </summary>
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
        ''' <summary>
        ''' Independent of the base MenuItem.Enabled property. Setting one does not change the
        ''' other.
        ''' </summary>
        Public Property IsEnable() As Boolean
            Get
                Return mbIsEnable
            End Get
            Set(ByVal Value As Boolean)
                mbIsEnable = Value
            End Set
        End Property
        Public ReadOnly Property oNode() As oNode
            Get
                Return moNode
            End Get
        End Property

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub
        ''' <summary>
        ''' InitializeComponent is not called here, so components stays Nothing, and every metadata
        ''' field keeps its default of Nothing, 0 or False.
        ''' </summary>
        Public Sub New(ByVal aoNode As oNode)
            moNode = aoNode
        End Sub
        ''' <summary>
        ''' All fields are assigned directly, bypassing the trimming setters. An aCode of " A1 " is
        ''' stored as " A1 ", while assigning Code later would store "A1".
        ''' </summary>
        Public Sub New(ByVal aText As String, ByVal aCode As String, ByVal aName As String, ByVal aGroupCode As String, ByVal aParentCode As String, ByVal aSeqNum As Integer, ByVal aFormName As String, ByVal aInstanceName As String, ByVal aIsNode As Boolean, ByVal aNodeNature As String, ByVal aIsGranted As Boolean, ByVal aIsEnable As Boolean)

            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            MyBase.Text = aText
            msCode = aCode
            msName = aName
            msGroupCode = aGroupCode
            msParentCode = aParentCode
            miSeqNum = aSeqNum
            msFormName = aFormName
            msInstanceName = aInstanceName
            mbIsNode = aIsNode
            ' The only property call in this constructor. Its setter does no transformation, so
            ' the result matches a direct field assignment.
            NodeNature = aNodeNature
            mbIsGranted = aIsGranted
            mbIsEnable = aIsEnable

        End Sub

        'MenuItem overrides dispose so that the component list is cleaned up.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                ' components exists only after InitializeComponent, so an item built from an oNode
                ' reaches Dispose with it still Nothing.
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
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

    End Class
End Namespace
