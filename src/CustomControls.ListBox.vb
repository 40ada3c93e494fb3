Namespace CustomControls
Public Class ListBox

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Only the first table is bound, so a data set with no tables throws here.
    ''' </summary>
    Public Sub LoadData(ByVal aoDS As Data.DataSet, ByVal asDisplayMember As String, ByVal asValueMember As String)
        Me.DataSource = aoDS.Tables(0)
        Me.DisplayMember = asDisplayMember
        Me.ValueMember = asValueMember
    End Sub


    Private Sub ListBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedValueChanged

    End Sub
End Class
End Namespace
