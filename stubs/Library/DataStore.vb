' Stand-in for the company framework "Library" (see README): its tables (captions, messages,
' access rights) live in one DataSet read from the XML files of the LibraryData folder beside
' the program. The stand-in ships its messages there; the program ships its own captions.
Namespace Library
    Friend Module DataStore

        Private moData As DataSet

        Friend ReadOnly Property Data() As DataSet
            Get
                If moData Is Nothing Then
                    moData = New DataSet("LibraryData")
                    For Each loTable As DataTable In ReadFiles().Tables
                        moData.Merge(loTable)
                    Next
                End If
                Return moData
            End Get
        End Property

        Private Function ReadFiles() As DataSet
            Dim loData As New DataSet("LibraryData")
            Dim lsFolder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LibraryData")
            If IO.Directory.Exists(lsFolder) Then
                Dim lasFiles() As String = IO.Directory.GetFiles(lsFolder, "*.xml")
                Array.Sort(lasFiles)
                For Each lsFile As String In lasFiles
                    Dim loFile As New DataSet
                    loFile.ReadXml(lsFile)
                    loData.Merge(loFile)
                Next
            End If
            Return loData
        End Function

        ''' <summary>
        ''' A table of the data, made empty with these columns when no file holds it.
        ''' </summary>
        Friend Function Table(ByVal asTable As String, ByVal ParamArray asColumns() As String) As DataTable
            If Not Data.Tables.Contains(asTable) Then Data.Tables.Add(asTable)
            For Each lsColumn As String In asColumns
                If Not Data.Tables(asTable).Columns.Contains(lsColumn) Then Data.Tables(asTable).Columns.Add(lsColumn, If(lsColumn.EndsWith("TimeStamp"), GetType(Object), GetType(String)))
            Next
            Return Data.Tables(asTable)
        End Function

        ''' <summary>
        ''' The rows of a table whose columns equal the given values, given as column, value pairs.
        ''' A missing column, and DBNull, read as "".
        ''' </summary>
        Friend Function FindRows(ByVal aoTable As DataTable, ByVal ParamArray aoColumnValues() As Object) As DataRow()
            Dim loRows As New List(Of DataRow)
            If aoTable Is Nothing Then Return loRows.ToArray()
            For Each loRow As DataRow In aoTable.Rows
                If loRow.RowState = DataRowState.Deleted Then Continue For
                Dim lbMatch As Boolean = True
                For i As Integer = 0 To aoColumnValues.Length - 2 Step 2
                    If Text(loRow, CStr(aoColumnValues(i))) <> CStr(aoColumnValues(i + 1)) Then lbMatch = False
                Next
                If lbMatch Then loRows.Add(loRow)
            Next
            Return loRows.ToArray()
        End Function

        Friend Function FindRows(ByVal asTable As String, ByVal ParamArray aoColumnValues() As Object) As DataRow()
            Return FindRows(If(Data.Tables.Contains(asTable), Data.Tables(asTable), Nothing), aoColumnValues)
        End Function

        Friend Function Text(ByVal aoRow As DataRow, ByVal asColumn As String) As String
            If Not aoRow.Table.Columns.Contains(asColumn) OrElse IsDBNull(aoRow(asColumn)) Then Return ""
            Return CStr(aoRow(asColumn))
        End Function

        ''' <summary>
        ''' The text of the current language's column, asPrefix followed by Login.LangSeqNum.
        ''' </summary>
        Friend Function LangText(ByVal aoRow As DataRow, ByVal asPrefix As String) As String
            Return Text(aoRow, asPrefix & CStr(Login.LangSeqNum))
        End Function

    End Module
End Namespace
