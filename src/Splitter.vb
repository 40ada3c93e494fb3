Option Strict On
Option Explicit On 
Namespace CustomControls
''' <summary>
''' Adds nothing to the base splitter beyond the designer component container.
''' </summary>
Public Class Splitter
    Inherits System.Windows.Forms.Splitter

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
End Namespace
