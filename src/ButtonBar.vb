' A Janus button bar whose group and item texts are first reset to their keys and then overridden
' by entries from a CtrlLbl.GetCaption string. When ShowShortCutKeys is set, each text gets its
' one-based position as a suffix, such as " (2)".
Imports Janus.Windows.ButtonBar
Imports Library

Namespace CustomControls
Public Class ButtonBar
    Inherits Janus.Windows.ButtonBar.ButtonBar

    Private mbShowShortCutKeys As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    <System.ComponentModel.Browsable(False)> Public Property ShowShortCutKeys() As Boolean
        Get
            Return mbShowShortCutKeys
        End Get
        Set(ByVal Value As Boolean)
            mbShowShortCutKeys = Value
        End Set
    End Property

    Public Sub LoadCaption()
        fsuSetCtrlLbl()
    End Sub

    Private Sub fsuSetCtrlLbl()
        ' This is always True here, so the suffix depends only on mbShowShortCutKeys.
        Dim bShowAccKeys As Boolean = True
        Dim psAccKey As String
        Dim lsLbl As String = CtrlLbl.GetCaption(Me.FindForm.Name, Me.Tag, Me.Name, EnumEmptyCaptionBehaviour.eNoChange)
        Dim i As Integer
        Dim j As Integer
        Dim lsItems() As String
        Dim lsItemsCopy() As String

        ' Every group and item text is reset to its key first, so any the caption does not name
        ' still shows something.
        For i = 0 To Me.Groups.Count - 1
            psAccKey = IIf(mbShowShortCutKeys And bShowAccKeys, " (" & i + 1 & ")", "")
            Me.Groups.Item(i).Text = Me.Groups.Item(i).Key & psAccKey

            For j = 0 To Me.Groups.Item(i).Items.Count - 1
                psAccKey = IIf(mbShowShortCutKeys And bShowAccKeys, " (" & j + 1 & ")", "")
                Me.Groups.Item(i).Items.Item(j).Text = Me.Groups.Item(i).Items.Item(j).Key & psAccKey
            Next
        Next

        ' The caption is a "|"-separated list, and each entry is "group~text" or "group~item~text"
        ' with numeric indexes. For example, "0~File|1~2~Save" sets group 0 to "File" and item 2
        ' of group 1 to "Save". Entries with any other number of parts are ignored.
        lsItemsCopy = Split(lsLbl, "|")
        For i = 0 To lsItemsCopy.GetUpperBound(0)
            lsItems = Split(lsItemsCopy(i), "~")

            If lsItems.GetUpperBound(0) = 1 Then
                Try
                    ' The suffix uses the group's Index plus one. An entry with a non-numeric or
                    ' out-of-range index throws and is skipped by the Catch.
                    psAccKey = IIf(mbShowShortCutKeys And bShowAccKeys, " (" & Me.Groups.Item(CInt(lsItems(0))).Index + 1 & ")", "")
                    Me.Groups.Item(CInt(lsItems(0))).Text = lsItems(1) & psAccKey
                Catch ex As Exception
                    'Do nothing if the button does not exist.
                End Try
            ElseIf lsItems.GetUpperBound(0) = 2 Then
                Try
                    psAccKey = IIf(mbShowShortCutKeys And bShowAccKeys, " (" & Me.Groups.Item(CInt(lsItems(0))).Items.Item(CInt(lsItems(1))).Index + 1 & ")", "")
                    Me.Groups.Item(CInt(lsItems(0))).Items.Item(CInt(lsItems(1))).Text = lsItems(2) & psAccKey
                Catch ex As Exception
                    'Do nothing if the button does not exist.
                End Try
            End If
        Next

    End Sub
End Class
End Namespace
