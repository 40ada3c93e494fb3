' Shows a modal dialog that adds one filter condition to a Janus grid table. ShowDialog stores the
' table, fills the column combo with the table's visible columns and the operator combo from a
' stored procedure, then shows the form. On OK, fsuParseText converts the entered text to the
' chosen column's type, and the new condition is joined with And onto a copy of any existing
' filter before being assigned back. The operator handler unlocks the second value box only for
' Between and NotBetween, and ShowDialog reads that ReadOnly state to decide whether an upper
' bound exists.
Imports System.Data.SqlClient
Imports Janus.Windows.GridEX
Imports Library

Namespace CustomControls
Public Class GridFilter
    Inherits Form

    ''' <summary>
    ''' Set by ShowDialog before the loaders run, since fsuLoadColumnList and the OK branch both
    ''' read it.
    ''' </summary>
    Private mGridTable As Janus.Windows.GridEX.GridEXTable

    Function ShowDialog(ByVal GridTable As GridEXTable) As DialogResult

        mGridTable = GridTable

        fsuLoadColumnList()

        fsuLoadOperator()

        If MyBase.ShowDialog() = DialogResult.OK Then

            ' Blank or invalid combo input skips filtering, yet OK is still returned.
            If Me.mccColumnList1.TextBox.Text <> "" And Me.mccOperatorList1.TextBox.Text <> "" _
                And Not Me.mccColumnList1.HasError And Not Me.mccOperatorList1.HasError Then
                Dim column As GridEXColumn = mGridTable.Columns(Me.mccColumnList1.DropDownList.GetValue("Name"))
                ' The stored operator code is converted straight to the grid's ConditionOperator,
                ' so database codes must match that enum's values.
                Dim oper As ConditionOperator = CInt(Me.mccOperatorList1.DropDownList.GetValue("CNOP_Code"))
                Dim fFrom As Object
                Dim fTo As Object
                ' ReadOnly mirrors the operator handler: true means a single-value operator, so
                ' the upper bound stays Nothing.
                If Me.txtSchTo1.ReadOnly Then
                    fFrom = fsuParseText(Me.txtSchFrom1.Text, column)
                    fTo = Nothing
                Else
                    fFrom = fsuParseText(Me.txtSchFrom1.Text, column)
                    fTo = fsuParseText(Me.txtSchTo1.Text, column)
                End If

                Dim fc As GridEXFilterCondition
                If mGridTable.FilterCondition Is Nothing Then
                    fc = New GridEXFilterCondition()
                Else
                    ' Cloning keeps earlier conditions and leaves the table's current filter
                    ' untouched until the new one replaces it.
                    fc = CType(mGridTable.FilterCondition.FilterCondition.Clone, GridEXFilterCondition)
                End If

                ' Only the first condition is added without a logical operator; later ones are
                ' joined with And, so each accepted dialog narrows the filter.
                If fc.Conditions.Count > 0 Then
                    fc.AddCondition(Janus.Windows.GridEX.LogicalOperator.And, New Janus.Windows.GridEX.GridEXFilterCondition(column, oper, fFrom, fTo))
                Else
                    fc.AddCondition(New Janus.Windows.GridEX.GridEXFilterCondition(column, oper, fFrom, fTo))
                End If

                mGridTable.FilterCondition = fc

            End If
            Return Windows.Forms.DialogResult.OK
        End If

        Return Windows.Forms.DialogResult.Cancel
    End Function


    Private Sub fsuLoadColumnList()
        Dim dst As New CustDataSet
        Dim column As GridEXColumn
        dst.Tables.Add()
        dst.Tables(0).Columns.Add("Name", Type.GetType("System.String"))
        dst.Tables(0).Columns.Add("Caption", Type.GetType("System.String"))

        ' Hidden columns are left out, so only visible columns can be filtered.
        For Each column In mGridTable.Columns
            If column.Visible Then
                dst.Tables(0).Rows.Add(New Object() {column.Key.ToString(), column.Caption.ToString()})
            End If
        Next

        ' Caption is both shown and used as the value; the hidden Name column holds the column key
        ' that ShowDialog reads back to find the grid column.
        mccColumnList1.LoadComboData(dst, "Caption", "Caption")
        mccColumnList1.DropDownList.RetrieveStructure()
        mccColumnList1.DropDownList.Columns("Caption").Caption = ""

        mccColumnList1.DropDownList.Columns("Caption").Width = mccColumnList1.Width
        mccColumnList1.DropDownList.Columns("Name").Visible = False

    End Sub

    Private Sub fsuLoadOperator()
        Dim ds As DataSet
        Dim lvCode As Integer = Login.LangSeqNum
        ds = GetDataSet(SP.ConditionOperatorListCombo)
        ' The description column is picked by login language, e.g. sequence 2 gives CNOP_Desc_2.
        mccOperatorList1.LoadComboData(ds, "CNOP_Desc_" & lvCode, "CNOP_Desc_" & lvCode)
    End Sub

    ''' <summary>
    ''' Text that fails to parse for the column's type gives Nothing instead of throwing, and
    ''' unlisted types return the raw string; e.g. "12.5" for an Int32 column returns Nothing.
    ''' </summary>
    Private Function fsuParseText(ByVal text As String, ByVal column As GridEXColumn) As Object
        If column.Type.Equals(Type.GetType("System.Decimal")) Then
            If Decimal.TryParse(text, Nothing) Then
                Return Decimal.Parse(text)
            Else
                Return Nothing
            End If
        ElseIf column.Type.Equals(Type.GetType("System.Boolean")) Then
            ' The match ignores case, so "TRUE" or "false" parse and anything else gives Nothing.
            If UCase(text) = UCase(Boolean.TrueString) Or UCase(text) = UCase(Boolean.FalseString) Then
                Return Boolean.Parse(text)
            Else
                Return Nothing
            End If
        ElseIf column.Type.Equals(Type.GetType("System.DateTime")) Then
            If IsDate(text) Then
                Return DateTime.Parse(text)
            Else
                Return Nothing
            End If
        ElseIf column.Type.Equals(Type.GetType("System.Int32")) Then
            If Integer.TryParse(text, Nothing) Then
                Return Integer.Parse(text)
            Else
                Return Nothing
            End If

        ElseIf column.Type.Equals(Type.GetType("System.Int16")) Then
            If Int16.TryParse(text, Nothing) Then

                Return Int16.Parse(text)
            Else
                Return Nothing
            End If

        ElseIf column.Type.Equals(Type.GetType("System.Double")) Then
            If IsNumeric(text) Then
                Return Double.Parse(text)
            Else
                Return Nothing
            End If
        Else
            Return text
        End If
    End Function

    Private Sub mccOperatorList1_ValueChanged_Handler(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim operator1 As ConditionOperator = CInt(Me.mccOperatorList1.DropDownList.GetValue("CNOP_Code"))
            If (operator1 = ConditionOperator.Between) OrElse (operator1 = ConditionOperator.NotBetween) Then
                Me.txtSchTo1.ReadOnly = False
            Else
                ' Clearing the box stops a stale upper bound from lingering after switching to a
                ' single-value operator.
                Me.txtSchTo1.Text = ""
                Me.txtSchTo1.ReadOnly = True
            End If
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

End Class
End Namespace
