' Stand-in for the Janus button bar (see README): groups of items, each shown as a button, a
' group's header above its items.
Namespace Janus.Windows.ButtonBar
    Public Class ButtonBar
        Inherits System.Windows.Forms.Control

        Public ReadOnly Groups As New ButtonBarCollection(Of ButtonBarGroup)(Me, Function(b, k, i) New ButtonBarGroup(b, k, i))

        ''' <summary>
        ''' Stacks each group header, then that group's items, as 24-pixel buttons in the order they
        ''' were added. Items are inset 8 pixels on each side, so two groups of three items fill 192
        ''' pixels. In this stub no group collapses, unlike Janus, whose groups expand and collapse.
        ''' </summary>
        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            Dim liTop As Integer = 0
            For Each loGroup As ButtonBarGroup In Groups
                loGroup.Button.SetBounds(0, liTop, Me.Width, 24)
                liTop += 24
                For Each loItem As ButtonBarItem In loGroup.Items
                    loItem.Button.SetBounds(8, liTop, Me.Width - 16, 24)
                    liTop += 24
                Next
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A group or an item: a key, and a text shown on its button.
    ''' </summary>
    Public MustInherit Class ButtonBarEntry
        Friend ReadOnly Button As New System.Windows.Forms.Button
        Private ReadOnly msKey As String
        Private ReadOnly miIndex As Integer

        Friend Sub New(ByVal aoBar As ButtonBar, ByVal asKey As String, ByVal aiIndex As Integer)
            msKey = asKey
            miIndex = aiIndex
            Button.Text = asKey
            aoBar.Controls.Add(Button)
        End Sub

        Public ReadOnly Property Key() As String
            Get
                Return msKey
            End Get
        End Property

        ''' <summary>
        ''' The position in its collection.
        ''' </summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return miIndex
            End Get
        End Property

        Public Property Text() As String
            Get
                Return Button.Text
            End Get
            Set(ByVal Value As String)
                Button.Text = Value
            End Set
        End Property
    End Class

    Public Class ButtonBarGroup
        Inherits ButtonBarEntry
        Public ReadOnly Items As ButtonBarCollection(Of ButtonBarItem)

        Friend Sub New(ByVal aoBar As ButtonBar, ByVal asKey As String, ByVal aiIndex As Integer)
            MyBase.New(aoBar, asKey, aiIndex)
            Items = New ButtonBarCollection(Of ButtonBarItem)(aoBar, Function(b, k, i) New ButtonBarItem(b, k, i))
        End Sub
    End Class

    Public Class ButtonBarItem
        Inherits ButtonBarEntry

        Friend Sub New(ByVal aoBar As ButtonBar, ByVal asKey As String, ByVal aiIndex As Integer)
            MyBase.New(aoBar, asKey, aiIndex)
        End Sub
    End Class

    ''' <summary>
    ''' The groups of a bar, or the items of a group, in the order they were added.
    ''' </summary>
    Public Class ButtonBarCollection(Of T As ButtonBarEntry)
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of T)
        Private ReadOnly moBar As ButtonBar
        Private ReadOnly moCreate As Func(Of ButtonBar, String, Integer, T)

        Friend Sub New(ByVal aoBar As ButtonBar, ByVal aoCreate As Func(Of ButtonBar, String, Integer, T))
            MyBase.New(New List(Of T))
            moBar = aoBar
            moCreate = aoCreate
        End Sub

        Public Function Add(ByVal asKey As String) As T
            Dim loEntry As T = moCreate(moBar, asKey, Count)
            Items.Add(loEntry)
            moBar.PerformLayout()
            Return loEntry
        End Function
    End Class
End Namespace
