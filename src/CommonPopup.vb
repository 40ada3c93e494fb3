' Shows a dataset in a grid so the user can pick one record row, which Row exposes after the form
' closes. OK and double-click accept only record rows, while Close clears the choice to Nothing.
Imports Library

Namespace CustomControls
Partial Public Class CommonPopup
    Private moRow As Janus.Windows.GridEX.GridEXRow
    ReadOnly Property Row() As Janus.Windows.GridEX.GridEXRow
        Get
            Return moRow
        End Get
    End Property
    Public Sub New(ByVal aoDS As DataSet, ByVal asCtrlLbl As String)
        MyBase.New()
        InitializeComponent()
        ResizeRedraw = False
        ' Set after InitializeComponent, so the designed size becomes the smallest allowed size.
        MinimumSize = Size
        ShowInTaskbar = False
        ' DirectCast throws if the dataset is not a CustDataSet.
        grdList.Load(DirectCast(aoDS, CustDataSet))
        grdList.ShowSingleLanguage()

    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        moRow = Nothing
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Other row types, such as group rows, leave the form open.
        If grdList.GetRow().RowType = Janus.Windows.GridEX.RowType.Record Then
            moRow = grdList.GetRow()
            Me.Close()
        End If
    End Sub

    Private Sub grdList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdList.DoubleClick
        If grdList.GetRow().RowType = Janus.Windows.GridEX.RowType.Record Then
            moRow = grdList.GetRow()
            Me.Close()
        End If
    End Sub
End Class
End Namespace
