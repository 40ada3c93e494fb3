Namespace CustomControls
''' <summary>
''' The grid menu's function keys: one table with the key and its text in each language, the texts
''' at ordinals 1 to 3 so that Login.LangSeqNum picks one.
''' </summary>
Friend Class dsFunctionKey
    Inherits DataSet

    Public Sub New()
        Dim loTable As DataTable = Me.Tables.Add("FunctionKey")
        For Each lsColumn As String In {"FunctKey", "FunctKey_Desc_1", "FunctKey_Desc_2", "FunctKey_Desc_3"}
            loTable.Columns.Add(lsColumn, GetType(String))
        Next
    End Sub
End Class
End Namespace
