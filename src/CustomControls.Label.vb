' A label whose caption comes from CtrlLbl.GetCaption, first keyed by the form's Tag and then by
' its own Tag. LoadCaption stores the loaded caption in msText. Blink then uses a half-second
' timer to swap the text between empty and msText. At run time in debug mode, double-clicking
' opens a caption editor through App.MainReference.
Imports Library

Namespace CustomControls
Public Class Label

#Region "Local variable"

    ''' <summary>
    ''' Blinking restores from this field, so a label whose LoadCaption never ran blinks to, and
    ''' stops on, an empty caption.
    ''' </summary>
    Private msText As String = ""

    Private WithEvents moTimer As System.Timers.Timer

    Private mbIsBlink As Boolean = False

#End Region

#Region "Private Sub & Function"

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The handler is attached only at run time, so double-clicking in the designer never opens
        ' the editor.
        If System.ComponentModel.LicenseManager.UsageMode <> System.ComponentModel.LicenseUsageMode.Designtime Then
            Call fsuAddHandler()
        End If

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub LoadCaption()
        Me.Text = CtrlLbl.GetCaption(Me.FindForm.Name, Me.FindForm.Tag, Me.Name, EnumEmptyCaptionBehaviour.OriginalText)
        ' If the form-Tag lookup gives back the control's own name, the lookup is tried again with
        ' the label's own Tag.
        If Me.Text = Me.Name Then
            Me.Text = CtrlLbl.GetCaption(Me.FindForm.Name, Me.Tag, Me.Name, EnumEmptyCaptionBehaviour.OriginalText)
        End If
        msText = Me.Text
    End Sub

    ''' <summary>
    ''' Passing False toggles the state and passing True forces blinking on, so calling Blink()
    ''' twice starts and then stops it.
    ''' </summary>
    Public Sub Blink(Optional ByVal abSwitch As Boolean = False)
        If abSwitch = False Then
            mbIsBlink = Not mbIsBlink
        Else
            mbIsBlink = abSwitch
        End If

        ' SynchronizingObject = Me raises Elapsed on the control's thread, which the handler needs
        ' because it sets Text.
        If moTimer Is Nothing Then moTimer = New Timers.Timer With {.SynchronizingObject = Me}

        If mbIsBlink Then
            moTimer.Interval = 500
            moTimer.Enabled = True
            moTimer.Start()
        Else
            moTimer.Stop()
            moTimer.Enabled = False
            Me.Text = msText
        End If
    End Sub

    Private Sub moTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles moTimer.Elapsed
        If Me.Text = "" Then
            Me.Text = msText
        Else
            Me.Text = ""
        End If
    End Sub

    Private Sub fsuAddHandler()
        If App.DebugMode = True Then
            AddHandler Me.DoubleClick, AddressOf Label_DoubleClick_Handler
        End If
    End Sub

    Private Sub Label_DoubleClick_Handler(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not IsNothing(App.MainReference) Then Me.Text = App.MainReference.LoadPopUpdateCtrlLbl(Me.FindForm.Name, Me.FindForm.Tag, Me.Name, Me.Text)
    End Sub

#End Region

End Class
End Namespace
