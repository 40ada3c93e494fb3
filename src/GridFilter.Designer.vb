Namespace CustomControls
Partial Class GridFilter
    Inherits Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.ShowInTaskbar = False
        AddHandler mccOperatorList1.ValueChanged, AddressOf mccOperatorList1_ValueChanged_Handler
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Friend WithEvents btnClose As System.Windows.Forms.Button
    Protected Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents grbMain As System.Windows.Forms.GroupBox
    Friend WithEvents txtSchFrom1 As CustomControls.Textbox
    Friend WithEvents txtSchTo1 As CustomControls.Textbox
    Friend WithEvents mccOperatorList1 As CustomControls.MultiColumnCombo
    Friend WithEvents mccColumnList1 As CustomControls.MultiColumnCombo
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridEXLayout1 As Janus.Windows.GridEX.GridEXLayout = New Janus.Windows.GridEX.GridEXLayout
        Dim GridEXLayout2 As Janus.Windows.GridEX.GridEXLayout = New Janus.Windows.GridEX.GridEXLayout
        Me.grbMain = New System.Windows.Forms.GroupBox
        Me.mccColumnList1 = New CustomControls.MultiColumnCombo
        Me.mccOperatorList1 = New CustomControls.MultiColumnCombo
        Me.txtSchTo1 = New CustomControls.Textbox
        Me.txtSchFrom1 = New CustomControls.Textbox
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.grbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'grbMain
        '
        Me.grbMain.Controls.Add(Me.mccColumnList1)
        Me.grbMain.Controls.Add(Me.mccOperatorList1)
        Me.grbMain.Controls.Add(Me.txtSchTo1)
        Me.grbMain.Controls.Add(Me.txtSchFrom1)
        Me.grbMain.Location = New System.Drawing.Point(0, 0)
        Me.grbMain.Name = "grbMain"
        Me.grbMain.Size = New System.Drawing.Size(632, 64)
        Me.grbMain.TabIndex = 0
        Me.grbMain.TabStop = False
        '
        'mccColumnList1
        '
        Me.mccColumnList1.BackColor = System.Drawing.SystemColors.Window
        Me.mccColumnList1.ControlStyle.ButtonAppearance = Janus.Windows.GridEX.ButtonAppearance.Regular
        GridEXLayout1.LayoutString = "<GridEXLayoutData><RootTable><GroupCondition ID="""" /></RootTable><RowFormatStyle>" & _
        "<PredefinedStyle>RowFormatStyle</PredefinedStyle><BackColorGradient>Navy</BackColo" & _
        "rGradient></RowFormatStyle><WatermarkImage /><Font>PMingLiU, 9pt</Font><AllowEdit" & _
        ">False</AllowEdit><ExpandableGroups>False</ExpandableGroups><GroupByBoxVisible>Fa" & _
        "lse</GroupByBoxVisible><HideSelection>Highlight</HideSelection></GridEXLayoutData" & _
        ">"
        Me.mccColumnList1.DesignTimeLayout = GridEXLayout1
        Me.mccColumnList1.DisplayMember = ""
        Me.mccColumnList1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.mccColumnList1.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near
        Me.mccColumnList1.Location = New System.Drawing.Point(16, 24)
        Me.mccColumnList1.Mandatory = False
        Me.mccColumnList1.Name = "mccColumnList1"
        Me.mccColumnList1.Read_Only = False
        Me.mccColumnList1.SetIconAlignment = System.Windows.Forms.ErrorIconAlignment.MiddleRight
        Me.mccColumnList1.SetIconLocation = Me.mccColumnList1
        Me.mccColumnList1.Size = New System.Drawing.Size(144, 22)
        Me.mccColumnList1.TabIndex = 0
        Me.mccColumnList1.ValueMember = ""
        '
        'mccOperatorList1
        '
        Me.mccOperatorList1.BackColor = System.Drawing.SystemColors.Window
        Me.mccOperatorList1.ControlStyle.ButtonAppearance = Janus.Windows.GridEX.ButtonAppearance.Regular
        GridEXLayout2.LayoutString = "<GridEXLayoutData><RootTable><GroupCondition ID="""" /></RootTable><RowFormatStyle>" & _
        "<PredefinedStyle>RowFormatStyle</PredefinedStyle><BackColorGradient>Navy</BackColo" & _
        "rGradient></RowFormatStyle><WatermarkImage /><Font>PMingLiU, 9pt</Font><AllowEdit" & _
        ">False</AllowEdit><ExpandableGroups>False</ExpandableGroups><GroupByBoxVisible>Fa" & _
        "lse</GroupByBoxVisible><HideSelection>Highlight</HideSelection></GridEXLayoutData" & _
        ">"
        Me.mccOperatorList1.DesignTimeLayout = GridEXLayout2
        Me.mccOperatorList1.DisplayMember = ""
        Me.mccOperatorList1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.mccOperatorList1.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near
        Me.mccOperatorList1.Location = New System.Drawing.Point(160, 24)
        Me.mccOperatorList1.Mandatory = False
        Me.mccOperatorList1.Name = "mccOperatorList1"
        Me.mccOperatorList1.Read_Only = False
        Me.mccOperatorList1.SetIconAlignment = System.Windows.Forms.ErrorIconAlignment.MiddleRight
        Me.mccOperatorList1.SetIconLocation = Me.mccOperatorList1
        Me.mccOperatorList1.Size = New System.Drawing.Size(144, 22)
        Me.mccOperatorList1.TabIndex = 1
        Me.mccOperatorList1.ValueMember = ""
        '
        'txtSchTo1
        '
        Me.txtSchTo1.BackColor = System.Drawing.SystemColors.Control
        Me.txtSchTo1.HasError = False
        Me.txtSchTo1.IconAlignment = System.Windows.Forms.ErrorIconAlignment.MiddleRight
        Me.txtSchTo1.Location = New System.Drawing.Point(472, 24)
        Me.txtSchTo1.Mandatory = False
        Me.txtSchTo1.Name = "txtSchTo1"
        Me.txtSchTo1.ReadOnly = True
        Me.txtSchTo1.Size = New System.Drawing.Size(144, 22)
        Me.txtSchTo1.TabIndex = 3
        Me.txtSchTo1.Text = ""
        Me.txtSchTo1.ValidationLogic = CustomControls.EnumValidationLogic.None
        '
        'txtSchFrom1
        '
        Me.txtSchFrom1.BackColor = System.Drawing.SystemColors.Window
        Me.txtSchFrom1.HasError = False
        Me.txtSchFrom1.IconAlignment = System.Windows.Forms.ErrorIconAlignment.MiddleRight
        Me.txtSchFrom1.Location = New System.Drawing.Point(320, 24)
        Me.txtSchFrom1.Mandatory = False
        Me.txtSchFrom1.Name = "txtSchFrom1"
        Me.txtSchFrom1.Size = New System.Drawing.Size(144, 22)
        Me.txtSchFrom1.TabIndex = 2
        Me.txtSchFrom1.Text = ""
        Me.txtSchFrom1.ValidationLogic = CustomControls.EnumValidationLogic.None
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(316, 74)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(64, 24)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "&Close"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(252, 74)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(64, 24)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "O&k"
        '
        'GridFilter
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 15)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(632, 103)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.grbMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GridFilter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.grbMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
