' A numeric edit box that adds mandatory, zero, sign and range rules to the inherited editor. At
' run time the Validating handler calls fsuValidate, which picks one message or an empty string
' and passes it to fsuShowError. fsuShowError sets erpShowError and the mbHasError flag. HasError
' runs the same validation before it returns that flag. The back color follows ReadOnly and
' Mandatory and is recomputed when either one changes.
Option Explicit On 

Imports Janus.Windows.GridEX.EditControls

Namespace CustomControls
Public Class NumericEdit
    Inherits Janus.Windows.GridEX.EditControls.NumericEdit

    Public Sub New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If System.ComponentModel.LicenseManager.UsageMode <> System.ComponentModel.LicenseUsageMode.Designtime Then

            ' The handlers are attached here, not with Handles, so they depend on the design-time
            ' check above.
            AddHandler Me.Validating, AddressOf Me.NumericEdit_Validating_Handler
            AddHandler Me.ReadOnlyChanged, AddressOf Me.NumericEdit_ReadOnlyChanged_Handler

        End If

    End Sub

#Region " Definition of Control's Property "
    Dim mbMandatory As Boolean
    Public Property Mandatory() As Boolean
        Get
            Return mbMandatory
        End Get
        Set(ByVal Value As Boolean)
            mbMandatory = Value
            ' The color changes at once. A read-only control keeps its read-only color whatever
            ' Mandatory is.
            Call Me.fsuSetBackColor() 'Set backcolor depent on control status
        End Set
    End Property

    Dim moIconAlignment As System.Windows.Forms.ErrorIconAlignment = ErrorIconAlignment.MiddleRight
    Public Property IconAlignment() As System.Windows.Forms.ErrorIconAlignment
        Get
            Return moIconAlignment
        End Get
        Set(ByVal Value As System.Windows.Forms.ErrorIconAlignment)
            moIconAlignment = Value
            ' Both providers get the same alignment, so the mandatory icon and the error icon
            ' appear in the same place.
            erpShowMandatory.SetIconAlignment(Me, moIconAlignment)
            erpShowError.SetIconAlignment(Me, moIconAlignment)
        End Set
    End Property

    Dim mbAllowZero As Boolean = True
    Public Property AllowZero() As Boolean
        Get
            Return mbAllowZero
        End Get
        Set(ByVal Value As Boolean)
            mbAllowZero = Value
        End Set
    End Property

    Dim mbAllowNegative As Boolean = False
    Public Property AllowNegative() As Boolean
        Get
            Return mbAllowNegative
        End Get
        Set(ByVal Value As Boolean)
            mbAllowNegative = Value
        End Set
    End Property

    Dim mbHasError As Boolean

    ''' <summary>
    ''' Reading this re-validates and updates the shown error as a side effect, so text set through
    ''' SetCustomError is replaced by the result of validation.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property HasError() As Boolean
        Get
            Call Me.fsuValidate()
            Return mbHasError
        End Get
    End Property

    ''' <summary>
    ''' The default is the full Double range, so the max check passes until the property is
    ''' narrowed.
    ''' </summary>
    Dim mMaxValue As Double = Double.MaxValue
    <System.ComponentModel.Browsable(False)> Public Property MaxValue() As Double
        Get
            Return mMaxValue
        End Get
        Set(ByVal Value As Double)
            mMaxValue = Value
        End Set
    End Property

    ''' <summary>
    ''' The default is the full Double range, so the min check passes until the property is
    ''' narrowed.
    ''' </summary>
    Dim mMinValue As Double = Double.MinValue
    <System.ComponentModel.Browsable(False)> Public Property MinValue() As Double
        Get
            Return mMinValue
        End Get
        Set(ByVal Value As Double)
            mMinValue = Value
        End Set
    End Property
#End Region

#Region " Definition Control's Handle for Validating "
    ''' <summary>
    ''' e.Cancel is never set, so focus can leave the control even while it shows an error.
    ''' </summary>
    Private Sub NumericEdit_Validating_Handler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            Me.fsuValidate()
        Catch ex As Exception
            Library.ErrorHandler.ShowErrorBox(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' While the control is read-only it is left out of the tab order. Clearing ReadOnly restores
    ''' TabStop and the mandatory or normal color.
    ''' </summary>
    Private Sub NumericEdit_ReadOnlyChanged_Handler(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Control BackColor depend on Current Value :For Button Panel
            Call Me.fsuSetBackColor()

            'Control TabStop :Case Read only --> Tabstop = false
            Me.TabStop = Not Me.ReadOnly
        Catch ex As Exception
            Library.ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

#End Region

#Region " Definition Control's Function "
    ''' <summary>
    ''' SetCustomError
    ''' </summary>
    ''' <param name="asErrorText"></param>
    ''' <remarks>
    ''' Developer can set error text of this control by used this function.
    ''' </remarks>
    Public Sub SetCustomError(ByVal asErrorText As String)
        ' The text stays only until the next validation, which replaces it.
        Call Me.fsuShowError(asErrorText)
    End Sub

    Public Sub SetValue(ByVal aValue As Object)
        Me.Value = aValue

        If Me.DataBindings.Count > 0 Then
            ' The row is written directly, so the value reaches the data before binding would push
            ' it. The first binding's DataSource must be a DataRowView, or CType throws.
            CType(Me.DataBindings.Item(0).DataSource, System.Data.DataRowView).Item(Me.DataBindings.Item(0).BindingMemberInfo.BindingField) = aValue
        End If
    End Sub

#End Region

#Region " Definition Control's Manipulate Object (Private Sub/Function) "
    ''' <summary>
    ''' Read-only takes priority over mandatory, and mandatory over normal.
    ''' </summary>
    Private Sub fsuSetBackColor()
        If Me.ReadOnly = True Then
            Me.BackColor = Library.GobalConst.kgoFieldColorReadOnly
        Else
            If mbMandatory = True Then
                Me.BackColor = Library.GobalConst.kgoFieldColorMandatory
            Else
                Me.BackColor = Library.GobalConst.kgoFieldColorNormal
            End If
        End If
    End Sub

    Private Sub fsuValidate()

        If Me.ReadOnly = True Then
            Call Me.fsuShowError("")
        Else

            ' An empty value gets only the mandatory check. Exiting here skips the numeric checks,
            ' so an empty value never gets the zero or range messages.
            If Me.Value Is DBNull.Value Then
                If mbMandatory = True Then
                    Call Me.fsuShowError(Library.MsgText.GetText("MANDATORY", "", ""))
                Else
                    Call Me.fsuShowError("")
                End If
                Exit Sub
            End If


            ' Only the first rule that fails is reported. For example, with Value -5,
            ' AllowNegative False and MinValue 0, NONEG is shown, not EXCEEDMIN. With AllowZero
            ' True, a value of 0 goes on to the range checks. With MinValue 1 it gets EXCEEDMIN
            ' with "1".
            If Me.Value = 0 And mbAllowZero = False Then
                Call Me.fsuShowError(Library.MsgText.GetText("NOZERO", "", ""))
            ElseIf Me.Value < 0 And mbAllowNegative = False Then
                'Case allow negative value = False
                Call Me.fsuShowError(Library.MsgText.GetText("NONEG", "", ""))
            ElseIf Not (Me.Value >= mMinValue) Then
                'Case over MinValue
                Call Me.fsuShowError(Library.MsgText.GetText("EXCEEDMIN", CStr(mMinValue), ""))
            ElseIf Not (Me.Value <= mMaxValue) Then
                'Case over MaxValue
                Call Me.fsuShowError(Library.MsgText.GetText("EXCEEDMAX", CStr(mMaxValue), ""))
            Else
                ' Clearing with an empty string also resets mbHasError through fsuShowError.
                Call Me.fsuShowError("")
            End If
        End If
    End Sub

    Private Sub fsuShowError(ByVal asErrorText As String)
        Me.erpShowError.SetError(Me, asErrorText)
        ' An empty text means no error, so HasError is True exactly when non-empty text was last
        ' set.
        If asErrorText = "" Then
            mbHasError = False
        Else
            mbHasError = True
        End If
    End Sub

#End Region

End Class
End Namespace
