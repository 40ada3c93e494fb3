' Stand-in for the company framework "Library" (see README): the program's settings and its
' main window, set by the program.
Namespace Library
    Public Module App
        Public DebugMode As Boolean
        Public DataEntryPage As Boolean
        Public RuntimeFlag As Boolean
        ''' <summary>
        ''' The program's main window; Nothing when there is none.
        ''' </summary>
        Public MainReference As IMainReference
    End Module

    ''' <summary>
    ''' What the program's main window offers the controls.
    ''' </summary>
    Public Interface IMainReference
        ''' <summary>
        ''' Lets the user edit a caption; returns the text that replaces the current one.
        ''' </summary>
        Function LoadPopUpdateCtrlLbl(ByVal asFormName As String, ByVal aoFormTag As Object, ByVal asCtrlName As String, ByVal asCurrentText As String) As String
        ''' <summary>
        ''' Opens the maintenance screen of a lookup and returns when the user has finished.
        ''' </summary>
        Sub LoadComboForm(ByVal aeComboType As EnumComboType)
    End Interface
End Namespace
