' Stand-in for the company framework "Library" (see README): menu access rights, from the
' AccessRight table of the stand-in's data.
Namespace Library
    Public Class AccessRight

        ''' <summary>
        ''' Whether access rights are checked at all.
        ''' </summary>
        Public Shared Enabled As Boolean = True

        ''' <summary>
        ''' True when the AccessRight table holds the menu code with that function and right.
        ''' </summary>
        Public Shared Function Grant(ByVal asMenuCode As String, ByVal asFunction As String, ByVal asRight As String) As Boolean
            Return FindRows("AccessRight", "ACRT_MenuCode", asMenuCode, "ACRT_Function", asFunction, "ACRT_Right", asRight).Length > 0
        End Function

    End Class
End Namespace
