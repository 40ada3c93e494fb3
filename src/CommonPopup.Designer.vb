Imports Library

Namespace CustomControls
Partial Public Class CommonPopup
    Inherits Form
    Friend WithEvents grdList As GridEX
    Protected Friend WithEvents btnClose As System.Windows.Forms.Button
    Protected Friend WithEvents btnOk As System.Windows.Forms.Button
    Protected Friend WithEvents gpbSeparator As System.Windows.Forms.GroupBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.grdList = New GridEX()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.gpbSeparator = New System.Windows.Forms.GroupBox()
        CType(Me.grdList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdList
        '
        Me.grdList.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.[False]
        Me.grdList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdList.CtrlLbl = Nothing
        Me.grdList.FilterMode = Janus.Windows.GridEX.FilterMode.Automatic
        Me.grdList.FilterOn = True
        Me.grdList.FilterRowFormatStyle.BackColor = System.Drawing.Color.LemonChiffon
        Me.grdList.FilterRowFormatStyle.BackColorGradient = System.Drawing.Color.LemonChiffon
        Me.grdList.GroupByBoxVisible = False
        Me.grdList.Location = New System.Drawing.Point(0, 0)
        Me.grdList.Name = "grdList"
        Me.grdList.RecordNavigator = True
        Me.grdList.RowFormatStyle.BackColor = System.Drawing.Color.LightSteelBlue
        Me.grdList.RowFormatStyle.BackColorAlphaMode = Janus.Windows.GridEX.AlphaMode.Transparent
        Me.grdList.RowFormatStyle.BackColorGradient = System.Drawing.Color.AliceBlue
        Me.grdList.RowFormatStyle.BackgroundGradientMode = Janus.Windows.GridEX.BackgroundGradientMode.Horizontal
        Me.grdList.RowHeaders = Janus.Windows.GridEX.InheritableBoolean.[True]
        Me.grdList.SelectedFormatStyle.BackColorGradient = System.Drawing.SystemColors.Highlight
        Me.grdList.Size = New System.Drawing.Size(593, 328)
        Me.grdList.TabIndex = 0
        '
        'btnClose
        '
        Me.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(296, 344)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(64, 24)
        Me.btnClose.TabIndex = 73
        Me.btnClose.Text = "&Close"
        '
        'btnOk
        '
        Me.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnOk.Location = New System.Drawing.Point(232, 344)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(64, 24)
        Me.btnOk.TabIndex = 72
        Me.btnOk.Text = "O&k"
        '
        'gpbSeparator
        '
        Me.gpbSeparator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbSeparator.Location = New System.Drawing.Point(11, 328)
        Me.gpbSeparator.Name = "gpbSeparator"
        Me.gpbSeparator.Size = New System.Drawing.Size(571, 8)
        Me.gpbSeparator.TabIndex = 71
        Me.gpbSeparator.TabStop = False
        '
        'CommonPopup
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 15)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(592, 373)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.gpbSeparator)
        Me.Controls.Add(Me.grdList)
        Me.Name = "CommonPopup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.grdList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
