' Stand-in for the Janus calendar combo (see README): a date box with a drop-down calendar whose
' value may be empty (DBNull), with Today and Null buttons under the calendar.
Namespace Janus.Windows.CalendarCombo
    ''' <summary>
    ''' How the date is shown; Custom uses CustomFormat.
    ''' </summary>
    Public Enum DateFormat
        [Short] = 0
        [Long] = 1
        Time = 2
        DateTime = 3
        Custom = 4
    End Enum

    Public Class CalendarCombo
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' The box is always read-only, so in this stub a date comes only from the calendar, the
        ''' Today and None buttons or code, unlike Janus, where the date can also be typed.
        ''' </summary>
        Private ReadOnly moBox As New TextBox With {.ReadOnly = True, .Dock = DockStyle.Fill}
        Private ReadOnly moDropButton As New Button With {.Text = "v", .Dock = DockStyle.Right, .Width = 20}
        Private ReadOnly moTodayButton As New Button With {.Text = "Today", .Dock = DockStyle.Left}
        Private ReadOnly moNullButton As New Button With {.Text = "None", .Dock = DockStyle.Right}
        Private ReadOnly moDropDown As New ToolStripDropDown With {.Padding = Padding.Empty}
        Private moValue As Object = DBNull.Value
        Private mdValue As Date = Date.Today
        Private meDateFormat As DateFormat = DateFormat.Short
        Private msCustomFormat As String = ""
        Private mbReadOnly As Boolean

        ''' <summary>
        ''' The calendar that drops down under the box.
        ''' </summary>
        Public ReadOnly DropDownCalendar As New MonthCalendar With {.MaxSelectionCount = 1}

        Public Sub New()
            Dim loButtons As New Panel With {.Dock = DockStyle.Bottom, .Height = 26}
            loButtons.Controls.AddRange(New Control() {moTodayButton, moNullButton})
            Dim loPanel As New Panel With {.Size = New Size(DropDownCalendar.Width, 188)}
            DropDownCalendar.Dock = DockStyle.Top
            loPanel.Controls.AddRange(New Control() {DropDownCalendar, loButtons})
            moDropDown.Items.Add(New ToolStripControlHost(loPanel) With {.Padding = Padding.Empty, .AutoSize = False, .Size = loPanel.Size})
            Me.Controls.AddRange(New Control() {moBox, moDropButton})
            Me.Height = moBox.PreferredHeight
            AddHandler moDropButton.Click, AddressOf DropButton_Click
            AddHandler DropDownCalendar.DateSelected, AddressOf Calendar_DateSelected
            AddHandler moTodayButton.Click, AddressOf TodayButton_Click
            AddHandler moNullButton.Click, AddressOf NullButton_Click
        End Sub

        ''' <summary>
        ''' The date, or DBNull when the box is empty.
        ''' </summary>
        Public Property BindableValue() As Object
            Get
                Return moValue
            End Get
            Set(ByVal Value As Object)
                If Value Is Nothing OrElse IsDBNull(Value) Then
                    moValue = DBNull.Value
                Else
                    mdValue = CDate(Value)
                    moValue = mdValue
                End If
                ShowValue()
            End Set
        End Property

        ''' <summary>
        ''' The date; setting it fills an empty box.
        ''' </summary>
        Public Property Value() As Date
            Get
                Return mdValue
            End Get
            Set(ByVal Value As Date)
                BindableValue = Value
            End Set
        End Property

        Public Property DateFormat() As DateFormat
            Get
                Return meDateFormat
            End Get
            Set(ByVal Value As DateFormat)
                meDateFormat = Value
                ShowValue()
            End Set
        End Property

        Public Property CustomFormat() As String
            Get
                Return msCustomFormat
            End Get
            Set(ByVal Value As String)
                msCustomFormat = Value
                ShowValue()
            End Set
        End Property

        Public Property ShowNullButton() As Boolean
            Get
                Return moNullButton.Visible
            End Get
            Set(ByVal Value As Boolean)
                moNullButton.Visible = Value
            End Set
        End Property

        Public Property TodayButtonText() As String
            Get
                Return moTodayButton.Text
            End Get
            Set(ByVal Value As String)
                moTodayButton.Text = Value
            End Set
        End Property

        Public Property NullButtonText() As String
            Get
                Return moNullButton.Text
            End Get
            Set(ByVal Value As String)
                moNullButton.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' A read-only box does not drop its calendar down.
        ''' </summary>
        Public Property [ReadOnly]() As Boolean
            Get
                Return mbReadOnly
            End Get
            Set(ByVal Value As Boolean)
                mbReadOnly = Value
                moDropButton.Enabled = Not Value
            End Set
        End Property

        Public Overrides Property BackColor() As Color
            Get
                Return moBox.BackColor
            End Get
            Set(ByVal Value As Color)
                moBox.BackColor = Value
            End Set
        End Property

        Private Sub ShowValue()
            If IsDBNull(moValue) Then
                moBox.Text = ""
                Return
            End If
            Select Case meDateFormat
                Case DateFormat.Custom : moBox.Text = mdValue.ToString(msCustomFormat)
                Case DateFormat.Long : moBox.Text = mdValue.ToString("D")
                Case DateFormat.Time : moBox.Text = mdValue.ToString("T")
                Case DateFormat.DateTime : moBox.Text = mdValue.ToString("G")
                Case Else : moBox.Text = mdValue.ToString("d")
            End Select
        End Sub

        Private Sub DropButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            DropDownCalendar.SetDate(mdValue)
            moDropDown.Show(Me, 0, Me.Height)
        End Sub

        Private Sub Calendar_DateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs)
            BindableValue = e.Start
            moDropDown.Close()
        End Sub

        Private Sub TodayButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            BindableValue = Date.Today
            moDropDown.Close()
        End Sub

        Private Sub NullButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            BindableValue = DBNull.Value
            moDropDown.Close()
        End Sub
    End Class
End Namespace
