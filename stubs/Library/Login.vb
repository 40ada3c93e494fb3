' Stand-in for the company framework "Library" (see README): the session of the logged-in user,
' set by the program.
Namespace Library
    Public Module Login
        ''' <summary>
        ''' 1 English, 2 Traditional Chinese (Big5), 3 Simplified Chinese.
        ''' </summary>
        Public LangSeqNum As Integer = 1
        Public EmplCode As String = ""
        Public UserID As String = ""
        Public CompanyCode As String = ""
        Public Big5CompanyName As String = ""
    End Module
End Namespace
