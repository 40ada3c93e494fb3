Namespace CustomControls
Partial Class CalendarCombo

    'Control overrides dispose to clean up the component list.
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
    Friend WithEvents erpShowError As System.Windows.Forms.ErrorProvider
    Friend WithEvents erpShowMandatory As System.Windows.Forms.ErrorProvider
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CalendarCombo))
        Me.erpShowError = New System.Windows.Forms.ErrorProvider
        Me.erpShowMandatory = New System.Windows.Forms.ErrorProvider
        '
        'erpShowMandatory
        '
        Me.erpShowMandatory.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.erpShowMandatory.Icon = CType(resources.GetObject("erpShowMandatory.Icon"), System.Drawing.Icon)
        '
        'DropDownCalendar
        '
        Me.DropDownCalendar.Location = New System.Drawing.Point(0, 0)
        Me.DropDownCalendar.Name = ""
        Me.DropDownCalendar.Size = New System.Drawing.Size(2, 37)
        Me.DropDownCalendar.TabIndex = 0
    End Sub

End Class
End Namespace
