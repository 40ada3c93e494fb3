Imports Library

''' <summary>
''' Captions per language and the caption editor of debug mode.
''' </summary>
Public Class CaptionTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of this class for each test and disposes it afterwards, so these
    ''' resets put the shared static state back to language 1, debug mode off and no host. The next
    ''' test then starts clean, whatever this one changed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Login.LangSeqNum = 1
        App.DebugMode = False
        App.MainReference = Nothing
    End Sub

    ''' <summary>
    ''' The same controls are captioned twice, once for language 1 and once for language 2. The
    ''' second call must overwrite the first, which shows that LoadCaption reads Login.LangSeqNum on
    ''' every call. The button's designer text "designer" never survives.
    ''' </summary>
    <Fact>
    Public Sub LoadCaption_ShowsTheCaptionsOfTheCurrentLanguage()
        Dim btn As New CustomControls.Button With {.Name = "btnSave", .Text = "designer"}
        Dim chk As New CustomControls.CheckBox With {.Name = "chkActive"}
        Dim lbl As New CustomControls.Label With {.Name = "lblName", .Tag = "LBL"}
        Dim gpb As New CustomControls.GroupBox With {.Name = "gpbMain"}
        Dim rdb As New CustomControls.RadioButton With {.Name = "rdbYes"}
        OnForm(btn, chk, lbl, gpb, rdb)

        For Each liLanguage As Integer In {1, 2}
            Login.LangSeqNum = liLanguage
            btn.LoadCaption() : chk.LoadCaption() : lbl.LoadCaption() : gpb.LoadCaption() : rdb.LoadCaption()
            ' The texts are collected in the same order as the expected arrays below: button,
            ' check box, label, group box, radio button.
            Dim lasTexts() As String = {btn.Text, chk.Text, lbl.Text, gpb.Text, rdb.Text}
            If liLanguage = 1 Then
                Assert.Equal(New String() {"Save", "Active", "Name", "Main", "Yes"}, lasTexts)
            Else
                Assert.Equal(New String() {"儲存", "有效", "名稱", "主要", "是"}, lasTexts)
            End If
        Next
    End Sub

    ''' <summary>
    ''' None of these names has a caption, and each control type falls back differently. A Button
    ''' with an Image keeps its own text, while a Button without one shows its Name. CheckBox and
    ''' Label also show their Name, and GroupBox is blanked.
    ''' </summary>
    <Fact>
    Public Sub LoadCaption_WithoutCaption_FollowsEachControlsBehaviour()
        Dim btnImage As New CustomControls.Button With {.Name = "btnSave", .Text = "Pic", .Image = New Bitmap(4, 4)}
        Dim btnOther As New CustomControls.Button With {.Name = "btnOther", .Text = "Other"}
        Dim chk As New CustomControls.CheckBox With {.Name = "chkNone", .Text = "x"}
        Dim gpb As New CustomControls.GroupBox With {.Name = "gpbNone", .Text = "x"}
        Dim lbl As New CustomControls.Label With {.Name = "lblNone", .Text = "x"}
        OnForm(btnImage, btnOther, chk, gpb, lbl)
        btnImage.LoadCaption() : btnOther.LoadCaption() : chk.LoadCaption() : gpb.LoadCaption() : lbl.LoadCaption()

        Assert.Equal("Pic", btnImage.Text)
        Assert.Equal("btnOther", btnOther.Text)
        Assert.Equal("chkNone", chk.Text)
        Assert.Equal("", gpb.Text)
        Assert.Equal("lblNone", lbl.Text)
    End Sub

    ''' <summary>
    ''' All four pages are captioned by position under the one TabControl name. Pages 0 and 2 have
    ''' captions; pages 1 and 3 get the marker "&lt;EMPTY&gt;" instead of keeping "page1" and
    ''' "page3".
    ''' </summary>
    <Fact>
    Public Sub TabControl_LoadCaption_NamesTheListedTabsAndMarksTheOthersEmpty()
        Dim tab As New CustomControls.TabControl With {.Name = "tabMain"}
        For i As Integer = 0 To 3
            tab.TabPages.Add(New CustomControls.TabPage With {.Text = "page" & i})
        Next
        OnForm(tab)
        tab.LoadCaption()
        Assert.Equal(New String() {"General", "<EMPTY>", "Notes", "<EMPTY>"}, (From p As TabPage In tab.TabPages Select p.Text).ToArray())

        ' Switching to language 3 and loading again changes page 2, so each page's caption follows
        ' the current language.
        Login.LangSeqNum = 3
        tab.LoadCaption()
        Assert.Equal("备注", tab.TabPages(2).Text)
    End Sub

    ''' <summary>
    ''' Host records every caption-edit request as form name/form tag/control name/current text. It
    ''' answers with "Edited " plus the current text, so the test can check both the arguments and
    ''' that the control takes the returned value. LoadComboForm does nothing here.
    ''' </summary>
    Private Class Host
        Implements IMainReference
        Public Calls As New List(Of String)
        Public Function LoadPopUpdateCtrlLbl(ByVal asFormName As String, ByVal aoFormTag As Object, ByVal asCtrlName As String, ByVal asCurrentText As String) As String Implements IMainReference.LoadPopUpdateCtrlLbl
            Calls.Add(asFormName & "/" & CStr(aoFormTag) & "/" & asCtrlName & "/" & asCurrentText)
            Return "Edited " & asCurrentText
        End Function
        Public Sub LoadComboForm(ByVal aeComboType As EnumComboType) Implements IMainReference.LoadComboForm
        End Sub
    End Class

    ''' <summary>
    ''' Debug mode is on only while btn, chk, rdb and lbl are constructed, and it is off again for
    ''' btnOff and for all the clicks. Those four still call the host while btnOff does not, so the
    ''' edit hook is fixed when the control is created.
    ''' </summary>
    <Fact>
    Public Sub DebugMode_RightClickOrDoubleClick_EditsTheCaptionThroughTheHost()
        Dim loHost As New Host()
        App.MainReference = loHost
        App.DebugMode = True
        Dim btn As New CustomControls.Button With {.Name = "btnA", .Text = "A"}
        Dim chk As New CustomControls.CheckBox With {.Name = "chkB", .Text = "B"}
        Dim rdb As New CustomControls.RadioButton With {.Name = "rdbC", .Text = "C"}
        Dim lbl As New CustomControls.Label With {.Name = "lblD", .Text = "D"}
        App.DebugMode = False
        Dim btnOff As New CustomControls.Button With {.Name = "btnE", .Text = "E"}
        Dim loForm As System.Windows.Forms.Form = OnForm(btn, chk, rdb, lbl, btnOff)
        ' The form tag is set after the controls are placed on the form, yet "FT" shows up in
        ' every recorded call. The tag is therefore read at the moment of the click.
        loForm.Tag = "FT"

        Dim loRight As New MouseEventArgs(MouseButtons.Right, 1, 1, 1, 0)
        ' A left button press must not open the editor; only the right-button presses below and
        ' the label's double-click produce calls, in that order.
        Raise(btn, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
        For Each loControl As Control In New Control() {btn, chk, rdb, btnOff}
            Raise(loControl, "OnMouseDown", loRight)
        Next
        Raise(lbl, "OnDoubleClick", EventArgs.Empty)

        Assert.Equal(New String() {"frmTest/FT/btnA/A", "frmTest/FT/chkB/B", "frmTest/FT/rdbC/C", "frmTest/FT/lblD/D"}, loHost.Calls.ToArray())
        Assert.Equal(New String() {"Edited A", "Edited B", "Edited C", "Edited D", "E"}, {btn.Text, chk.Text, rdb.Text, lbl.Text, btnOff.Text})
    End Sub

    <Fact>
    Public Sub Label_Blink_FlipsTheTextAndRestoresTheCaption()
        Dim lbl As New CustomControls.Label With {.Name = "lblName", .Tag = "LBL"}
        Dim loForm As System.Windows.Forms.Form = OnForm(lbl)
        loForm.Show()
        Dim loThreads As New List(Of Integer)
        AddHandler lbl.TextChanged, Sub() loThreads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
        ' Wait checks the condition every 20 ms until it holds or the time limit passes.
        ' Application.DoEvents runs the queued window messages on this thread between checks;
        ' without it the form could not update while the test waits.
        Dim Wait As Action(Of Func(Of Boolean), Integer) = Sub(aoUntil, aiMilliseconds)
                                                             Dim ldUntil As Date = Now.AddMilliseconds(aiMilliseconds)
                                                             Do While Not aoUntil() AndAlso Now < ldUntil
                                                                 Application.DoEvents()
                                                                 Threading.Thread.Sleep(20)
                                                             Loop
                                                         End Sub
        ' The caption "Name" is loaded first, because blinking restores this caption rather than
        ' whatever text the label had before.
        lbl.LoadCaption()
        lbl.Blink(True)
        Dim ldStart As Date = Now
        ' The first blank must come between 400 and 1500 ms after Blink(True) starts, and the next
        ' change must put back "Name".
        Wait(Function() lbl.Text = "", 3000)
        Assert.Equal("", lbl.Text)
        Assert.InRange((Now - ldStart).TotalMilliseconds, 400, 1500)
        Wait(Function() lbl.Text <> "", 3000)
        Assert.Equal("Name", lbl.Text)

        ' Blink() with no argument is called while the text is blank. It puts the caption back at
        ' once, and the label then stays unchanged for 700 ms, so blinking has stopped.
        Wait(Function() lbl.Text = "", 3000)
        lbl.Blink()
        Assert.Equal("Name", lbl.Text)
        Wait(Function() False, 700)
        Assert.Equal("Name", lbl.Text)
        ' The timer's text changes ran on the form's own thread.
        Assert.Equal({Threading.Thread.CurrentThread.ManagedThreadId}, loThreads.Distinct().ToArray())

        ' Closing the form while the label blinks stops the timer with it.
        lbl.Blink(True)
        loForm.Close()
        ' moTimer is a private field of the label, read through Part so the test can see that its
        ' Enabled flag went false when the form closed.
        Assert.False(Part(Of System.Timers.Timer)(lbl, "moTimer").Enabled)
    End Sub

End Class
