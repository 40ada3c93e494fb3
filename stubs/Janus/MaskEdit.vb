' Stand-in for the Janus mask edit box (see README): a text box with a Mask that tells whether
' its text fits, read as System.ComponentModel.MaskedTextProvider reads a mask.
Namespace Janus.Windows.GridEX.EditControls
    Public Class MaskEdit
        Inherits System.Windows.Forms.TextBox

        Private msMask As String = ""

        Public Property Mask() As String
            Get
                Return msMask
            End Get
            Set(ByVal Value As String)
                msMask = If(Value, "")
            End Set
        End Property

        ''' <summary>
        ''' Text set in code takes the box's CharacterCasing, as typed text does.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                If Value IsNot Nothing AndAlso Me.CharacterCasing = CharacterCasing.Upper Then Value = Value.ToUpper()
                If Value IsNot Nothing AndAlso Me.CharacterCasing = CharacterCasing.Lower Then Value = Value.ToLower()
                MyBase.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' True when the text fills the mask's required places with fitting characters, its
        ''' literals included; an empty or blank text, and any text under no mask, is valid.
        ''' </summary>
        Public ReadOnly Property IsTextValid() As Boolean
            Get
                If msMask = "" OrElse Me.Text.Trim() = "" Then Return True
                Dim loProvider As New System.ComponentModel.MaskedTextProvider(msMask)
                Return loProvider.Set(Me.Text) AndAlso loProvider.MaskCompleted
            End Get
        End Property
    End Class
End Namespace
