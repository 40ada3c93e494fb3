' Shows a DataSet in a Janus GridEX grid and saves its label texts for one form. The constructor
' stores the form name, sets whether the grid can be edited and loads the data. The save handler
' branches on that edit setting. A read-only grid is saved through the Bbrmain commands. An
' editable grid has equivalent SQL appended to ListCtrl.txt, is saved through the GridCtrlLbl
' commands, and then CtrlLbl is written and reloaded. EditingCell blocks edits to one column.
Imports Library

Namespace CustomControls
Public Class GridCtrlLblEdit
    ''' <summary>
    ''' Set only in the constructor; it is the key passed to every delete and save command in
    ''' btnSave_Click.
    ''' </summary>
    Dim FormName As String
    Public Sub New(ByVal _FormName As String, ByVal _Ds As DataSet, ByVal CanEdit As Boolean)
        Me.InitializeComponent()
        FormName = _FormName
        'Grid Allow Edit
        If CanEdit Then
            ' This setting also picks the save branch in btnSave_Click and turns on the column
            ' lock in GridList_EditingCell.
            GridList.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.True
        Else
            GridList.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.False
        End If
        GridList.Load(_Ds)
    End Sub
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim GrdRow As Janus.Windows.GridEX.GridEXRow
        Dim EdtName As String
        Dim EdtBig5Name As String
        Dim EdtSimName As String
        Dim NotImport As Boolean
        Dim FilePath As String
        Dim OnLoadStr As String
        Try
            EdtName = ""
            EdtBig5Name = ""
            EdtSimName = ""
            NotImport = False
            ' A read-only grid saves only the names; an editable grid also saves visibility and
            ' falls back to the key for blank names.
            If GridList.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.False Then
                For Each GrdRow In GridList.GetRows
                    ' Each row adds Seq plus name and a pipe, so Seq "01" with EngName "Name"
                    ' gives "01Name|".
                    EdtName = EdtName + GrdRow.DataRow.Item("Seq") + GrdRow.DataRow.Item("EngName") + "|"
                    EdtBig5Name = EdtBig5Name + GrdRow.DataRow.Item("Seq") + GrdRow.DataRow.Item("Big5Name") + "|"
                    EdtSimName = EdtSimName + GrdRow.DataRow.Item("Seq") + GrdRow.DataRow.Item("SimName") + "|"
                Next
                Dim _sql As SqlClient.SqlCommand
                ' The delete runs before the save so the new strings replace the stored ones for
                ' this form.
                _sql = SP04.Getsqlcommand("DelBbrmainCtrlb", FormName, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                App.RunSQL(_sql, Nothing, True)
                _sql = SP04.Getsqlcommand("SaveBbrmainCtrlb", FormName, "Bbrmain", EdtName, EdtBig5Name, EdtSimName, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                App.RunSQL(_sql, Nothing, True)
            Else
                For Each GrdRow In GridList.GetRows
                    ' A blank name falls back to BbrmainKey, and Visible decides the flag, so Seq
                    ' "02" with a blank EngName, key "K" and Visible 0 gives "02K~N|".
                    EdtName = EdtName + GrdRow.DataRow.Item("Seq") + IIf(Trim(GrdRow.DataRow.Item("EngName")) = "" _
                         , GrdRow.DataRow.Item("BbrmainKey") + "~" _
                         , GrdRow.DataRow.Item("EngName") + "~") _
                             + IIf(GrdRow.DataRow.Item("Visible") = 0, "N|", "Y|")
                    EdtBig5Name = EdtBig5Name + GrdRow.DataRow.Item("Seq") + IIf(Trim(GrdRow.DataRow.Item("Big5Name")) = "" _
                         , GrdRow.DataRow.Item("BbrmainKey") + "~" _
                         , GrdRow.DataRow.Item("Big5Name") + "~") _
                             + IIf(GrdRow.DataRow.Item("Visible") = 0, "N|", "Y|")
                    EdtSimName = EdtSimName + GrdRow.DataRow.Item("Seq") + IIf(Trim(GrdRow.DataRow.Item("SimName")) = "" _
                         , GrdRow.DataRow.Item("BbrmainKey") + "~" _
                         , GrdRow.DataRow.Item("SimName") + "~") _
                             + IIf(GrdRow.DataRow.Item("Visible") = 0, "N|", "Y|")
                Next

                ' The log file sits beside the executable and is appended to on each save.
                FilePath = System.IO.Path.Combine(Application.StartupPath, "ListCtrl.txt")
                OnLoadStr = String.Format("--{0} {1}", Date.Today.ToString("yyyy年MM月dd日"), Login.UserID)
                LogEx.AppendInfoFile(FilePath, OnLoadStr)

                ' Single quotes are doubled so a form name containing an apostrophe stays inside
                ' the SQL literal.
                OnLoadStr = String.Format("Delete From [CtrlLbl] where CTLB_FormName='SP' AND CTLB_CtrlName='{0}';", Replace(FormName, "'", "''"))
                LogEx.AppendInfoFile(FilePath, OnLoadStr)

                ' The Big5 and simplified texts get the N prefix so they are written as Unicode
                ' literals.
                OnLoadStr = String.Format("insert into [CtrlLbl]([CTLB_FormName],[CTLB_InstanceName],[CTLB_CtrlName]," _
                                             + "[CTLB_Text_1],[CTLB_Text_2],[CTLB_Text_3])" _
                                             + " select '{0}','{1}','{2}','{3}',N'{4}',N'{5}';" _
                                                , "SP", "", Replace(FormName, "'", "''"), Replace(EdtName, "'", "''"), Replace(EdtBig5Name, "'", "''"), Replace(EdtSimName, "'", "''"))
                LogEx.AppendInfoFile(FilePath, OnLoadStr)

                Dim _sql As SqlClient.SqlCommand
                ' As in the read-only branch, the delete runs first so the save replaces this
                ' form's entry.
                _sql = SP04.Getsqlcommand("GridCtrlLblDel", FormName, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                App.RunSQL(_sql, Nothing, True)
                _sql = SP04.Getsqlcommand("GridCtrlLblSave", FormName, EdtName, EdtBig5Name, EdtSimName, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                App.RunSQL(_sql, Nothing, True)
                ' Runs only after both commands succeed, because any exception jumps to the Catch
                ' block.
                XMLLoader.Write("CtrlLbl")
                CtrlLbl.Load()
            End If

            ' Reached only without an exception; on an error the message is shown and the dialog
            ' stays open.
            Me.Close()
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub GridList_EditingCell(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.EditingCellEventArgs) Handles GridList.EditingCell
        If GridList.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.True Then
            ' In editable mode, edits to the column at index 1 are cancelled while the other
            ' columns stay editable.
            If e.Column.Index = 1 Then
                e.Cancel = True
            End If
        End If
    End Sub
End Class
End Namespace
