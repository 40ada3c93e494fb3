' Stand-in for the company framework "Library" (see README): the field colours.
Namespace Library
    Public Class GobalConst
        Public Shared ReadOnly kgoFieldColorReadOnly As Color = Color.Gainsboro
        Public Shared ReadOnly kgoFieldColorMandatory As Color = Color.LightYellow
        Public Shared ReadOnly kgoFieldColorNormal As Color = SystemColors.Window
        Public Shared ReadOnly kgoCalendarBackColor As Color = Color.AliceBlue
    End Class
End Namespace
