' Stand-in for the company framework "Library" (see README): the users' grid templates, read
' from the templates that SP.GridLdlSeqSave stored.
Namespace Library
    Public Enum GridTemplateType
        DefaultVisibleColumn
        GroupByColumn
        SortKeyColumn
    End Enum

    Public Class CtrlGridSeq
        Private Shared moCache As DataTable

        ''' <summary>
        ''' Reads the stored templates again.
        ''' </summary>
        Public Shared Sub Load()
            moCache = Procedures.TemplateTable().Copy()
        End Sub

        ''' <summary>
        ''' One part of the user's template of a command; "" when there is none.
        ''' </summary>
        Public Shared Function GetString(ByVal asCommandText As String, ByVal asEmplCode As String, ByVal aeType As GridTemplateType) As String
            Dim loRows() As DataRow = Template(asCommandText, asEmplCode)
            If loRows.Length = 0 Then Return ""
            Return DataStore.Text(loRows(0), {"CGSQ_Visible", "CGSQ_Group", "CGSQ_Sort"}(aeType))
        End Function

        ''' <summary>
        ''' The caption timestamp the template was saved with, or Nothing.
        ''' </summary>
        Public Shared Function GetTimeStamp(ByVal asCommandText As String, ByVal asEmplCode As String) As Byte()
            Dim loRows() As DataRow = Template(asCommandText, asEmplCode)
            If loRows.Length = 0 Then Return Nothing
            Return TryCast(loRows(0)("CGSQ_TimeStamp"), Byte())
        End Function

        Private Shared Function Template(ByVal asCommandText As String, ByVal asEmplCode As String) As DataRow()
            If moCache Is Nothing Then Load()
            Return FindRows(moCache, "CGSQ_CommandText", asCommandText, "CGSQ_EmplCode", asEmplCode)
        End Function
    End Class

    ''' <summary>
    ''' Writes a table of the data to the cache that its reader loads, such as CtrlLbl.Load.
    ''' </summary>
    Public Class XMLLoader
        Public Shared Sub Write(ByVal asTable As String)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(CacheFile(asTable)))
            Dim loSet As New DataSet("LibraryData")
            loSet.Tables.Add(DataStore.Table(asTable).Copy())
            loSet.WriteXml(CacheFile(asTable))
        End Sub

        ''' <summary>
        ''' The cache of a table, kept for this run of the program.
        ''' </summary>
        Friend Shared Function CacheFile(ByVal asTable As String) As String
            Return IO.Path.Combine(IO.Path.GetTempPath(), "LibraryCache-" & Process.GetCurrentProcess().Id, asTable & ".xml")
        End Function
    End Class

    Public Class LogEx
        ''' <summary>
        ''' Adds a line to a text file.
        ''' </summary>
        Public Shared Sub AppendInfoFile(ByVal asPath As String, ByVal asLine As String)
            IO.File.AppendAllText(asPath, asLine & Environment.NewLine, System.Text.Encoding.UTF8)
        End Sub
    End Class
End Namespace
