' A Windows Forms button that takes its text from CtrlLbl.GetCaption, keyed by form name, tag and
' control name. At run time in debug mode, a right-click passes those keys to
' App.MainReference.LoadPopUpdateCtrlLbl and shows the text it returns.
Imports Library

Namespace CustomControls
Public Class Button
    Inherits System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If System.ComponentModel.LicenseManager.UsageMode <> System.ComponentModel.LicenseUsageMode.Designtime Then
            fsuAddHandler()
        End If
    End Sub

    Public Sub LoadCaption()
        ' Buttons showing an image keep their current text.
        If Me.Image Is Nothing Then
            Me.Text = CtrlLbl.GetCaption(Me.FindForm.Name, Me.Tag, Me.Name, EnumEmptyCaptionBehaviour.eNoChange)
        End If
    End Sub

    Private Sub fsuAddHandler()
        If App.DebugMode Then
            AddHandler Me.MouseDown, AddressOf Button_MouseDown_Handler
        End If
    End Sub

    Private Sub Button_MouseDown_Handler(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            If Not IsNothing(App.MainReference) Then
                Me.Text = App.MainReference.LoadPopUpdateCtrlLbl(Me.FindForm.Name, Me.FindForm.Tag, Me.Name, Me.Text)
            End If
        End If
    End Sub

End Class
End Namespace
