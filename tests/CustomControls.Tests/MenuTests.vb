Imports CustomControls
Imports Library

''' <summary>
''' The menu tree: entries, search and access rights.
''' </summary>
Public Class MenuTests
    Implements IDisposable

    ''' <summary>
    ''' Checks the menu tree. Tree builds a cNode holding oNode entries, and the tests read back
    ''' their menu and tree texts, how Find searches every depth, how GrantAccessRight grants each
    ''' leaf, and the cursor a TreeView shows over each node. Each test builds a fresh tree. Dispose
    ''' turns AccessRight.Enabled back on because one test switches it off.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        AccessRight.Enabled = True
    End Sub

    ''' <summary>
    ''' The leaves differ in their third argument ("1", "2", "3", "9") and in the last flag, which
    ''' is False only for M06. M02 and M04 share "2" and frmList, yet are granted differently.
    ''' </summary>
    Private Shared Function Tree() As cNode
        Dim loRoot As New cNode()
        Dim loSales As New oNode("S", "Sales", "0", False, "S", "", "", True)
        loRoot.Add(loSales)
        loSales.SubNodes.Add(New oNode("M01", "Orders", "1", True, "", "frmOrder", "", True))
        ' Reports passes Nothing where Sales passes "S", and its menu text comes out bare.
        Dim loReports As New oNode("R", "Reports", "0", False, Nothing, "", "", True)
        loSales.SubNodes.Add(loReports)
        loReports.SubNodes.Add(New oNode("M02", "List", "2", True, "", "frmList", "", True))
        loReports.SubNodes.Add(New oNode("M03", "Report", "3", True, "", "frmReport", "", True))
        loReports.SubNodes.Add(New oNode("M04", "Other list", "2", True, "", "frmList", "", True))
        loReports.SubNodes.Add(New oNode("M05", "Odd", "9", True, "", "frmOdd", "", True))
        loReports.SubNodes.Add(New oNode("M06", "Off", "1", True, "", "frmOff", "", False))
        Return loRoot
    End Function

    <Fact>
    Public Sub oNode_SetsItsMenuAndTreeTexts_AndFindSearchesEveryDepth()
        Dim loRoot As cNode = Tree()
        ' With "S" the menu text gets " (&S)" added, while the tree text stays "Sales".
        Assert.Equal("Sales (&S)", loRoot(0).MenuItem.Text)
        Assert.Equal("Sales", loRoot(0).TreeNode.Text)
        Assert.Equal("Reports", loRoot.Find("R").MenuItem.Text)
        Assert.Equal("Report", loRoot.Find("M03").Name)
        Assert.Null(loRoot.Find("M99"))
        ' The tree node and the menu item each point back to the same oNode.
        Assert.Same(loRoot.Find("M01"), CType(loRoot.Find("M01").TreeNode, CustomControls.TreeNode).oNode)
        Assert.Same(loRoot.Find("M01"), loRoot.Find("M01").MenuItem.oNode)
    End Sub

    <Fact>
    Public Sub GrantAccessRight_GrantsByNodeNature()
        Dim loRoot As cNode = Tree()
        loRoot.GrantAccessRight()
        Dim lasCodes() As String = {"M01", "M02", "M03", "M04", "M05", "M06"}
        ' "9" (M05) is never granted, and M04 is refused while access rights are checked. M06 is
        ' granted, but its last flag False keeps its menu item disabled.
        Assert.Equal(New Boolean() {True, True, True, False, False, True}, (From c In lasCodes Select loRoot.Find(c).IsGranted).ToArray())
        Assert.Equal(New Boolean() {True, True, True, False, False, False}, (From c In lasCodes Select loRoot.Find(c).MenuItem.Enabled).ToArray())
        ' Image indices: 9 for a granted leaf, 11 when it is selected, 10 for a refused one and 7
        ' for a branch.
        Assert.Equal(9, loRoot.Find("M01").TreeNode.ImageIndex)
        Assert.Equal(11, loRoot.Find("M01").TreeNode.SelectedImageIndex)
        Assert.Equal(10, loRoot.Find("M04").TreeNode.ImageIndex)
        Assert.Equal(7, loRoot.Find("R").TreeNode.ImageIndex)

        AccessRight.Enabled = False
        loRoot.GrantAccessRight()
        ' With checking off M04 is granted too, but M05 still is not.
        Assert.Equal(New Boolean() {True, True, True, True, False, True}, (From c In lasCodes Select loRoot.Find(c).IsGranted).ToArray())
    End Sub

    <Fact>
    Public Sub TreeView_ShowsTheHandOnlyOverGrantedEnabledItems()
        Dim loRoot As cNode = Tree()
        loRoot.GrantAccessRight()
        Dim tvw As New CustomControls.TreeView With {.Dock = DockStyle.Fill}
        Dim lasCodes() As String = {"S", "M01", "M02", "M04", "M06"}
        For Each lsCode As String In lasCodes
            tvw.Nodes.Add(loRoot.Find(lsCode).TreeNode)
        Next
        ' A node built from its own data, with no oNode behind it.
        Dim loOwn As New CustomControls.TreeNode("Own", 0, 0, "X01", "Own", "", "", "1", "frmOwn", "", True, "", True, True)
        tvw.Nodes.Add(loOwn)
        Dim loForm As System.Windows.Forms.Form = OnForm(tvw)
        loForm.Show()
        Try
            Dim loCursors As New List(Of Cursor)
            For Each lsCode As String In lasCodes
                Dim loBounds As Rectangle = loRoot.Find(lsCode).TreeNode.Bounds
                ' The pointer is moved two pixels inside the node's left edge at mid-height, so
                ' the form must be shown for Bounds to be valid.
                Raise(tvw, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, loBounds.X + 2, loBounds.Y + loBounds.Height \ 2, 0))
                loCursors.Add(tvw.Cursor)
            Next
            ' The hand shows only over M01 and M02. S is a branch, M04 is refused and M06 is
            ' disabled.
            Assert.Equal(New Cursor() {Cursors.Default, Cursors.Hand, Cursors.Hand, Cursors.Default, Cursors.Default}, loCursors.ToArray())
            ' A TreeNode built from its own data also gets the hand.
            Raise(tvw, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, loOwn.Bounds.X + 2, loOwn.Bounds.Y + loOwn.Bounds.Height \ 2, 0))
            Assert.Equal(Cursors.Hand, tvw.Cursor)
        Finally
            loForm.Close()
        End Try
    End Sub

End Class
