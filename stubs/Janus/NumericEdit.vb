' Stand-in for the Janus numeric edit box (see README): a text box whose Value is the typed
' number, or DBNull when it is empty.
Namespace Janus.Windows.GridEX
    ''' <summary>
    ''' What an empty numeric box holds: DBNull (Null, also named KeepInField) or zero.
    ''' </summary>
    Public Enum NumericEditNullBehavior
        Null = 0
        KeepInField = 0
        ZeroValue = 1
    End Enum
End Namespace

Namespace Janus.Windows.GridEX.EditControls
    Public Class NumericEdit
        Inherits System.Windows.Forms.TextBox

        Private meNullBehavior As NumericEditNullBehavior = NumericEditNullBehavior.Null

        Public Sub New()
            Me.TextAlign = HorizontalAlignment.Right
        End Sub

        Public Property NullBehavior() As NumericEditNullBehavior
            Get
                Return meNullBehavior
            End Get
            Set(ByVal Value As NumericEditNullBehavior)
                meNullBehavior = Value
            End Set
        End Property

        ''' <summary>
        ''' The typed number as a Decimal; an empty or unreadable text gives DBNull, or 0 with
        ''' NullBehavior ZeroValue. DBNull and Nothing empty the box.
        ''' </summary>
        Public Property Value() As Object
            Get
                Dim ldValue As Decimal
                If Decimal.TryParse(Me.Text, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, ldValue) Then Return ldValue
                If meNullBehavior = NumericEditNullBehavior.ZeroValue Then Return 0D
                Return DBNull.Value
            End Get
            Set(ByVal Value As Object)
                If Value Is Nothing OrElse IsDBNull(Value) Then
                    Me.Text = ""
                Else
                    Me.Text = Convert.ToDecimal(Value).ToString(Globalization.CultureInfo.CurrentCulture)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only digits, the sign, the decimal separator and control keys are typed.
        ''' </summary>
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            Dim loFormat As Globalization.NumberFormatInfo = Globalization.CultureInfo.CurrentCulture.NumberFormat
            If Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) OrElse _
                    loFormat.NegativeSign.Contains(e.KeyChar) OrElse loFormat.NumberDecimalSeparator.Contains(e.KeyChar)) Then
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub
    End Class
End Namespace
