' Lists the validation modes a custom input control can apply.
Imports System.Windows.Forms

Namespace CustomControls

    Public Enum EnumValidationLogic
        None
        NumericOnly
        LetterOnly
        NumericAndLetter
    End Enum

End Namespace
