' Stand-in for the company framework "Library" (see README): carries out the stored procedures
' over the stand-in's tables instead of a server.
Imports System.Data.SqlClient

Namespace Library
    ''' <summary>
    ''' Runs, in memory, the commands that SP builds, where the real procedures run on a SQL Server.
    ''' Query and Results answer from the DataStore tables, and Run changes the caption and
    ''' grid-template tables there, so nothing is sent over a connection.
    ''' </summary>
    Friend Module Procedures

        Private mlLastStamp As Long

        Friend Function NewCommand(ByVal asProcName As String, ByVal ParamArray aoNameValues() As Object) As SqlCommand
            Dim loCommand As New SqlCommand(asProcName) With {.CommandType = CommandType.StoredProcedure}
            For i As Integer = 0 To aoNameValues.Length - 2 Step 2
                loCommand.Parameters.AddWithValue(CStr(aoNameValues(i)), If(aoNameValues(i + 1), DBNull.Value))
            Next
            Return loCommand
        End Function

        Private Function Value(ByVal aoCommand As SqlCommand, ByVal aiIndex As Integer) As Object
            If aiIndex >= aoCommand.Parameters.Count Then Return ""
            Return aoCommand.Parameters(aiIndex).Value
        End Function

        Private Function CaptionTable() As DataTable
            Return DataStore.Table("CtrlLbl", "CTLB_FormName", "CTLB_InstanceName", "CTLB_CtrlName", "CTLB_Text_1", "CTLB_Text_2", "CTLB_Text_3", "CTLB_TimeStamp")
        End Function

        Friend Function TemplateTable() As DataTable
            Return DataStore.Table("CtrlGridSeq", "CGSQ_CommandText", "CGSQ_EmplCode", "CGSQ_Visible", "CGSQ_Group", "CGSQ_Sort", "CGSQ_TimeStamp")
        End Function

        ''' <summary>
        ''' The result of a query procedure. A procedure without its own code answers with the rows
        ''' of the table of its name whose columns equal its named parameters.
        ''' </summary>
        Friend Function Query(ByVal aoCommand As SqlCommand) As DataTable
            If aoCommand Is Nothing Then Return New DataTable("Table")
            Dim loResult As DataTable
            Select Case aoCommand.CommandText
                Case "GetDataGridCtrlb"
                    loResult = New DataTable(aoCommand.CommandText)
                    For Each lsColumn As String In {"SEQ", "BbrmainKey", "EngName", "Big5Name", "SimName"}
                        loResult.Columns.Add(lsColumn, GetType(String))
                    Next
                    loResult.Columns.Add("Visible", GetType(Boolean))
                    loResult.Rows.Add(loResult.NewRow())
                    loResult.AcceptChanges()
                    Return loResult
                Case "GetDSGridCtrlb"
                    Return Copy(CaptionTable(), FindRows(CaptionTable(), "CTLB_FormName", "SP", "CTLB_CtrlName", CStr(Value(aoCommand, 0))), aoCommand.CommandText)
            End Select
            ' A server procedure runs its own code, and an unknown name fails there. Here any
            ' other name is answered by filtering the table of that name: each parameter whose
            ' name without its "@" is a column must equal that column, ignoring case. A name with
            ' no table gives an empty result, not an error.
            Dim loTable As DataTable = If(DataStore.Data.Tables.Contains(aoCommand.CommandText), DataStore.Data.Tables(aoCommand.CommandText), New DataTable())
            Dim loRows As New List(Of DataRow)
            For Each loRow As DataRow In loTable.Rows
                Dim lbMatch As Boolean = True
                For Each loParameter As SqlParameter In aoCommand.Parameters
                    Dim lsColumn As String = loParameter.ParameterName.TrimStart("@"c)
                    If loTable.Columns.Contains(lsColumn) AndAlso Not String.Equals(DataStore.Text(loRow, lsColumn), Convert.ToString(loParameter.Value), StringComparison.OrdinalIgnoreCase) Then lbMatch = False
                Next
                If lbMatch Then loRows.Add(loRow)
            Next
            Return Copy(loTable, loRows.ToArray(), aoCommand.CommandText)
        End Function

        ''' <summary>
        ''' Every result of a query procedure: the first, then the stand-in tables named
        ''' procedure.2, procedure.3 and so on, each filtered the same way.
        ''' </summary>
        Friend Function Results(ByVal aoCommand As SqlCommand) As List(Of DataTable)
            Dim loResults As New List(Of DataTable) From {Query(aoCommand)}
            If aoCommand Is Nothing Then Return loResults
            Dim lsProcName As String = aoCommand.CommandText
            Do While DataStore.Data.Tables.Contains(lsProcName & "." & (loResults.Count + 1))
                aoCommand.CommandText = lsProcName & "." & (loResults.Count + 1)
                Try
                    loResults.Add(Query(aoCommand))
                Finally
                    aoCommand.CommandText = lsProcName
                End Try
            Loop
            Return loResults
        End Function

        Private Function Copy(ByVal aoTable As DataTable, ByVal aoRows() As DataRow, ByVal asName As String) As DataTable
            Dim loResult As DataTable = aoTable.Clone()
            loResult.TableName = asName
            For Each loRow As DataRow In aoRows
                loResult.ImportRow(loRow)
            Next
            loResult.AcceptChanges()
            Return loResult
        End Function

        ''' <summary>
        ''' Carries out a saving or deleting procedure; an unknown one fails.
        ''' </summary>
        Friend Sub Run(ByVal aoCommand As SqlCommand)
            Select Case aoCommand.CommandText
                Case "GridCtrlLblDel", "DelBbrmainCtrlb"
                    Dim lsForm As String = If(aoCommand.CommandText = "GridCtrlLblDel", "SP", "Bbrmain")
                    For Each loRow As DataRow In FindRows(CaptionTable(), "CTLB_FormName", lsForm, "CTLB_CtrlName", CStr(Value(aoCommand, 0)))
                        loRow.Delete()
                    Next
                Case "GridCtrlLblSave", "SaveBbrmainCtrlb"
                    ' Saving gives the row a timestamp newer than any given before, as a row version.
                    mlLastStamp = Math.Max(mlLastStamp + 1, Date.UtcNow.Ticks)
                    Dim liFirstText As Integer = If(aoCommand.CommandText = "GridCtrlLblSave", 1, 2)
                    CaptionTable().Rows.Add(If(liFirstText = 1, "SP", "Bbrmain"), "", Value(aoCommand, 0), Value(aoCommand, liFirstText), _
                                            Value(aoCommand, liFirstText + 1), Value(aoCommand, liFirstText + 2), CStr(mlLastStamp))
                Case "GridLdlSeqSave", "GridLdlSeqDelete"
                    For Each loRow As DataRow In FindRows(TemplateTable(), "CGSQ_CommandText", CStr(Value(aoCommand, 0)), "CGSQ_EmplCode", CStr(Value(aoCommand, 1)))
                        loRow.Delete()
                    Next
                    If aoCommand.CommandText = "GridLdlSeqSave" Then
                        TemplateTable().Rows.Add(Value(aoCommand, 0), Value(aoCommand, 1), Value(aoCommand, 2), Value(aoCommand, 3), Value(aoCommand, 4), Value(aoCommand, 5))
                    End If
                Case Else
                    Throw New InvalidOperationException("The procedure " & aoCommand.CommandText & " is not known.")
            End Select
        End Sub

    End Module
End Namespace
