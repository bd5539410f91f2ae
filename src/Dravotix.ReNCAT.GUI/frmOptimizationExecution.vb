' Shows the live progress of an optimization run passed in by the caller. It listens to the
' manager's start, post-processing and completion events, and to a Progress(Of StatusReport). Each
' report handled by ProgressChanged is written to the log, shown in the counters and plotted on a
' scrolling two-pane chart. Between reports, a timer refreshes the elapsed time and evaluation
' count while the run is active. The cancellation source is shared with the caller: the interrupt
' button only signals it, and closing is re-enabled by the completion event.
Imports System.Threading
Imports ChartFX
Imports ChartFX.WinForms
Imports Dravotix.ReNCAT.Burden

Public Class frmOptimizationExecution

    ''' <summary>
    ''' Number of points the real-time chart buffer holds per series; in scroll mode older points
    ''' drop off once 41 reports have been plotted.
    ''' </summary>
    Private Const MAX_STAT_COUNT As Integer = 41

    Private WithEvents _optimization As OptimizationManager
    Private _cancel As CancellationTokenSource
    ''' <summary>
    ''' Progress(Of T) raises ProgressChanged on the synchronization context captured when it was
    ''' constructed, so the handler below touches controls directly only when the caller created it
    ''' on the UI thread.
    ''' </summary>
    Private WithEvents _progress As Progress(Of OptimizationManager.StatusReport)

    Public Sub New(optimization As OptimizationManager, progress As Progress(Of OptimizationManager.StatusReport), cancel As CancellationTokenSource)
        InitializeComponent()
        _optimization = optimization
        _cancel = cancel
        _progress = progress
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Sets the label from whatever state the manager is in when the form loads; later changes
        ' come from the event handlers.
        StatusLabel.Text = StatusStrings.StringForStatus(_optimization.RunState)
        SetupRuntimeStatusChart()
    End Sub

    Private Sub clockTimer_Tick(sender As Object, e As EventArgs) Handles ClockTimer.Tick
        lblElapsedTime.Text = Util.FormatTimeSpan(Now - _optimization.StartTime)
        If _optimization IsNot Nothing Then
            Dim cur = _optimization.EvaluationCount
            ' Replaces the label only when the polled count exceeds the one shown, so a status
            ' report that already set a larger value is not overwritten with a smaller one.
            If cur > CInt(lblEvaluationCount.Text) Then lblEvaluationCount.Text = cur.ToString("N0")
        End If
    End Sub

    Private Sub OnOptimizationStarted(sender As OptimizationManager) Handles _optimization.OptimizationStarted
        StatusLabel.Text = StatusStrings.InProgress
        ClockTimer.Enabled = True
        lblSearchSpace.Text = ""
    End Sub

    Private Sub OnModelConstructed(sender As OptimizationManager, model As Dravotix.ReNCAT.Model.Model) Handles _optimization.ModelConstructed
    End Sub

    Private Sub OnOptimizationStatusReport(sender As Object, e As OptimizationManager.StatusReport) Handles _progress.ProgressChanged
        lblElapsedTime.Text = Util.FormatTimeSpan(Now - _optimization.StartTime)
        ' Writes one log line per generation with all eight statistics from the report.
        Dim statString As String = String.Format("Generation {0}: {1} Evaluations, {2} Population Size, Density={3}, Expanse={4}, Depth={5}, Percent Change={6}, Metric={7}", e.GenerationCount, e.EvaluationCount, e.PopulationSize, e.Density, e.Expanse, e.Depth, e.PercentChange, e.ParetoMetric)
        txbOptimizationLog.AppendText(statString & vbCrLf)
        lblGnerationCount.Text = e.GenerationCount.ToString("N0")
        lblEvaluationCount.Text = e.EvaluationCount.ToString("N0")
        UpdateRunStats(e)
    End Sub

    Private Sub OnPostProcessingStarted(sender As OptimizationManager) Handles _optimization.PostProcessingStarted
        btnInterrupt.Enabled = False
        StatusLabel.Text = "Post Processing Results..."
        txbOptimizationLog.AppendText("Post Processing Results..." & vbCrLf)
    End Sub

    Private Sub OnOptimizationFinished(sender As OptimizationManager, success As Boolean) Handles _optimization.OptimizationComplete
        ' Stopping the timer freezes the elapsed-time label at its last value.
        ClockTimer.Enabled = False
        btnInterrupt.Enabled = False
        Dim header As String = If(success, StatusStrings.Complete, StatusStrings.Failed)
        Dim message As String = If(success, "Optimization completed successfully.", "Optimization finished, but was not successful.")
        StatusLabel.Text = header
        txbOptimizationLog.AppendText(message)
        MessageBox.Show(message, "Optimization Results")
        ' The close button is enabled only here, so the form offers no close button until the
        ' manager reports completion.
        btnClose.Enabled = True
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnInterrupt_Click(sender As Object, e As EventArgs) Handles btnInterrupt.Click
        StatusLabel.Text = StatusStrings.AwaitingInterrupt
        btnInterrupt.Enabled = False
        ' Cancel only requests the stop; the status stays at the interrupting text until
        ' OptimizationComplete fires.
        _cancel.Cancel()
    End Sub

    Private Sub SetupRuntimeStatusChart()
        With MetricsChart
            ' Initialize some basic chart properties
            With .Data
                .Clear()
                ' Metric is the last enum member (value 4), so this creates five series, one for
                ' each eStatIndex value.
                .Series = eStatIndex.Metric + 1
            End With

            ' Initialize the chart's data series
            With .Series(eStatIndex.Depth)
                .Text = "Depth"
                .MarkerSize = 0
            End With
            With .Series(eStatIndex.Density)
                .Text = "Density"
                .MarkerSize = 0
            End With
            With .Series(eStatIndex.Expanse)
                .Text = "Expanse"
                .MarkerSize = 0
            End With
            With .Series(eStatIndex.Metric)
                .Text = "Metric"
                .MarkerSize = 0
                ' The Metric series is hidden but still receives data, and its values still widen
                ' pane 0's axis in UpdateRunStats.
                .Visible = False
            End With
            With .Series(eStatIndex.PercentChange)
                .Text = "Percent Change"
                .MarkerSize = 0
            End With

            ' Setup two panes on the chart
            .Panes.Add(New Pane())
            .Series(eStatIndex.Depth).Pane = .Panes(0)
            .Series(eStatIndex.Density).Pane = .Panes(0)
            .Series(eStatIndex.Expanse).Pane = .Panes(0)
            .Series(eStatIndex.Metric).Pane = .Panes(0)
            .Series(eStatIndex.PercentChange).Pane = .Panes(1)

            ' Set the Y-axis to have a default range and format.
            For Each pane In {0, 1}
                With .Panes(pane).AxisY
                    ' Both panes start at a 0 to 1 range shown as percentages; UpdateRunStats may
                    ' raise the maximum later.
                    .LabelsFormat.Format = AxisFormat.Percentage
                    .Min = 0
                    .Max = 1
                End With
            Next

            ' Setup how the RealTime chart will operate
            With .RealTime
                .BufferSize = MAX_STAT_COUNT
                .Mode = RealTimeMode.Scroll
            End With
        End With
    End Sub

    Private Sub UpdateRunStats(e As OptimizationManager.StatusReport)
        With Me.MetricsChart
            ' Opens a batch of one point appended to every series; point index 0 in the Data
            ' assignments below addresses that new point.
            .RealTime.BeginAddData(1, RealTimeAction.Append)
            .Data(eStatIndex.Density, 0) = e.Density
            .Data(eStatIndex.Depth, 0) = e.Depth
            .Data(eStatIndex.Expanse, 0) = e.Expanse
            .Data(eStatIndex.Metric, 0) = e.ParetoMetric
            .Data(eStatIndex.PercentChange, 0) = e.PercentChange
            .RealTime.EndAddData(True, False)
            ' Pane 0's axis must fit the largest of its four statistics, so each value is checked
            ' in turn.
            Dim yAxis As AxisY = .Panes(0).AxisY
            AdjustAxisToFitValue(yAxis, e.Density)
            AdjustAxisToFitValue(yAxis, e.Depth)
            AdjustAxisToFitValue(yAxis, e.Expanse)
            AdjustAxisToFitValue(yAxis, e.ParetoMetric)
            yAxis = .Panes(1).AxisY
            AdjustAxisToFitValue(yAxis, e.PercentChange)
        End With
    End Sub

    Private Sub AdjustAxisToFitValue(axis As Axis, value As Double)
        ' The maximum only grows and is capped at 5. For example, with Max 1 a value of 1.3 sets
        ' Max to 2, a value of 0.8 leaves it at 1, and 7.2 sets it to 5, which leaves that point
        ' above the axis.
        If value > axis.Max Then axis.Max = Math.Min(5, Math.Ceiling(value))
    End Sub

    Private Class StatusStrings

        Public Const NotRunning As String = "Optimization Is Not Running"
        Public Const InProgress As String = "Optimization In Progress..."
        Public Const Complete As String = "Optimization Complete"
        Public Const Failed As String = "Optimization Failed"
        Public Const Paused As String = "Optimization Paused"
        Public Const AwaitingInterrupt As String = "Interrupting Optimization..."

        Public Shared Function StringForStatus(runState As OptimizationManager.eRunState) As String
            Select Case runState
                Case OptimizationManager.eRunState.NotRunning : Return NotRunning
                Case OptimizationManager.eRunState.Running : Return InProgress
                Case OptimizationManager.eRunState.Paused : Return Paused
                ' Any other run state is shown as in progress.
                Case Else : Return InProgress
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Member order fixes the chart series indices 0 to 4 used by SetupRuntimeStatusChart and
    ''' UpdateRunStats.
    ''' </summary>
    Private Enum eStatIndex
        Density
        Expanse
        Depth
        PercentChange
        Metric
    End Enum

End Class
