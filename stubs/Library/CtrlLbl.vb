' Stand-in for the company framework "Library" (see README): captions per language, from the
' CtrlLbl table of the stand-in's data.
Namespace Library
    Public Class CtrlLbl

        ''' <summary>
        ''' The current language's text of the caption keyed by form, instance (a control's or a
        ''' form's Tag) and control. With none, EmptyText gives "" and every other behaviour the key.
        ''' </summary>
        Public Shared Function GetCaption(ByVal asFormName As String, ByVal aoInstance As Object, ByVal asCtrlName As String, _
                                          Optional ByVal aeBehaviour As EnumEmptyCaptionBehaviour = EnumEmptyCaptionBehaviour.ReturnKey) As String
            Dim loRows() As DataRow = FindCaption(asFormName, aoInstance, asCtrlName)
            If loRows.Length > 0 Then Return LangText(loRows(0), "CTLB_Text_")
            If aeBehaviour = EnumEmptyCaptionBehaviour.EmptyText Then Return ""
            Return asCtrlName
        End Function

        ''' <summary>
        ''' The stored timestamp of the caption row, or Nothing.
        ''' </summary>
        Public Shared Function GetTimeStamp(ByVal asFormName As String, ByVal aoInstance As Object, ByVal asCtrlName As String) As Byte()
            Dim loRows() As DataRow = FindCaption(asFormName, aoInstance, asCtrlName)
            If loRows.Length = 0 OrElse Text(loRows(0), "CTLB_TimeStamp") = "" Then Return Nothing
            Return BitConverter.GetBytes(CLng(Text(loRows(0), "CTLB_TimeStamp")))
        End Function

        Private Shared moCache As DataTable

        ''' <summary>
        ''' Reads the captions again: from the cache XMLLoader.Write made, else from the data.
        ''' </summary>
        Public Shared Sub Load()
            Dim lsFile As String = XMLLoader.CacheFile("CtrlLbl")
            Dim loSet As New DataSet
            If IO.File.Exists(lsFile) Then loSet.ReadXml(lsFile)
            moCache = If(loSet.Tables.Contains("CtrlLbl"), loSet.Tables("CtrlLbl"), DataStore.Table("CtrlLbl").Copy())
        End Sub

        Private Shared Function FindCaption(ByVal asFormName As String, ByVal aoInstance As Object, ByVal asCtrlName As String) As DataRow()
            If moCache Is Nothing Then Load()
            Return FindRows(moCache, "CTLB_FormName", asFormName, "CTLB_InstanceName", CStr(aoInstance), "CTLB_CtrlName", asCtrlName)
        End Function

    End Class
End Namespace
