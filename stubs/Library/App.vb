' Stand-in for the company framework "Library" (see README): the program's settings and its
' main window, set by the program.
Imports System.Data.SqlClient

Namespace Library
    Public Module App
        Public DebugMode As Boolean
        Public DataEntryPage As Boolean
        Public RuntimeFlag As Boolean
        ''' <summary>
        ''' The program's main window; Nothing when there is none.
        ''' </summary>
        Public MainReference As IMainReference
        ''' <summary>
        ''' The texts of the program's message and tooltip panels.
        ''' </summary>
        Public ErrorMsgPanelText As String = ""
        Public ToolTipPanelText As String = ""
        ''' <summary>
        ''' When set, ShowMsgBox gives this answer without showing a window; LastMsgCode keeps the
        ''' code of the last message asked for.
        ''' </summary>
        Public MsgBoxAnswer As MsgBoxResult
        Public LastMsgCode As String = ""

        ''' <summary>
        ''' Runs a query procedure; one table per result, and the command is kept with them.
        ''' </summary>
        Public Function GetDataSet(ByVal aoCommand As SqlCommand) As CustDataSet
            Dim loSet As New CustDataSet With {.SqlCommand = aoCommand}
            For Each loTable As DataTable In Procedures.Results(aoCommand)
                If loSet.Tables.Contains(loTable.TableName) Then loTable.TableName &= "." & loSet.Tables.Count
                loSet.Tables.Add(loTable)
            Next
            Return loSet
        End Function

        ''' <summary>
        ''' Runs a query procedure and adds its results, in order, to the named tables of the data
        ''' set, which it neither clears nor replaces.
        ''' </summary>
        Public Sub FillData(ByVal aoCommand As SqlCommand, ByVal aoDataSet As DataSet, ByVal ParamArray asTableNames() As String)
            Dim loResults As List(Of DataTable) = Procedures.Results(aoCommand)
            For i As Integer = 0 To Math.Min(asTableNames.Length, loResults.Count) - 1
                Dim loTarget As DataTable = aoDataSet.Tables(asTableNames(i))
                For Each loSource As DataRow In loResults(i).Rows
                    Dim loRow As DataRow = loTarget.NewRow()
                    For Each loColumn As DataColumn In loTarget.Columns
                        If loSource.Table.Columns.Contains(loColumn.ColumnName) AndAlso DataStore.Text(loSource, loColumn.ColumnName) <> "" Then loRow(loColumn) = loSource(loColumn.ColumnName)
                    Next
                    loTarget.Rows.Add(loRow)
                Next
                loTarget.AcceptChanges()
            Next
        End Sub

        ''' <summary>
        ''' Runs a saving or deleting procedure; True when done, and a failure throws.
        ''' </summary>
        Public Function RunSQL(ByVal aoCommand As SqlCommand, ByRef aoReturn As Object, ByVal abThrow As Boolean) As Boolean
            Procedures.Run(aoCommand)
            Return True
        End Function

        ''' <summary>
        ''' The text as a value of the column's type; text that does not convert gives Nothing.
        ''' </summary>
        Public Function ParseText(ByVal asText As String, ByVal aoColumn As Janus.Windows.GridEX.GridEXColumn) As Object
            If aoColumn.Type Is GetType(String) Then Return asText
            Try
                Return Convert.ChangeType(asText.Trim(), aoColumn.Type, Globalization.CultureInfo.CurrentCulture)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Shows a message by its code: Yes and No for a confirmation (CFIRM...), OK otherwise.
        ''' </summary>
        Public Function ShowMsgBox(ByVal asMsgCode As String, ByVal asParam1 As String, ByVal asParam2 As String) As MsgBoxResult
            LastMsgCode = asMsgCode
            If MsgBoxAnswer <> 0 Then Return MsgBoxAnswer
            Dim leStyle As MsgBoxStyle = If(asMsgCode.StartsWith("CFIRM"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, MsgBoxStyle.OkOnly Or MsgBoxStyle.Information)
            Return MsgBox(MsgText.GetText(asMsgCode, asParam1, asParam2), leStyle)
        End Function

        Public Sub SetErrorMsgPanel(ByVal asText As String)
            ErrorMsgPanelText = asText
        End Sub

        Public Sub SetToolTipPanel(ByVal asText As String)
            ToolTipPanelText = asText
        End Sub
    End Module

    ''' <summary>
    ''' What the program's main window offers the controls.
    ''' </summary>
    Public Interface IMainReference
        ''' <summary>
        ''' Lets the user edit a caption; returns the text that replaces the current one.
        ''' </summary>
        Function LoadPopUpdateCtrlLbl(ByVal asFormName As String, ByVal aoFormTag As Object, ByVal asCtrlName As String, ByVal asCurrentText As String) As String
        ''' <summary>
        ''' Opens the maintenance screen of a lookup and returns when the user has finished.
        ''' </summary>
        Sub LoadComboForm(ByVal aeComboType As EnumComboType)
    End Interface
End Namespace
