Namespace Example
    ''' <summary>
    ''' The host's part: sets the session's language and shows one screen built from the controls.
    ''' Its captions come from LibraryData\CtrlLbl.xml beside the program.
    ''' Usage: Example.exe [language 1|2|3]
    ''' </summary>
    Public Module Program
        <STAThread>
        Public Sub Main(ByVal asArgs() As String)
            Library.Login.LangSeqNum = If(asArgs.Length > 0, CInt(asArgs(0)), 1)
            Library.App.RuntimeFlag = True
            Application.EnableVisualStyles()
            Application.Run(New frmExample())
        End Sub
    End Module
End Namespace
