Namespace CustomControls
Partial Class GridEXa
	Inherits Janus.Windows.GridEX.GridEX

	'This call is required by the Windows Form Designer.
	Private components As System.ComponentModel.IContainer

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Friend WithEvents PrintPreviewDialog As System.Windows.Forms.PrintPreviewDialog
	Friend WithEvents GridEXPrintDocument As Janus.Windows.GridEX.GridEXPrintDocument

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(GridEXa))
		Me.PrintPreviewDialog = New System.Windows.Forms.PrintPreviewDialog
		Me.GridEXPrintDocument = New Janus.Windows.GridEX.GridEXPrintDocument
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'PrintPreviewDialog
		'
		Me.PrintPreviewDialog.AutoScrollMargin = New System.Drawing.Size(0, 0)
		Me.PrintPreviewDialog.AutoScrollMinSize = New System.Drawing.Size(0, 0)
		Me.PrintPreviewDialog.ClientSize = New System.Drawing.Size(400, 300)
		Me.PrintPreviewDialog.Document = Me.GridEXPrintDocument
		Me.PrintPreviewDialog.Enabled = True
		Me.PrintPreviewDialog.Icon = CType(resources.GetObject("PrintPreviewDialog.Icon"), System.Drawing.Icon)
		Me.PrintPreviewDialog.Location = New System.Drawing.Point(176, 17)
		Me.PrintPreviewDialog.MinimumSize = New System.Drawing.Size(375, 250)
		Me.PrintPreviewDialog.Name = "PrintPreviewDialog"
		Me.PrintPreviewDialog.TransparencyKey = System.Drawing.Color.Empty
		Me.PrintPreviewDialog.Visible = False
		'
		'GridEXPrintDocument
		'
		Me.GridEXPrintDocument.CardColumnsPerPage = 2
		Me.GridEXPrintDocument.ExpandFarColumn = True
		Me.GridEXPrintDocument.FitColumns = Janus.Windows.GridEX.FitColumnsMode.NoFit
		Me.GridEXPrintDocument.GridEX = Me
		Me.GridEXPrintDocument.PageFooterCenter = ""
		Me.GridEXPrintDocument.PageFooterLeft = ""
		Me.GridEXPrintDocument.PageFooterRight = ""
		Me.GridEXPrintDocument.PageHeaderCenter = ""
		Me.GridEXPrintDocument.PageHeaderLeft = ""
		Me.GridEXPrintDocument.PageHeaderRight = ""
		Me.GridEXPrintDocument.PrintBackgroundImage = False
		Me.GridEXPrintDocument.PrintCollapsedRows = True
		Me.GridEXPrintDocument.PrintHierarchical = False
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

End Class
End Namespace
