Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the controls as a user and a program would: protected event raisers and the
''' designer's Friend components are reached through reflection.
''' </summary>
Public Module Helpers

    Public Sub Raise(ByVal aoTarget As Object, ByVal asMethod As String, ByVal aoArgs As EventArgs)
        Dim loMethod As MethodInfo = Nothing
        Dim loType As Type = aoTarget.GetType()
        Do While loMethod Is Nothing
            loMethod = loType.GetMethod(asMethod, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, New Type() {aoArgs.GetType()}, Nothing)
            If loMethod Is Nothing Then loMethod = loType.GetMethod(asMethod, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            loType = loType.BaseType
        Loop
        loMethod.Invoke(aoTarget, New Object() {aoArgs})
    End Sub

    ''' <summary>
    ''' A Friend member the designer declared, such as erpShowError or ToolTip1.
    ''' </summary>
    Public Function Part(Of T)(ByVal aoControl As Object, ByVal asName As String) As T
        Dim loType As Type = aoControl.GetType()
        Do
            Dim loProperty As PropertyInfo = loType.GetProperty(asName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If loProperty IsNot Nothing Then Return CType(loProperty.GetValue(aoControl, Nothing), T)
            Dim loField As FieldInfo = loType.GetField(asName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If loField IsNot Nothing Then Return CType(loField.GetValue(aoControl), T)
            loType = loType.BaseType
        Loop
    End Function

    ''' <summary>
    ''' The text on a control's error icon.
    ''' </summary>
    Public Function ErrorText(ByVal aoControl As Control) As String
        Return Part(Of ErrorProvider)(aoControl, "erpShowError").GetError(aoControl)
    End Function

    ''' <summary>
    ''' A form named frmTest holding the controls, as a screen of the program would.
    ''' </summary>
    Public Function OnForm(ByVal ParamArray aoControls() As Control) As System.Windows.Forms.Form
        Dim loForm As New System.Windows.Forms.Form()
        loForm.Name = "frmTest"
        loForm.Controls.AddRange(aoControls)
        Return loForm
    End Function

    ''' <summary>
    ''' A bound row, as the program binds an edit control: the row's DataRowView is the source.
    ''' </summary>
    Public Function BoundRow(ByVal aoControl As Control, ByVal asProperty As String, ByVal asColumn As String, ByVal aoType As Type) As DataRowView
        Dim loTable As New DataTable("T")
        loTable.Columns.Add(asColumn, aoType)
        loTable.Rows.Add(loTable.NewRow())
        Dim loRow As DataRowView = loTable.DefaultView(0)
        aoControl.DataBindings.Add(asProperty, loRow, asColumn)
        Return loRow
    End Function

    Public Function Message(ByVal asCode As String, Optional ByVal asParam As String = "") As String
        Return Library.MsgText.GetText(asCode, asParam)
    End Function

End Module

''' <summary>
''' Answers the dialogs a control opens, as a user would.
''' </summary>
Public Module Dialogs

    ''' <summary>
    ''' Runs aoOpen, which shows a dialog of type T, and meanwhile answers it with aoAnswer; the
    ''' dialog is closed if the answer leaves it open.
    ''' </summary>
    Public Sub Answer(Of T As System.Windows.Forms.Form)(ByVal aoOpen As Action, ByVal aoAnswer As Action(Of T))
        Dim loError As Exception = Nothing
        Dim lbAnswered As Boolean = False
        Dim loTimer As New Timer With {.Interval = 100}
        AddHandler loTimer.Tick, Sub()
                                     Dim loForm As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                     If loForm Is Nothing Then Return
                                     loTimer.Stop()
                                     lbAnswered = True
                                     Try
                                         aoAnswer(loForm)
                                     Catch ex As Exception
                                         loError = ex
                                     End Try
                                     ' A box the dialog raised itself, such as Mono's "no printers" error, is
                                     ' closed before the dialog.
                                     For Each loOther As System.Windows.Forms.Form In Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Reverse().ToList()
                                         If loOther IsNot loForm AndAlso loOther.Modal Then loOther.Close()
                                     Next
                                     If loForm.Visible Then loForm.Close()
                                 End Sub
        loTimer.Start()
        Try
            aoOpen()
        Finally
            loTimer.Stop()
            loTimer.Dispose()
        End Try
        If loError IsNot Nothing Then Throw New Exception("The answer failed: " & loError.Message, loError)
        Assert.True(lbAnswered, GetType(T).Name & " was not shown")
    End Sub

    ''' <summary>
    ''' Runs aoAction and fails if it shows a message box meanwhile, such as ErrorHandler's error
    ''' box; the box is closed.
    ''' </summary>
    Public Sub NoMessageBox(ByVal aoAction As Action)
        Dim lsShown As String = Nothing
        Dim loTimer As New Timer With {.Interval = 100}
        AddHandler loTimer.Tick, Sub()
                                     Dim loBox As System.Windows.Forms.Form = Application.OpenForms.OfType(Of System.Windows.Forms.Form)().FirstOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                     If loBox Is Nothing Then Return
                                     lsShown = loBox.Text
                                     loBox.Close()
                                 End Sub
        loTimer.Start()
        Try
            aoAction()
        Finally
            loTimer.Dispose()
        End Try
        Assert.Null(lsShown)
    End Sub

    Public Sub Click(ByVal aoButton As System.Windows.Forms.Button)
        aoButton.PerformClick()
    End Sub

End Module
