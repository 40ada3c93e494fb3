Imports Library

Namespace CustomControls
Partial Class GridCtrlLblEdit
    Inherits Form

    'Form 覆寫 Dispose 以清除元件清單。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Protected Friend WithEvents btnClose As System.Windows.Forms.Button

    Friend WithEvents GridList As GridEX
    Protected Friend WithEvents btnSave As System.Windows.Forms.Button

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GridList = New GridEX
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        CType(Me.GridList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridList
        '
        Me.GridList.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.[False]
        Me.GridList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridList.CtrlLbl = Nothing
        Me.GridList.FilterMode = Janus.Windows.GridEX.FilterMode.Automatic
        Me.GridList.FilterOn = True
        Me.GridList.FilterRowFormatStyle.BackColor = System.Drawing.Color.LemonChiffon
        Me.GridList.FilterRowFormatStyle.BackColorGradient = System.Drawing.Color.LemonChiffon
        Me.GridList.GroupByBoxVisible = False
        Me.GridList.Location = New System.Drawing.Point(8, 0)
        Me.GridList.Name = "GridList"
        Me.GridList.RecordNavigator = True
        Me.GridList.RowFormatStyle.BackColor = System.Drawing.Color.LightSteelBlue
        Me.GridList.RowFormatStyle.BackColorAlphaMode = Janus.Windows.GridEX.AlphaMode.Background
        Me.GridList.RowFormatStyle.BackColorGradient = System.Drawing.Color.AliceBlue
        Me.GridList.RowFormatStyle.BackgroundGradientMode = Janus.Windows.GridEX.BackgroundGradientMode.Horizontal
        Me.GridList.RowHeaders = Janus.Windows.GridEX.InheritableBoolean.[True]
        Me.GridList.SelectedFormatStyle.BackColorGradient = System.Drawing.SystemColors.Highlight
        Me.GridList.Size = New System.Drawing.Size(464, 272)
        Me.GridList.TabIndex = 1
        Me.GridList.TabKeyBehavior = Janus.Windows.GridEX.TabKeyBehavior.ControlNavigation
        '
        'btnClose
        '
        Me.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(240, 288)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(64, 24)
        Me.btnClose.TabIndex = 75
        Me.btnClose.Text = "&Close"
        '
        'btnSave
        '
        Me.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnSave.Location = New System.Drawing.Point(176, 288)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(64, 24)
        Me.btnSave.TabIndex = 74
        Me.btnSave.Text = "O&k"
        '
        'GridCtrlLblEdit
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 15)
        Me.ClientSize = New System.Drawing.Size(480, 333)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.GridList)
        Me.Name = "GridCtrlLblEdit"
        Me.Tag = ""
        Me.Text = "GridCtrlLblEdit"
        CType(Me.GridList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
