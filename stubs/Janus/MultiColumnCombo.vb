' Stand-in for the Janus multi-column combo (see README): a text box with a button that drops down
' a grid of the combo's data; picking a row sets Value and shows the display member.
Imports Janus.Windows.GridEX

Namespace Janus.Windows.GridEX.EditControls
    ''' <summary>
    ''' The grid that drops down under a MultiColumnCombo.
    ''' </summary>
    Public Class MultiColumnDropDown
        Inherits Janus.Windows.GridEX.GridEX

        Public ValueMember As String = ""
        Public DisplayMember As String = ""

        ''' <summary>
        ''' The root table's columns.
        ''' </summary>
        Public ReadOnly Property Columns() As GridEXColumnCollection
            Get
                If RootTable Is Nothing Then Return New GridEXColumnCollection
                Return RootTable.Columns
            End Get
        End Property

        ''' <summary>
        ''' Moves to the first record whose column compares so with the value; False without a
        ''' column or a match.
        ''' </summary>
        Public Overloads Function Find(ByVal aoColumn As GridEXColumn, ByVal aeOperator As ConditionOperator, ByVal aoValue As Object, ByVal aiStartRow As Integer, ByVal aiDirection As Integer) As Boolean
            If aoColumn Is Nothing Then Return False
            Return Find(New GridEXFilterCondition(aoColumn, aeOperator, aoValue), aiStartRow, aiDirection)
        End Function
    End Class

    Public Class MultiColumnComboStyle
        ''' <summary>
        ''' Only stored in this stub: nothing here reads it, so the drop-down button looks the same
        ''' whatever is set, whereas in Janus the combo's button is drawn by this setting.
        ''' </summary>
        Public ButtonAppearance As ButtonAppearance
    End Class

    Public Class MultiColumnCombo
        Inherits System.Windows.Forms.UserControl

        Public ReadOnly TextBox As New System.Windows.Forms.TextBox With {.Dock = DockStyle.Fill, .BorderStyle = BorderStyle.None}
        Public ReadOnly DropDownList As New MultiColumnDropDown With {.Size = New Size(320, 180)}
        Public ReadOnly ControlStyle As New MultiColumnComboStyle
        ''' <summary>
        ''' Only stored in this stub: nothing here reads it, so assigning a layout leaves the
        ''' drop-down list's columns as they were, whereas in Janus the combo takes its list layout
        ''' from this property.
        ''' </summary>
        Public DesignTimeLayout As GridEXLayout
        Public ImageVerticalAlignment As ImageVerticalAlignment
        Private ReadOnly moButton As New System.Windows.Forms.Button With {.Text = "v", .Dock = DockStyle.Right, .Width = 20, .TabStop = False}
        Private ReadOnly moDropDown As New ToolStripDropDown With {.Padding = Padding.Empty}
        Private moValue As Object = DBNull.Value

        Public Event ValueChanged As EventHandler
        Public Event DropDownHide As EventHandler(Of ComboDropDownHideEventArgs)

        Public Sub New()
            Me.BorderStyle = BorderStyle.FixedSingle
            Me.Controls.AddRange(New Control() {TextBox, moButton})
            Me.Height = TextBox.PreferredHeight + 4
            moDropDown.Items.Add(New ToolStripControlHost(DropDownList) With {.Padding = Padding.Empty, .AutoSize = False, .Size = DropDownList.Size})
            AddHandler moButton.Click, Sub(s, e) ShowDropDown()
            AddHandler DropDownList.DoubleClick, Sub(s, e) PickRow()
            AddHandler DropDownList.KeyUp, AddressOf List_KeyUp
            AddHandler moDropDown.Closed, Sub(s, e) RaiseEvent DropDownHide(Me, New ComboDropDownHideEventArgs())
            AddHandler TextBox.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler TextBox.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler TextBox.MouseEnter, Sub(s, e) OnMouseEnter(e)
            AddHandler TextBox.MouseLeave, Sub(s, e) OnMouseLeave(e)
            AddHandler TextBox.Validated, Sub(s, e) TakeTypedText()
        End Sub

        Public Property ValueMember() As String
            Get
                Return DropDownList.ValueMember
            End Get
            Set(ByVal Value As String)
                DropDownList.ValueMember = Value
            End Set
        End Property

        Public Property DisplayMember() As String
            Get
                Return DropDownList.DisplayMember
            End Get
            Set(ByVal Value As String)
                DropDownList.DisplayMember = Value
            End Set
        End Property

        ''' <summary>
        ''' The list's data set.
        ''' </summary>
        Public Property DataSource() As Object
            Get
                Return DropDownList.DataSource
            End Get
            Set(ByVal Value As Object)
                DropDownList.DataSource = Value
            End Set
        End Property

        ''' <summary>
        ''' The chosen value, DBNull when empty; the box shows the display member of its row.
        ''' </summary>
        Public Property Value() As Object
            Get
                Return moValue
            End Get
            Set(ByVal Value As Object)
                If Value Is Nothing Then Value = DBNull.Value
                Dim lbChanged As Boolean = Not Object.Equals(Value, moValue)
                moValue = Value
                TextBox.Text = DisplayText(Value)
                If lbChanged Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Overrides Property BackColor() As Color
            Get
                Return TextBox.BackColor
            End Get
            Set(ByVal Value As Color)
                TextBox.BackColor = Value
                MyBase.BackColor = Value
            End Set
        End Property

        Private Function DisplayText(ByVal aoValue As Object) As String
            If IsDBNull(aoValue) Then Return ""
            Dim loRow As DataRowView = FindRow(ValueMember, aoValue)
            If loRow Is Nothing OrElse DisplayMember = "" OrElse Not loRow.Row.Table.Columns.Contains(DisplayMember) Then Return CStr(aoValue)
            Return CStr(If(IsDBNull(loRow(DisplayMember)), "", loRow(DisplayMember)))
        End Function

        ''' <summary>
        ''' The record whose column equals the value, without moving the list's row.
        ''' </summary>
        Private Function FindRow(ByVal asColumn As String, ByVal aoValue As Object) As DataRowView
            Dim loColumn As GridEXColumn = DropDownList.Columns(asColumn)
            If loColumn Is Nothing Then Return Nothing
            Dim loCondition As New GridEXFilterCondition(loColumn, ConditionOperator.Equal, aoValue)
            Return DropDownList.GetRows().Select(Function(r) r.DataRow).FirstOrDefault(Function(r) loCondition.Evaluate(r))
        End Function

        ''' <summary>
        ''' Typed text becomes the value of the row it names by display member, or the value itself.
        ''' </summary>
        Private Sub TakeTypedText()
            If TextBox.Text = DisplayText(moValue) Then Return
            Dim loRow As DataRowView = FindRow(DisplayMember, TextBox.Text)
            If loRow IsNot Nothing AndAlso loRow.Row.Table.Columns.Contains(ValueMember) Then
                Value = loRow(ValueMember)
            Else
                Value = If(TextBox.Text = "", CObj(DBNull.Value), TextBox.Text)
            End If
        End Sub

        Private Sub ShowDropDown()
            If Not TextBox.Enabled Then Return
            moDropDown.Items(0).Size = New Size(Math.Max(Me.Width, DropDownList.Width), DropDownList.Height)
            moDropDown.Show(Me, 0, Me.Height)
            DropDownList.Focus()
        End Sub

        Private Sub List_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyData = Keys.Enter Then PickRow()
        End Sub

        Private Sub PickRow()
            Dim loRow As GridEXRow = DropDownList.GetRow()
            If loRow IsNot Nothing AndAlso loRow.RowType = RowType.Record Then Value = DropDownList.GetValue(ValueMember)
            moDropDown.Close()
        End Sub
    End Class
End Namespace
