Namespace CustomControls
Partial Class TeeChart
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

	'TeeChart overrides dispose to clean up the component list.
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

    Friend WithEvents TChart As Steema.TeeChart.TChart

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TChart = New Steema.TeeChart.TChart()
        Me.SuspendLayout()
        '
        'TChart
        '
        Me.TChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TChart.Axes.Bottom.Labels.Angle = 90
        Me.TChart.Cursor = System.Windows.Forms.Cursors.Default
        Me.TChart.Header.Lines = New String() {"TeeChart"}
        Me.TChart.Location = New System.Drawing.Point(0, 0)
        Me.TChart.Name = "TChart"
        Me.TChart.Size = New System.Drawing.Size(592, 304)
        Me.TChart.TabIndex = 1
        '
        'TeeChart
        '
        Me.Controls.Add(Me.TChart)
        Me.Name = "TeeChart"
        Me.Size = New System.Drawing.Size(592, 312)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
