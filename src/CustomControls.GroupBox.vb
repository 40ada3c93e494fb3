Imports Library

Namespace CustomControls
Public Class GroupBox

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub LoadCaption()
        ' Uses the box's own Tag with no retry, and requests empty text when no caption exists.
        Me.Text = CtrlLbl.GetCaption(Me.FindForm.Name, Me.Tag, Me.Name, EnumEmptyCaptionBehaviour.EmptyText)
    End Sub
End Class
End Namespace
