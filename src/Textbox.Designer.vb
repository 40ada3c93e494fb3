Namespace CustomControls
Partial Class Textbox
    Inherits System.Windows.Forms.TextBox

#Region " Windows Form Designer generated code "

	'Textbox overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents erpShowError As System.Windows.Forms.ErrorProvider
    Friend WithEvents erpShowMandatory As System.Windows.Forms.ErrorProvider
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Textbox))
        Me.erpShowError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.erpShowMandatory = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        '
        'erpShowMandatory
        '
        Me.erpShowMandatory.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.erpShowMandatory.Icon = CType(resources.GetObject("erpShowMandatory.Icon"), System.Drawing.Icon)
    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

#End Region

End Class
End Namespace
