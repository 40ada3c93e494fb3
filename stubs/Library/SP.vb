' Stand-in for the company framework "Library" (see README): the builders of the stored-procedure
' commands. Each gives an unexecuted command whose CommandText is the procedure's name and whose
' parameters hold its arguments; App.GetDataSet and App.RunSQL carry them out over the stand-in's
' tables.
Imports System.Data.SqlClient

Namespace Library
    ''' <summary>
    ''' Each builder makes an SqlCommand with no connection, so ADO.NET would refuse to execute it.
    ''' Only Procedures.Query, Results and Run carry these commands out: they choose what to do by
    ''' CommandText and match or read the parameters by name or by position. A Nothing argument
    ''' becomes DBNull through NewCommand.
    ''' </summary>
    Public Class SP
        ''' <summary>
        ''' Saves the user's grid template of a command: visible columns, groups and sort keys.
        ''' </summary>
        Public Shared Function GridLdlSeqSave(ByVal asCommandText As String, ByVal asEmplCode As String, ByVal asVisible As String, _
                                              ByVal asGroup As String, ByVal asSort As String, ByVal abTimeStamp() As Byte) As SqlCommand
            ' Procedures.Run reads these parameters by position and adds them, in this order, as
            ' the CGSQ columns of a new template row. Moving a parameter here would therefore
            ' store its value in another column.
            Return NewCommand("GridLdlSeqSave", "@CommandText", asCommandText, "@EmplCode", asEmplCode, "@Visible", asVisible, _
                              "@Group", asGroup, "@Sort", asSort, "@TimeStamp", abTimeStamp)
        End Function

        Public Shared Function GridLdlSeqDelete(ByVal asCommandText As String, ByVal asEmplCode As String) As SqlCommand
            Return NewCommand("GridLdlSeqDelete", "@CommandText", asCommandText, "@EmplCode", asEmplCode)
        End Function

        ''' <summary>
        ''' The filter operators: CNOP_Code and CNOP_Desc_1..3.
        ''' </summary>
        Public Shared ReadOnly Property ConditionOperatorListCombo() As SqlCommand
            Get
                ' Having no parameters, this command gets every row of the
                ' ConditionOperatorListCombo table from Procedures.Query.
                Return NewCommand("ConditionOperatorListCombo")
            End Get
        End Property
    End Class

    Public Class SP04
        ''' <summary>
        ''' A command for any procedure, its values bound by position as @p1, @p2 and so on.
        ''' </summary>
        Public Shared Function Getsqlcommand(ByVal asProcName As String, ByVal ParamArray asValues() As String) As SqlCommand
            ' The values are bound as @p1, @p2 and so on. Procedures.Query ignores these unless
            ' the procedure's table has columns named p1, p2 and so on, so it answers with all of
            ' that table's rows.
            Dim loCommand As SqlCommand = NewCommand(asProcName)
            For i As Integer = 0 To asValues.Length - 1
                loCommand.Parameters.AddWithValue("@p" & (i + 1), asValues(i))
            Next
            Return loCommand
        End Function
    End Class

    ''' <summary>
    ''' Look-ups of one paper, item or material by its code.
    ''' </summary>
    Public Class SP_Tmp02
        Public Shared Function PaperSearchOne(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4UnplanIssue(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4UnplanIssue", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4Adjustment(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4Adjustment", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4Movement(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4Movement", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4ChangeType(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4ChangeType", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4Split(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4Split", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4Reserve(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4Reserve", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4MIDet_Popup2(ByVal asCode As String, ByVal asWarehouseCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4MIDet_Popup2", "@Code", asCode, "@WarehouseCode", asWarehouseCode)
        End Function
        Public Shared Function PaperSearchOne4CPM(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4CPM", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4CPD(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4CPD", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4ItemReturn(ByVal asOwnerCode As String, ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4ItemReturn", "@OwnerCode", asOwnerCode, "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4PMDet(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4PMDet", "@Code", asCode)
        End Function
        Public Shared Function PaperSearchOne4ShipOut(ByVal asCode As String) As SqlCommand
            Return NewCommand("PaperSearchOne4ShipOut", "@Code", asCode)
        End Function
        Public Shared Function ItemSearchOne(ByVal asCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne", "@Code", asCode)
        End Function
        Public Shared Function ItemSearchOne4UnplanIssue(ByVal asCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne4UnplanIssue", "@Code", asCode)
        End Function
        Public Shared Function ItemSearchOne4Adjustment(ByVal asCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne4Adjustment", "@Code", asCode)
        End Function
        Public Shared Function ItemSearchOne4Movement(ByVal asCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne4Movement", "@Code", asCode)
        End Function
        Public Shared Function ItemSearchOne4ChangeType(ByVal asCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne4ChangeType", "@Code", asCode)
        End Function
        Public Shared Function ItemSearchOne4Split(ByVal asCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne4Split", "@Code", asCode)
        End Function
        Public Shared Function ItemSearchOne4MID3(ByVal asCode As String, ByVal asWarehouseCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne4MID3", "@Code", asCode, "@WarehouseCode", asWarehouseCode)
        End Function
        Public Shared Function ItemSearchOne4ItemReturn(ByVal asOwnerCode As String, ByVal asCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne4ItemReturn", "@OwnerCode", asOwnerCode, "@Code", asCode)
        End Function
        Public Shared Function ItemSearchOne4PMDet(ByVal asCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne4PMDet", "@Code", asCode)
        End Function
        Public Shared Function ItemSearchOne4ShipOut(ByVal asCode As String) As SqlCommand
            Return NewCommand("ItemSearchOne4ShipOut", "@Code", asCode)
        End Function
        Public Shared Function MaterialSearchOne4Reserve(ByVal asCode As String) As SqlCommand
            Return NewCommand("MaterialSearchOne4Reserve", "@Code", asCode)
        End Function
    End Class

    ''' <summary>
    ''' Look-ups of one customer item, profile or other record by its code.
    ''' </summary>
    Public Class SP_Tmp03
        Public Shared Function CustItemSearchOne(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne", "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4UnplanIssue(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4UnplanIssue", "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4Adjustment(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4Adjustment", "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4Movement(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4Movement", "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4ChangeType(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4ChangeType", "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4Split(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4Split", "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4Reserve(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4Reserve", "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4ItemReturn(ByVal asOwnerCode As String, ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4ItemReturn", "@OwnerCode", asOwnerCode, "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4PMDet(ByVal asCustCode As String, ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4PMDet", "@CustCode", asCustCode, "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4CPM(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4CPM", "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4CPD(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4CPD", "@Code", asCode)
        End Function
        Public Shared Function CustItemSearchOne4ShipOut(ByVal asCode As String) As SqlCommand
            Return NewCommand("CustItemSearchOne4ShipOut", "@Code", asCode)
        End Function
        Public Shared Function CustProfileSearchOne(ByVal asCode As String, ByVal asOwnerCode As String) As SqlCommand
            Return NewCommand("CustProfileSearchOne", "@Code", asCode, "@OwnerCode", asOwnerCode)
        End Function
        Public Shared Function SuppProfileSearchOne(ByVal asCode As String, ByVal asOwnerCode As String) As SqlCommand
            Return NewCommand("SuppProfileSearchOne", "@Code", asCode, "@OwnerCode", asOwnerCode)
        End Function
        Public Shared Function GETSuppByFGV(ByVal asHideCode As String) As SqlCommand
            Return NewCommand("GETSuppByFGV", "@HideCode", asHideCode)
        End Function
        Public Shared Function SISearchOne(ByVal asCode As String) As SqlCommand
            Return NewCommand("SISearchOne", "@Code", asCode)
        End Function
        Public Shared Function GetPrintNameByPrintNum(ByVal asCode As String) As SqlCommand
            Return NewCommand("GetPrintNameByPrintNum", "@Code", asCode)
        End Function
        Public Shared Function PackingListFileGetOne(ByVal asCode As String) As SqlCommand
            Return NewCommand("PackingListFileGetOne", "@Code", asCode)
        End Function
        Public Shared Function GetSuppProfileNameByCode(ByVal asCode As String) As SqlCommand
            Return NewCommand("GetSuppProfileNameByCode", "@Code", asCode)
        End Function
        Public Shared Function SuppProfileGetOne(ByVal asCode As String) As SqlCommand
            Return NewCommand("SuppProfileGetOne", "@Code", asCode)
        End Function
        Public Shared Function GETDeliveryCompany(ByVal asHideCode As String) As SqlCommand
            Return NewCommand("GETDeliveryCompany", "@HideCode", asHideCode)
        End Function
        Public Shared Function GetBasicByCompany(ByVal asHideCode As String, ByVal asCode As String) As SqlCommand
            Return NewCommand("GetBasicByCompany", "@HideCode", asHideCode, "@Code", asCode)
        End Function
        Public Shared Function CustProfileSearchOne4Invoice(ByVal asCode As String, ByVal asOwnerCode As String) As SqlCommand
            Return NewCommand("CustProfileSearchOne4Invoice", "@Code", asCode, "@OwnerCode", asOwnerCode)
        End Function
        Public Shared Function GetCustBackbyCode(ByVal asCode As String) As SqlCommand
            Return NewCommand("GetCustBackbyCode", "@Code", asCode)
        End Function
    End Class
End Namespace
