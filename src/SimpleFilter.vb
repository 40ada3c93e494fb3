' Shows a modal dialog that builds a one-column filter for a GridEX table. The overloaded
' ShowDialog binds the table's columns to one combo and every ConditionOperator value to another,
' then runs the base dialog. The operator combo's change handler enables the second value box only
' for range operators. On OK, the typed values are converted to the chosen column's type, and the
' resulting condition replaces the table's filter.
Imports Janus.Windows.GridEX
Namespace CustomControls
Public Class SimpleFilter
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    Public Overloads Function ShowDialog(ByVal table As GridEXTable) As DialogResult

        cboColumn.DataSource = table.Columns

        cboColumn.DisplayMember = "Caption"

        cboColumn.SelectedItem = table.Columns(0)

        FillOperatorCombo()


        ' Calls the parameterless base ShowDialog. Any result other than OK leaves the table's
        ' filter untouched and returns Cancel.
        If Me.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim column As GridEXColumn = cboColumn.SelectedItem
            Dim op As ConditionOperator = cboOperator.SelectedItem
            Dim filterCondition As GridEXFilterCondition
            Dim filterValue As Object = ParseText(txtValue.Text, column)
            Dim filterValue2 As Object = Nothing
            ' txtValue2 is enabled only for Between or NotBetween, so other operators pass Nothing
            ' as the second value.
            If txtValue2.Enabled Then
                filterValue2 = ParseText(txtValue2.Text, column)
            End If
            filterCondition = New GridEXFilterCondition(column, op, filterValue, filterValue2)
            table.FilterCondition = filterCondition
            Return Windows.Forms.DialogResult.OK
        Else
            Return Windows.Forms.DialogResult.Cancel
        End If


    End Function

    Private Sub FillOperatorCombo()

        Dim values As Array = System.Enum.GetValues(GetType(ConditionOperator))

        cboOperator.DataSource = values

        cboOperator.SelectedItem = values.GetValue(0)

    End Sub

    Private Sub cboOperator_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOperator.SelectedIndexChanged
        Dim op As ConditionOperator = cboOperator.SelectedItem

        ' Only the range operators need an upper bound, so they alone enable the second box.
        If op = ConditionOperator.Between OrElse op = ConditionOperator.NotBetween Then
            txtValue2.Enabled = True
        Else
            txtValue2.Enabled = False
        End If

    End Sub


    ''' <summary>
    ''' Converts the text only when the column's type is exactly Int32, DateTime, Int16 or Double;
    ''' any other type gets the raw string back. Parse throws on text that doesn't fit, such as
    ''' "abc" for an Int32 column.
    ''' </summary>
    Private Function ParseText(ByVal text As String, ByVal column As GridEXColumn) As Object


        If column.Type.Equals(System.Type.GetType("System.Int32")) Then
            Return Int32.Parse(text)
        End If

        If column.Type.Equals(System.Type.GetType("System.DateTime")) Then
            Return System.DateTime.Parse(text)
        End If

        If column.Type.Equals(System.Type.GetType("System.Int16")) Then
            Return Int16.Parse(text)
        End If

        If column.Type.Equals(System.Type.GetType("System.Double")) Then
            Return Double.Parse(text)
        End If
        Return text

    End Function


End Class
End Namespace
