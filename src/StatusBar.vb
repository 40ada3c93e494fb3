Option Strict On
Option Explicit On 
Namespace CustomControls
''' <summary>
''' Adds nothing to the base status bar beyond the designer component container.
''' </summary>
Public Class StatusBar
    Inherits System.Windows.Forms.StatusBar

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
End Namespace
