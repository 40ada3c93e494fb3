Imports System.ComponentModel

Namespace CustomControls
''' <summary>
''' Adds only a designer component container to the standard combo box. The form's validation walks
''' have no ComboBox case, so it is never counted.
''' </summary>
Public Class ComboBox

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

End Class
End Namespace
