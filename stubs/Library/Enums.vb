' Stand-in for the company framework "Library" (see README): its enumerations.
Namespace Library
    ''' <summary>
    ''' What CtrlLbl.GetCaption gives when no caption is stored: "" for EmptyText, the key otherwise.
    ''' </summary>
    Public Enum EnumEmptyCaptionBehaviour
        ReturnKey
        None
        eNoChange
        ecbWithName
        EmptyText
        OriginalText
    End Enum

    Public Enum EnumComboType
        None = 0
        ecmDefault
    End Enum

    ''' <summary>
    ''' Only imported by the controls.
    ''' </summary>
    Public Class Connection
    End Class
End Namespace
