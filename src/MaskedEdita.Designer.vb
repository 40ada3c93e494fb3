Namespace CustomControls
Partial Class MaskedEdita
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose so that the component list is cleaned up.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents erpShowError As System.Windows.Forms.ErrorProvider
    Friend WithEvents lblSep1 As System.Windows.Forms.Label
    Friend WithEvents lblSep2 As System.Windows.Forms.Label
    Friend WithEvents jmeCode3 As Janus.Windows.GridEX.EditControls.MaskEdit
    Friend WithEvents jmeCode2 As Janus.Windows.GridEX.EditControls.MaskEdit
    Friend WithEvents jmeCode1 As Janus.Windows.GridEX.EditControls.MaskEdit
    Friend WithEvents txtCode As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.erpShowError = New System.Windows.Forms.ErrorProvider
        Me.lblSep1 = New System.Windows.Forms.Label
        Me.lblSep2 = New System.Windows.Forms.Label
        Me.jmeCode1 = New Janus.Windows.GridEX.EditControls.MaskEdit
        Me.jmeCode2 = New Janus.Windows.GridEX.EditControls.MaskEdit
        Me.jmeCode3 = New Janus.Windows.GridEX.EditControls.MaskEdit
        Me.txtCode = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'erpShowError
        '
        Me.erpShowError.ContainerControl = Me
        '
        'lblSep1
        '
        Me.lblSep1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSep1.Location = New System.Drawing.Point(30, 7)
        Me.lblSep1.Name = "lblSep1"
        Me.lblSep1.Size = New System.Drawing.Size(18, 8)
        Me.lblSep1.TabIndex = 4
        Me.lblSep1.Text = "-"
        Me.lblSep1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSep2
        '
        Me.lblSep2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSep2.Location = New System.Drawing.Point(86, 7)
        Me.lblSep2.Name = "lblSep2"
        Me.lblSep2.Size = New System.Drawing.Size(18, 8)
        Me.lblSep2.TabIndex = 5
        Me.lblSep2.Text = "-"
        Me.lblSep2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'jmeCode1
        '
        Me.jmeCode1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.jmeCode1.Location = New System.Drawing.Point(0, 0)
        Me.jmeCode1.Mask = "Aa"
        Me.jmeCode1.MaxLength = 2
        Me.jmeCode1.Name = "jmeCode1"
        Me.jmeCode1.Size = New System.Drawing.Size(32, 22)
        Me.jmeCode1.TabIndex = 1
        Me.jmeCode1.Text = "  "
        '
        'jmeCode2
        '
        Me.jmeCode2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.jmeCode2.Location = New System.Drawing.Point(40, 0)
        Me.jmeCode2.Mask = "Aaa"
        Me.jmeCode2.MaxLength = 3
        Me.jmeCode2.Name = "jmeCode2"
        Me.jmeCode2.Size = New System.Drawing.Size(48, 22)
        Me.jmeCode2.TabIndex = 2
        Me.jmeCode2.Text = "   "
        '
        'jmeCode3
        '
        Me.jmeCode3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.jmeCode3.Location = New System.Drawing.Point(96, 0)
        Me.jmeCode3.Mask = "Aa"
        Me.jmeCode3.MaxLength = 2
        Me.jmeCode3.Name = "jmeCode3"
        Me.jmeCode3.Size = New System.Drawing.Size(32, 22)
        Me.jmeCode3.TabIndex = 3
        Me.jmeCode3.Text = "  "
        '
        'txtCode
        '
        Me.txtCode.Location = New System.Drawing.Point(0, 0)
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(32, 22)
        Me.txtCode.TabIndex = 6
        Me.txtCode.TabStop = False
        Me.txtCode.Text = ""
        Me.txtCode.Visible = False
        '
        'MaskedEdita
        '
        Me.Controls.Add(Me.jmeCode3)
        Me.Controls.Add(Me.jmeCode2)
        Me.Controls.Add(Me.jmeCode1)
        Me.Controls.Add(Me.lblSep2)
        Me.Controls.Add(Me.lblSep1)
        Me.Controls.Add(Me.txtCode)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Name = "MaskedEdita"
        Me.Size = New System.Drawing.Size(128, 22)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
