Namespace CustomControls
Partial Class MultiColumnCombo
    Inherits Janus.Windows.GridEX.EditControls.MultiColumnCombo

    ' destructor
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim GridEXLayout1 As Janus.Windows.GridEX.GridEXLayout
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MultiColumnCombo))
        GridEXLayout1 = New Janus.Windows.GridEX.GridEXLayout
        Me.erpShowError = New System.Windows.Forms.ErrorProvider
        Me.erpShowMandatory = New System.Windows.Forms.ErrorProvider
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        '
        'erpShowMandatory
        '
        Me.erpShowMandatory.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.erpShowMandatory.Icon = CType(resources.GetObject("erpShowMandatory.Icon"), System.Drawing.Icon)
        '
        'MultiColumnCombo
        '
        Me.ControlStyle.ButtonAppearance = Janus.Windows.GridEX.ButtonAppearance.Regular
        GridEXLayout1.LayoutString = "<GridEXLayoutData><RootTable><GroupCondition ID="""" /></RootTable><RowFormatStyl" & _
        "e><PredefinedStyle>RowFormatStyle</PredefinedStyle><BackColorGradient>Navy</Back" & _
        "ColorGradient></RowFormatStyle><WatermarkImage /><AllowEdit>False</AllowEdit><Ex" & _
        "pandableGroups>False</ExpandableGroups><GroupByBoxVisible>False</GroupByBoxVisib" & _
        "le><HideSelection>Highlight</HideSelection></GridEXLayoutData>"
        Me.DesignTimeLayout = GridEXLayout1

    End Sub
#End Region

    Friend WithEvents erpShowError As System.Windows.Forms.ErrorProvider
    Friend WithEvents erpShowMandatory As System.Windows.Forms.ErrorProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
End Namespace
