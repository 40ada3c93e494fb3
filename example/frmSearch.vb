Namespace Example
    ''' <summary>
    ''' The program's search form for TextboxCombo and TCombo: a grid of every row of a look-up;
    ''' OK or a double-click chooses the current row.
    ''' </summary>
    Public Class frmSearch
        Inherits CustomControls.Form

        Private ReadOnly grdList As New CustomControls.GridEX With {.Dock = DockStyle.Fill}
        Private ReadOnly btnOk As New System.Windows.Forms.Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

        ''' <summary>
        ''' The chosen row; Nothing until one is chosen.
        ''' </summary>
        Public SelectedRow As DataRowView

        Public Sub New(ByVal asProcedure As String)
            Me.Name = "frmSearch"
            Me.Size = New Size(360, 260)
            Me.Controls.AddRange(New Control() {grdList, btnOk})
            grdList.Load(Library.App.GetDataSet(Library.SP04.Getsqlcommand(asProcedure)))
            AddHandler grdList.DoubleClick, Sub(s, e) Me.DialogResult = DialogResult.OK
        End Sub

        Private Sub frmSearch_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
            Dim loRow As Janus.Windows.GridEX.GridEXRow = grdList.GetRow()
            SelectedRow = If(Me.DialogResult = DialogResult.OK AndAlso loRow IsNot Nothing, loRow.DataRow, Nothing)
        End Sub
    End Class
End Namespace
