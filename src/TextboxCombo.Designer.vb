Namespace CustomControls
Partial Class TextboxCombo
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents btnSch As Button
    Friend WithEvents txtCode As Textbox
    Friend WithEvents txtHideCode As Textbox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TextboxCombo))
        Me.txtCode = New Textbox
        Me.btnSch = New Button
        Me.txtHideCode = New CustomControls.Textbox
        Me.SuspendLayout()
        '
        'txtCode
        '
        Me.txtCode.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.txtCode.BackColor = System.Drawing.SystemColors.Window
        Me.txtCode.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCode.HasError = False
        Me.txtCode.IconAlignment = System.Windows.Forms.ErrorIconAlignment.MiddleRight
        Me.txtCode.Location = New System.Drawing.Point(0, 0)
        Me.txtCode.Mandatory = False
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(128, 22)
        Me.txtCode.TabIndex = 2
        Me.txtCode.Text = ""
        Me.txtCode.ValidationLogic = EnumValidationLogic.None
        '
        'btnSch
        '
        Me.btnSch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSch.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSch.Image = CType(resources.GetObject("btnSch.Image"), System.Drawing.Image)
        Me.btnSch.Location = New System.Drawing.Point(106, 2)
        Me.btnSch.Name = "btnSch"
        Me.btnSch.Size = New System.Drawing.Size(20, 19)
        Me.btnSch.TabIndex = 3
        '
        'txtHideCode
        '
        Me.txtHideCode.BackColor = System.Drawing.SystemColors.Window
        Me.txtHideCode.HasError = False
        Me.txtHideCode.IconAlignment = System.Windows.Forms.ErrorIconAlignment.MiddleRight
        Me.txtHideCode.Location = New System.Drawing.Point(144, 8)
        Me.txtHideCode.Mandatory = False
        Me.txtHideCode.Name = "txtHideCode"
        Me.txtHideCode.TabIndex = 4
        Me.txtHideCode.Text = ""
        Me.txtHideCode.ValidationLogic = EnumValidationLogic.None
        Me.txtHideCode.Visible = False
        '
        'TextboxCombo
        '
        Me.Controls.Add(Me.txtHideCode)
        Me.Controls.Add(Me.btnSch)
        Me.Controls.Add(Me.txtCode)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "TextboxCombo"
        Me.Size = New System.Drawing.Size(152, 24)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
