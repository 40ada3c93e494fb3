Option Strict On
Option Explicit On 
Namespace CustomControls
''' <summary>
''' Adds nothing to the base panel beyond the designer component container.
''' </summary>
Public Class Panel
    Inherits System.Windows.Forms.Panel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
End Namespace
