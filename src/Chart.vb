' A user control wrapping a TeeChart that plots the rows of a CustDataSet's first table as bars.
' LoadChart stores the data set and adds one bar series from MN or CN. It adds a second bar series
' from YValue2 or YValue3 when a YValue2 column exists, and a line at 100 for each row. The event
' handlers then read the same table by row index to replace axis labels and mark tips, and to
' supply the value ClickSeries passes on. Reset clears the series, tools and legend handler before
' another LoadChart.
Imports Library
Imports Steema.TeeChart.Styles
Imports Steema.TeeChart.Tools

Namespace CustomControls
Public Class Chart
    Inherits System.Windows.Forms.UserControl

    Public Event ClickSeries As EventHandler

    ''' <summary>
    ''' This must be set by LoadChart before any chart event fires, since every handler reads its
    ''' first table.
    ''' </summary>
    Public moDataSet As CustDataSet
    ''' <summary>
    ''' This holds the Parameter column of the last clicked bar's row, for ClickSeries listeners to
    ''' read.
    ''' </summary>
    Public msParameter As String
    Public msType As String
    Public miCountAxis As Integer
    Public miCountMarksTip As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub TChart_ClickSeries(ByVal sender As Object, _
                      ByVal s As Steema.TeeChart.Styles.Series, _
                      ByVal valueIndex As Integer, _
                      ByVal e As MouseEventArgs) Handles TChart.ClickSeries

        Try
            'The value used as a parameter.
            msParameter = moDataSet.Tables(0).Rows(valueIndex)("Parameter")

            ' The event carries the chart's sender and mouse arguments, so listeners read
            ' msParameter for the clicked row.
            RaiseEvent ClickSeries(sender, e)

        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try

    End Sub

    Private Sub TChart_GetAxisLabel(ByVal sender As Object, ByVal e As Steema.TeeChart.GetAxisLabelEventArgs) Handles TChart.GetAxisLabel

        ' Bottom-axis labels are the x values, which are row indices; each is swapped for that
        ' row's XLabel, a tick between two rows gets none, and values outside the row range keep
        ' their number.
        If (sender Is Me.TChart.Axes.Bottom) Then
            If CDbl(e.LabelText) <> Fix(CDbl(e.LabelText)) Then
                e.LabelText = ""
            ElseIf (CInt(e.LabelText) >= 0 And CInt(e.LabelText) <= moDataSet.Tables(0).Rows.Count - 1) Then
                'For change the format of label.
                e.LabelText = moDataSet.Tables(0).Rows(CInt(e.LabelText))("XLabel")
            End If
        End If

    End Sub

    ''' <summary>
    ''' This is attached only when a second series exists. Legend entries 0 and 1 are the two bar
    ''' series, and entry 2 is the line at 100.
    ''' </summary>
    Private Sub TChart_GetLegendText(ByVal sender As Object, ByVal e As Steema.TeeChart.GetLegendTextEventArgs)

        If (e.Index = 0) Then
            e.Text = "已排產"
        ElseIf (e.Index = 1) Then
            e.Text = "已排程"
        ElseIf (e.Index = 2) Then
            e.Text = "100%飽和度"
        End If

    End Sub

    ''' <summary>
    ''' With the XValue style, e.Text arrives as the point's x value, which is its row index. The
    ''' tip shows that row's MarksTip column when the table has one, and otherwise its XLabel.
    ''' </summary>
    Private Sub MarksTip_GetText(ByVal sender As Steema.TeeChart.Tools.MarksTip, ByVal e As Steema.TeeChart.Tools.MarksTipGetTextEventArgs)

        If Not IsNothing(moDataSet.Tables(0).Columns("MarksTip")) Then
            If (CInt(e.Text) >= 0 And CInt(e.Text) <= moDataSet.Tables(0).Rows.Count - 1) Then
                'For change the format of label.
                e.Text = moDataSet.Tables(0).Rows(CInt(e.Text))("MarksTip")
            End If
        Else
            If (CInt(e.Text) >= 0 And CInt(e.Text) <= moDataSet.Tables(0).Rows.Count - 1) Then
                'For change the format of label.
                e.Text = moDataSet.Tables(0).Rows(CInt(e.Text))("XLabel")
            End If
        End If

    End Sub

    ''' <summary>
    ''' This works like MarksTip_GetText for the second bar series, but reads the MarksTip2 column
    ''' instead.
    ''' </summary>
    Private Sub MarksTip2_GetText(ByVal sender As Steema.TeeChart.Tools.MarksTip, ByVal e As Steema.TeeChart.Tools.MarksTipGetTextEventArgs)

        If Not IsNothing(moDataSet.Tables(0).Columns("MarksTip2")) Then
            If (CInt(e.Text) >= 0 And CInt(e.Text) <= moDataSet.Tables(0).Rows.Count - 1) Then
                'For change the format of label.
                e.Text = moDataSet.Tables(0).Rows(CInt(e.Text))("MarksTip2")
            End If
        Else
            If (CInt(e.Text) >= 0 And CInt(e.Text) <= moDataSet.Tables(0).Rows.Count - 1) Then
                'For change the format of label.
                e.Text = moDataSet.Tables(0).Rows(CInt(e.Text))("XLabel")
            End If
        End If

    End Sub

    Public Sub LoadChart(ByVal aoDataSet As CustDataSet, ByVal asHeader As String, ByVal asBottomCaption As String, ByVal asType As String, ByVal aiNum As Integer)

        Dim oMarksTip As MarksTip

        moDataSet = aoDataSet
        msType = asType
        miCountAxis = 0
        miCountMarksTip = 0
        ' The first bar series uses x values 0 to n-1, which the label and tip handlers treat as
        ' row indices.
        Dim serie As New Steema.TeeChart.Styles.Bar(Me.TChart.Chart)

        '設定 MarksTip 來顯示 Label 內容
        oMarksTip = New MarksTip(Me.TChart.Chart)
        oMarksTip.Active = True
        ' The tip appears 500 ms after the mouse moves over a bar.
        oMarksTip.MouseDelay = 500
        oMarksTip.MouseAction = Steema.TeeChart.Tools.MarksTipMouseAction.Move
        oMarksTip.Style = Steema.TeeChart.Styles.MarksStyles.XValue
        oMarksTip.Series = serie
        AddHandler oMarksTip.GetText, AddressOf MarksTip_GetText

        Try
            Me.TChart.Header.Text = asHeader
            ' The legend stays hidden unless a second series is added below.
            Me.TChart.Legend.Visible = False
            Me.TChart.Axes.Bottom.Labels.Angle = 45

            If (asType = "Percent") Then
                Me.TChart.Axes.Left.Title.Caption = "飽和度 (%)"
            End If

            Me.TChart.Axes.Bottom.Title.Caption = asBottomCaption
            ' aiNum 1 selects MN and YValue2, and any other value selects CN and YValue3.
            If aiNum = 1 Then
                For i As Integer = 0 To moDataSet.Tables(0).Rows.Count - 1
                    serie.Add(i, moDataSet.Tables(0).Rows(i)("MN"), "")
                Next
            Else
                For i As Integer = 0 To moDataSet.Tables(0).Rows.Count - 1
                    serie.Add(i, moDataSet.Tables(0).Rows(i)("CN"), "")
                Next
            End If

            serie.Marks.Visible = True

            ' The second series is added only when a YValue2 column exists, even when aiNum
            ' selects YValue3.
            If Not IsNothing(moDataSet.Tables(0).Columns("YValue2")) Then
                Dim serie2 As New Steema.TeeChart.Styles.Bar(Me.TChart.Chart)
                If aiNum = 1 Then
                    For i As Integer = 0 To moDataSet.Tables(0).Rows.Count - 1
                        serie2.Add(i, moDataSet.Tables(0).Rows(i)("YValue2"), "")
                    Next
                Else
                    For i As Integer = 0 To moDataSet.Tables(0).Rows.Count - 1
                        serie2.Add(i, moDataSet.Tables(0).Rows(i)("YValue3"), "")
                    Next
                End If

                serie2.Marks.Visible = True

                'setting for MarksTip
                oMarksTip = New MarksTip(Me.TChart.Chart)
                oMarksTip.Active = True
                oMarksTip.MouseDelay = 500
                oMarksTip.MouseAction = Steema.TeeChart.Tools.MarksTipMouseAction.Move
                oMarksTip.Style = Steema.TeeChart.Styles.MarksStyles.XValue
                oMarksTip.Series = serie2
                AddHandler oMarksTip.GetText, AddressOf MarksTip2_GetText
                Me.TChart.Legend.Visible = True
                'Change the laft of legendtext
                AddHandler Me.TChart.GetLegendText, AddressOf TChart_GetLegendText
            End If

            ' A reference line at 100, with one point per row.
            Dim serie3 As New Steema.TeeChart.Styles.FastLine(Me.TChart.Chart)
            For i As Integer = 0 To moDataSet.Tables(0).Rows.Count - 1
                serie3.Add(100)
            Next

            serie3.Color = Color.Black
            ' Negative left-axis values are shown in parentheses, so -1234.5 appears as
            ' (1,234.50).
            Me.TChart.Axes.Left.Labels.ValueFormat = "#,##0.00;(#,##0.00)"

        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' This opens a print preview rather than printing directly.
    ''' </summary>
    Public Sub PrintGraph()
        Try
            'Print the Chart.
            Me.TChart.Printer.Preview()

        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Call this before reloading, because LoadChart adds series and tools without removing earlier
    ''' ones.
    ''' </summary>
    Public Sub Reset()
        Try
            'Remove the Chart.
            Me.TChart.Series.Clear()
            ' The marks tips and the legend handler LoadChart added go with their series.
            Me.TChart.Tools.Clear()
            ' Removing the handler keeps it from being attached twice when LoadChart runs again
            ' with a second series.
            RemoveHandler Me.TChart.GetLegendText, AddressOf TChart_GetLegendText
            Me.TChart.Header.Text = ""
        Catch ex As Exception
            ErrorHandler.ShowErrorBox(ex, False)
        End Try
    End Sub

End Class
End Namespace
