' Stand-in for the Janus button bar (see README): groups of items, each shown as a button, a
' group's header above its items.
Namespace Janus.Windows.ButtonBar
    Public Class ButtonBar
        Inherits System.Windows.Forms.Control

        Public ReadOnly Groups As New ButtonBarGroupCollection(Me)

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
        Public ReadOnly Items As ButtonBarItemCollection

        Friend Sub New(ByVal aoBar As ButtonBar, ByVal asKey As String, ByVal aiIndex As Integer)
            MyBase.New(aoBar, asKey, aiIndex)
            Items = New ButtonBarItemCollection(aoBar)
        End Sub
    End Class

    Public Class ButtonBarItem
        Inherits ButtonBarEntry

        Friend Sub New(ByVal aoBar As ButtonBar, ByVal asKey As String, ByVal aiIndex As Integer)
            MyBase.New(aoBar, asKey, aiIndex)
        End Sub
    End Class

    Public Class ButtonBarGroupCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of ButtonBarGroup)
        Private ReadOnly moBar As ButtonBar

        Friend Sub New(ByVal aoBar As ButtonBar)
            MyBase.New(New List(Of ButtonBarGroup))
            moBar = aoBar
        End Sub

        Public Function Add(ByVal asKey As String) As ButtonBarGroup
            Dim loGroup As New ButtonBarGroup(moBar, asKey, Count)
            Items.Add(loGroup)
            moBar.PerformLayout()
            Return loGroup
        End Function
    End Class

    Public Class ButtonBarItemCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of ButtonBarItem)
        Private ReadOnly moBar As ButtonBar

        Friend Sub New(ByVal aoBar As ButtonBar)
            MyBase.New(New List(Of ButtonBarItem))
            moBar = aoBar
        End Sub

        Public Function Add(ByVal asKey As String) As ButtonBarItem
            Dim loItem As New ButtonBarItem(moBar, asKey, Count)
            Items.Add(loItem)
            moBar.PerformLayout()
            Return loItem
        End Function
    End Class
End Namespace
