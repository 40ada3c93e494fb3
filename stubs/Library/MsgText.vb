' Stand-in for the company framework "Library" (see README): message texts per language, from
' the MsgText table of the stand-in's data.
Namespace Library
    Public Class MsgText

        ''' <summary>
        ''' The current language's text of the message, with %1 and %2 replaced by the parameters.
        ''' A code with no message gives the code itself, never "".
        ''' </summary>
        Public Shared Function GetText(ByVal asMsgCode As String, Optional ByVal asParam1 As String = "", Optional ByVal asParam2 As String = "") As String
            Dim loRows() As DataRow = FindRows("MsgText", "MSTX_Code", asMsgCode)
            Dim lsText As String = asMsgCode
            If loRows.Length > 0 AndAlso LangText(loRows(0), "MSTX_Text_") <> "" Then lsText = LangText(loRows(0), "MSTX_Text_")
            Return lsText.Replace("%1", asParam1).Replace("%2", asParam2)
        End Function

    End Class
End Namespace
