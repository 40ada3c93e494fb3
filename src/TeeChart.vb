' Draws a line chart from the first table of a dataset and maps bottom-axis numbers back to text
' labels from a chosen column. LoadChart keeps the dataset and label column name in fields,
' because TChart_GetAxisLabel reads them later whenever the chart draws its axis labels. Each call
' to LoadChart adds one Line series, one FastLine series and one MarksTip tool. Reset removes all
' of them, so call it before loading again.
Option Explicit On
Option Strict On

Imports Library
Imports Steema.TeeChart
Imports Steema.TeeChart.Styles

Namespace CustomControls
Public Class TeeChart

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region " Declarations "

    Public moDataSet As CustDataSet
    Public msParameter As String
    Public msType As String
    Public miCountAxis As Integer
    Public miCountMarksTip As Integer
    Private msLabelColumnName As String

#End Region

#Region " Functions & Procedures "

    Public Sub LoadChart(ByVal aoDataSet As CustDataSet, ByVal asHeader As String, _
                 ByVal asBottomCaption As String, ByVal asColumnName As String, _
                 ByVal asLabelColumnName As String)

        Dim loLine As Line
        Dim loMarksTip As Tools.MarksTip
        Dim liCount As Integer
        ' These two fields are what TChart_GetAxisLabel uses to turn row indexes into label text.
        moDataSet = aoDataSet
        miCountAxis = 0
        miCountMarksTip = 0
        msLabelColumnName = asLabelColumnName

        ' create series and markstip
        loLine = New Line(Me.TChart.Chart)
        loMarksTip = New Tools.MarksTip(Me.TChart.Chart)

        ' The tip is bound to the new line and shows a point's X value, which is its row index,
        ' after the mouse rests for 500 ms.
        With loMarksTip
            .Active = True
            .MouseDelay = 500
            .MouseAction = Tools.MarksTipMouseAction.Move
            .Style = Styles.MarksStyles.XValue
            .Series = loLine
        End With

        AddHandler loMarksTip.GetText, AddressOf MarksTip_GetText


        Try
            Me.TChart.Header.Text = asHeader
            Me.TChart.Legend.Visible = False

            Me.TChart.Axes.Bottom.Labels.Angle = 90
            Me.TChart.Axes.Bottom.Title.Caption = asBottomCaption

            For liCount = 0 To moDataSet.Tables(0).Rows.Count - 1
                ' The X value is the row index and the point label is left empty, so the text
                ' comes from TChart_GetAxisLabel. A DBNull value makes CDbl throw, and the catch
                ' below keeps only the points added so far.
                loLine.Add(liCount, CDbl(moDataSet.Tables(0).Rows(liCount).Item(asColumnName)), "")
            Next

            loLine.Marks.Visible = True

            ' This second series holds the value 100 once per row and is drawn in black.
            With New FastLine(Me.TChart.Chart)
                For liCount = 0 To moDataSet.Tables(0).Rows.Count - 1
                    .Add(100)
                Next
                .Color = System.Drawing.Color.Black
            End With

            ' Negative values appear in parentheses, so -1234.5 shows as (1,234.50).
            Me.TChart.Axes.Left.Labels.ValueFormat = "#,##0.00;(#,##0.00)"

        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try

    End Sub

    Public Sub PrintGraph()
        'send chart to a printer 
        Try
            Me.TChart.Printer.Preview()
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' Without this, another LoadChart call stacks new series and tips on top of the old ones.
    ''' </summary>
    Public Sub Reset()
        Try
            Me.TChart.Series.Clear()
            ' The marks tips LoadChart added go with their series.
            Me.TChart.Tools.Clear()
            Me.TChart.Header.Text = ""
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    Private Sub MarksTip_GetText(ByVal sender As Tools.MarksTip, ByVal e As Tools.MarksTipGetTextEventArgs)

    End Sub

    Private Sub TChart_GetAxisLabel(ByVal sender As Object, ByVal e As Steema.TeeChart.GetAxisLabelEventArgs) Handles TChart.GetAxisLabel
        ' Only bottom-axis labels inside the row range are replaced, and a tick between two rows
        ' gets none. A DBNull label becomes empty text.
        If CType(sender, Axis) Is Me.TChart.Axes.Bottom AndAlso CDbl(e.LabelText) <> Math.Floor(CDbl(e.LabelText)) Then
            e.LabelText = ""
        ElseIf CType(sender, Axis) Is Me.TChart.Axes.Bottom AndAlso _
                (CInt(e.LabelText) >= 0 And CInt(e.LabelText) <= moDataSet.Tables(0).Rows.Count - 1) Then
            ' With five rows, a tick labelled 3 shows the label column of row 3, while a tick
            ' labelled 2.5 was blanked by the first branch.
            e.LabelText = CStr(IIf(moDataSet.Tables(0).Rows(CInt(e.LabelText)).Item(msLabelColumnName) Is System.DBNull.Value, _
                "", _
                moDataSet.Tables(0).Rows(CInt(e.LabelText)).Item(msLabelColumnName)))
        End If
    End Sub
#End Region

End Class
End Namespace
