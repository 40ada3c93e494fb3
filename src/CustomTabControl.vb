Option Explicit On 
Namespace CustomControls
''' <summary>
''' Adds nothing to the base tab page beyond the designer component container.
''' </summary>
Public Class TabPage
    Inherits System.Windows.Forms.TabPage

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class

Public Class TabControl
    Inherits System.Windows.Forms.TabControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub LoadCaption()
        'ดึงข้อมูล Caption Label
        Me.fsuSetCtrlLbl()

    End Sub


    Private Sub fsuSetCtrlLbl()
        Dim lsCtrlLists As String
        Dim sCtrlList() As String
        Dim sCtrlData() As String
        Dim icnt As Integer

        ' FindForm() must return a form, so call this only once the control sits on a form;
        ' otherwise reading Name throws.
        lsCtrlLists = Library.CtrlLbl.GetCaption(Me.FindForm().Name, Me.Tag, Me.Name, Library.EnumEmptyCaptionBehaviour.None)

        'Initial Tab's Name
        For icnt = 0 To Me.TabCount - 1
            ' Every tab starts as "<EMPTY>", so a tab with no entry in the caption list shows that
            ' instead of its designer text.
            Me.TabPages(icnt).Text = "<EMPTY>"
        Next

        'Set Language Caption (PinLabel)
        sCtrlList = Split(lsCtrlLists, "|")
        For icnt = 0 To sCtrlList.GetUpperBound(0)
            ' Entries are "index~caption"; any entry that does not split into exactly two parts is
            ' skipped.
            sCtrlData = Split(sCtrlList(icnt), "~") 'Check Invalid Label
            If sCtrlData.GetUpperBound(0) = 1 Then
                Try
                    ' A non-numeric or out-of-range index throws and is ignored, so that tab stays
                    ' "<EMPTY>".
                    Me.TabPages(CInt(sCtrlData(0))).Text = sCtrlData(1)
                Catch Ex As Exception

                End Try
            End If
        Next icnt
    End Sub

End Class
End Namespace
