' Stand-in for the company framework "Library" (see README): shows errors to the user.
Namespace Library
    Public Module ErrorHandler
        ''' <summary>
        ''' Shows the error and returns.
        ''' </summary>
        Public Sub ShowErrorBox(ByVal aoException As Exception, ByVal abExit As Boolean)
            MessageBox.Show(aoException.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Module
End Namespace
