' A Janus date combo that, at run time, shows dates as yyyy/MM/dd with a null button and
' language-specific button texts. Its background colour follows the read-only and mandatory state.
' A mandatory value left empty is reported through an error provider. Validating, HasError and
' SetCustomError all go through fsuShowError, which keeps mbHasError in step with the error text
' shown.
Imports Janus.Windows.CalendarCombo
Imports Library

Namespace CustomControls
Public Class CalendarCombo
    Inherits Janus.Windows.CalendarCombo.CalendarCombo

    Private mbMandatory As Boolean
    Private moIconAlignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight
    Private mbReadOnly As Boolean
    ''' <summary>
    ''' This is set only by fsuShowError and is True while a non-empty error text is shown.
    ''' </summary>
    Private mbHasError As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If System.ComponentModel.LicenseManager.UsageMode <> System.ComponentModel.LicenseUsageMode.Designtime Then
            fsuSetdropdownlook()

            Me.ShowNullButton = True
            Me.DateFormat = Janus.Windows.CalendarCombo.DateFormat.Custom
            Me.CustomFormat = "yyyy/MM/dd"

            ' Any other language value leaves the default Janus button texts.
            Select Case Login.LangSeqNum
                Case EnumLangSeq.English
                    Me.TodayButtonText = "Today"
                    Me.NullButtonText = "Null"
                Case EnumLangSeq.BigFive
                    Me.TodayButtonText = "今天"
                    Me.NullButtonText = "空白"
                Case EnumLangSeq.SimpleFive
                    Me.TodayButtonText = "今天"
                    Me.NullButtonText = "空白"
            End Select

        End If
    End Sub

    Public Property Mandatory() As Boolean
        Get
            Return Me.mbMandatory
        End Get
        Set(ByVal Value As Boolean)
            Me.mbMandatory = Value
            ' The colour is recomputed on each change so the field shows the new state at once.
            Me.fsuSetBackColor()
        End Set
    End Property
    Public Property IconAlignment() As ErrorIconAlignment
        Get
            Return (moIconAlignment)
        End Get

        Set(ByVal Value As ErrorIconAlignment)
            moIconAlignment = Value
            erpShowMandatory.SetIconAlignment(Me, moIconAlignment)
            erpShowError.SetIconAlignment(Me, moIconAlignment)
        End Set
    End Property
    Public Property Read_Only() As Boolean
        Get
            Read_Only = (Me.mbReadOnly)
        End Get
        Set(ByVal Value As Boolean)
            Me.mbReadOnly = Value
            Me.ReadOnly = Me.mbReadOnly
            Me.fsuSetBackColor()
            ' Read-only fields are also taken out of the tab order.
            Me.TabStop = Not (Me.mbReadOnly)
        End Set
    End Property
    Public ReadOnly Property HasError() As Boolean
        Get
            ' Validation runs again before answering, so an error set through SetCustomError is
            ' replaced by the result of the mandatory check.
            Me.fsuValidate()
            HasError = Me.mbHasError
        End Get
    End Property


    Private Sub fsuSetBackColor()
        ' Read-only takes precedence over mandatory when choosing the colour.
        If Me.mbReadOnly Then
            Me.BackColor = GobalConst.kgoFieldColorReadOnly
        Else
            If Me.mbMandatory Then
                Me.BackColor = GobalConst.kgoFieldColorMandatory
            Else
                Me.BackColor = GobalConst.kgoFieldColorNormal
            End If
        End If
    End Sub

    Private Sub fsuSetdropdownlook()
        DropDownCalendar.BackColor = GobalConst.kgoCalendarBackColor
    End Sub

    Private Sub CalendarCombo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        Me.fsuValidate()
    End Sub

    Private Sub fsuValidate()
        If Me.mbReadOnly Then
            'no error msg
            Me.fsuShowError("")
        Else
            ' Only a DBNull BindableValue counts as empty.
            If Me.mbMandatory And Me.BindableValue Is System.DBNull.Value Then
                Me.fsuShowError(MsgText.GetText("MANDATORY", "", ""))
            Else
                'no error msg
                Me.fsuShowError("")
            End If
        End If
    End Sub

    Public Sub SetCustomError(ByVal asErrorText As String)
        fsuShowError(asErrorText)
    End Sub
    Public Sub SetValue(ByVal aValue As Object)
        'Datasource
        Me.BindableValue = aValue
        ' The value is also written straight into the first binding's column, which requires that
        ' binding's data source to be a DataRowView.
        If Me.DataBindings.Count > 0 Then
            'This line of code is used to update the value of the datasource one
            CType(Me.DataBindings.Item(0).DataSource, System.Data.DataRowView).Item(Me.DataBindings.Item(0).BindingMemberInfo.BindingField) = aValue
        End If
    End Sub
    Private Sub fsuShowError(ByVal asErrorText As String)
        Me.erpShowError.SetError(Me, asErrorText)
        ' An empty string clears both the icon and the error flag.
        If asErrorText = "" Then
            Me.mbHasError = False
        Else
            Me.mbHasError = True
        End If

    End Sub

End Class
End Namespace
