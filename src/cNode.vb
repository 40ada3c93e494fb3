' Builds a menu and tree hierarchy from code-keyed entries and applies access rights to it. Each
' oNode keeps its own TreeNode and MenuItem and a SubNodes collection of children, so the cNode
' collections form a tree. Setting IsGranted changes the node's menu enabled state and tree icons.
' cNode finds nodes by code through a depth-first recursive search. GrantAccessRight walks the
' whole tree and sets IsGranted on each entry from its NodeNature and the library access-right
' checks. A node starts ungranted when built, so GrantAccessRight must run before menus reflect
' real permissions.
Imports library.Connection
Imports System
Imports System.data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace CustomControls
    Public Class oNode
        Private mCode As String
        Private mName As String
        Private mNodeNature As String
        Private mIsNode As Boolean
        Private mHotKey As String
        Private mFormName As String
        Private mInstanceName As String
        Private mIsEnable As Boolean
        Private mIsGranted As Boolean
        Private mTreeNode As New TreeNode(Me)
        Private mMenuItem As New MenuItem(Me)
        ''' <summary>
        ''' Child entries of this node; both recursive walks in cNode descend through this
        ''' collection.
        ''' </summary>
        Public SubNodes As New cNode

        ReadOnly Property Code() As String
            Get
                Code = mCode
            End Get
        End Property

        ReadOnly Property Name() As String
            Get
                Name = mName
            End Get
        End Property

        ReadOnly Property NodeNature() As String
            Get
                NodeNature = mNodeNature
            End Get
        End Property

        ReadOnly Property IsNode() As Boolean
            Get
                IsNode = mIsNode
            End Get
        End Property

        ReadOnly Property HotKey() As String
            Get
                HotKey = mHotKey
            End Get
        End Property

        ReadOnly Property FormName() As String
            Get
                FormName = mFormName
            End Get
        End Property

        ReadOnly Property InstanceName() As String
            Get
                InstanceName = mInstanceName
            End Get
        End Property

        ReadOnly Property IsEnable() As Boolean
            Get
                IsEnable = mIsEnable
            End Get
        End Property

        Property IsGranted() As Boolean
            Get
                IsGranted = mIsGranted
            End Get
            Set(ByVal Value As Boolean)
                mIsGranted = Value
                If mIsNode Then
                    ' A leaf is usable only when it was created enabled and has also been granted;
                    ' otherwise its menu item is disabled and both image indexes are 10.
                    If mIsEnable AndAlso mIsGranted Then
                        Me.MenuItem.Enabled = True
                        Me.TreeNode.ImageIndex = 9
                        Me.TreeNode.SelectedImageIndex = 11
                    Else
                        Me.MenuItem.Enabled = False
                        Me.TreeNode.ImageIndex = 10
                        Me.TreeNode.SelectedImageIndex = 10
                    End If
                Else
                    Me.MenuItem.Enabled = True
                    Me.TreeNode.ImageIndex = 7
                    Me.TreeNode.SelectedImageIndex = 8
                End If
            End Set
        End Property

        Public Property TreeNode() As TreeNode
            Get
                TreeNode = mTreeNode
            End Get
            Set(ByVal Value As TreeNode)
                mTreeNode = Value
            End Set
        End Property

        Public Property MenuItem() As MenuItem
            Get
                MenuItem = mMenuItem
            End Get
            Set(ByVal Value As MenuItem)
                mMenuItem = Value
            End Set
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Stores the descriptive values, sets the captions, and then applies the ungranted state
        ''' so the controls start with a consistent appearance.
        ''' </summary>
        Public Sub New(ByVal aCode As String, ByVal aName As String, ByVal aNodeNature As String, ByVal aIsNode As Boolean, ByVal aHotKey As String, ByVal aFormName As String, ByVal aInstanceName As String, ByVal aIsEnable As Boolean)
            mCode = aCode
            mName = aName
            mNodeNature = aNodeNature
            mIsNode = aIsNode
            mHotKey = aHotKey
            mFormName = aFormName
            mInstanceName = aInstanceName
            mIsEnable = aIsEnable
            Me.mTreeNode.Text = mName
            ' An ampersand marks a menu mnemonic, so name "Sales" with hot key "S" gives "Sales
            ' (&S)"; an empty hot key leaves the name alone.
            Me.mMenuItem.Text = mName + IIf(mHotKey = "", "", " (&" + mHotKey + ")")
            ' Assigning through the property runs its setter: a leaf starts disabled with image
            ' 10, and other entries start enabled with images 7 and 8.
            Me.IsGranted = False
        End Sub
    End Class

    Public Class cNode
        Inherits CollectionBase

        Public Sub Add(ByVal aNode As oNode)
            List.Add(aNode)
        End Sub

        Public Sub Remove(ByVal aNode As oNode)
            List.Remove(aNode)
        End Sub

        ''' <summary>
        ''' Searches every level of the tree, not only the top list; if no code matches, the result
        ''' is Nothing.
        ''' </summary>
        Public Function Find(ByVal aCode As String) As oNode
            Dim lFoundNode As oNode
            fsuSearch(Me, aCode, lFoundNode)
            Find = lFoundNode
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Integer) As oNode
            Get
                Item = CType(List.Item(Index), oNode)
            End Get
        End Property

        ''' <summary>
        ''' Starts the recursive grant pass at this collection's level.
        ''' </summary>
        Public Function GrantAccessRight()
            fsuSetAccessRight(Me)
        End Function

        ''' <summary>
        ''' Matches are checked before recursing into each child's subtree, and a match writes into
        ''' the ByRef argument.
        ''' </summary>
        Private Sub fsuSearch(ByVal aNodes As cNode, ByVal aCode As String, ByRef aFoundNode As oNode)
            Dim lCounter As Integer
            For lCounter = 0 To aNodes.List.Count - 1
                If CType(aNodes.List.Item(lCounter), oNode).Code = aCode Then
                    aFoundNode = CType(aNodes.List.Item(lCounter), oNode)
                    Exit For
                End If
                fsuSearch(CType(aNodes.List.Item(lCounter), oNode).SubNodes, aCode, aFoundNode)
            Next
        End Sub

        ''' <summary>
        ''' Entries with IsNode false are not changed, but their children are still visited.
        ''' </summary>
        Private Sub fsuSetAccessRight(ByVal aNodes As cNode)
            Dim lCounter As Integer
            Dim lNode As oNode
            For lCounter = 0 To aNodes.List.Count - 1
                lNode = CType(aNodes.List.Item(lCounter), oNode)
                If lNode.IsNode Then
                    Select Case lNode.NodeNature
                        ' Nature "1" is always granted. Natures "2" and "3" ask the library for
                        ' LIST or REPORT enquiry rights when AccessRight is enabled, and are
                        ' granted otherwise. Any other nature is denied.
                        Case "1"
                            lNode.IsGranted = True
                        Case "2"
                            lNode.IsGranted = IIf(library.AccessRight.Enabled, library.AccessRight.Grant(lNode.Code, "LIST", "ENQUIRY"), True)
                        Case "3"
                            lNode.IsGranted = IIf(library.AccessRight.Enabled, library.AccessRight.Grant(lNode.Code, "REPORT", "ENQUIRY"), True)
                        Case Else
                            lNode.IsGranted = False
                    End Select
                End If
                fsuSetAccessRight(lNode.SubNodes)
            Next
        End Sub
    End Class
End Namespace
