Imports System.Timers
Imports System.IO

''' <summary>
''' Writes one row per poll to a gap statistics file while the monitored reporter is in a run. The
''' file opens on Preparing, rows are written while a run is active, and the file closes on series
''' completion or post-processing.
''' </summary>
Public Class GapStatsMonitor
    Dim _latestGap As Double
    Dim _latestSolverGap As Double
    Dim _gapStatsFile As StreamWriter
    Private ReadOnly _gapFileLock As New Object()
    Dim mPhaseStartTime As Date = Nothing

#Region "Properties"
    ''' <summary>
    ''' The timer which will periodically fire
    ''' </summary>
    Private WithEvents _timer As Timers.Timer

    ''' <summary>
    ''' The object which will be reporting progress
    ''' </summary>
    Private WithEvents _reporter As IOptimizationStatusReporter

    ''' <summary>
    ''' The polling interval in seconds
    ''' </summary>
    Public Property GapPollingInterval As Integer

    ''' <summary>
    ''' The folder into which the gap stats file will be written
    ''' </summary>
    Public Property GapStatsFolder As String

    ''' <summary>
    ''' The file name to use in writing the gap stats file
    ''' </summary>
    Private Property GapStatsFilePrefix As String

    ''' <summary>
    ''' The file name's "title" part which will be combined with 
    ''' a timestamp
    ''' </summary>
    Public Property GapStatsFileTitle As String

    ''' <summary>
    ''' The fully qualified path to the gap stats file
    ''' </summary>
    Dim _gapStatsFilepath As String

    ''' <summary>
    ''' Without an explicit path, each Get builds a new name from the current time, so two reads a
    ''' second apart can return different paths.
    ''' </summary>
    Public Property GapStatsFilePath As String
        Get
            ' if we haven't directly set the full path to a file
            If String.IsNullOrEmpty(_gapStatsFilepath) Then
                ' and if we haven't provided enough information to come up with a filename:
                If (String.IsNullOrEmpty(GapStatsFilePrefix) And
                    String.IsNullOrEmpty(GapStatsFileTitle)) Then
                    ' Nothing only when both prefix and title are empty. One of them alone is
                    ' enough to build a name.
                    Return Nothing
                End If

                ' make a filename
                Dim timestamp = Date.Now.ToString("MM-dd_HH-mm-ss")
                Dim filename = GapStatsFilePrefix +
                        "_" + timestamp + "_" + GapStatsFileTitle
                ' combine the filename with our folder
                filename = IO.Path.Combine(GapStatsFolder, filename)

                ' and return the full path to the file
                Return IO.Path.GetFullPath(filename)
            Else
                Return _gapStatsFilepath
            End If
        End Get
        Set(value As String)
            _gapStatsFilepath = value
        End Set
    End Property
#End Region ' Properties


    ''' <summary>
    ''' Request that this log monitor monitor the given reporter
    ''' </summary>
    ''' <param name="reporter">The reporter to monitor, or Nothing to stop monitoring</param>
    Public Sub Monitor(reporter As IOptimizationStatusReporter)
        _reporter = reporter
    End Sub

    ''' <summary>
    ''' Start by opening our gap file
    ''' </summary>
    Private Sub OpenGapFile()
        ' A non-positive interval or no resolvable path disables the file entirely. The timer is
        ' then never enabled.
        If (GapPollingInterval > 0 AndAlso
            Not String.IsNullOrEmpty(GapStatsFilePath)) Then
            Try
                ' Stores the generated path so the create call and later reads see one fixed name
                ' instead of a fresh timestamp.
                GapStatsFilePath = GapStatsFilePath
                _gapStatsFile = IO.File.CreateText(GapStatsFilePath)
                ResetGaps()
            Catch ex As Exception
                Console.WriteLine("Error opening gap file.  " +
                        "Optimization will run, but gap statistics will not be captured." +
                        vbCrLf + "Additional Information: " + ex.Message)
                ' Zeroing the interval keeps ResumeTimer from enabling the timer, so the run
                ' continues without stats.
                GapPollingInterval = 0
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Set a timer to periodically collect an entry to 
    ''' our gap file
    ''' </summary>
    Private Sub PrepareTimer()
        _timer = New Timers.Timer()
        With _timer
            .Enabled = False
            .AutoReset = True

            If GapPollingInterval > 0 Then
                ' Seconds to milliseconds, e.g. 30 becomes 30000. With a zero interval the timer
                ' keeps its default but stays disabled.
                .Interval = GapPollingInterval * 1000
            End If
        End With

    End Sub

    Private Sub PauseTimer()
        _timer.Enabled = False
    End Sub

    Private Sub ResumeTimer()
        If GapPollingInterval > 0 Then
            _timer.Enabled = True
        End If
    End Sub

    Private Sub TerminateTimer()
        _timer.Enabled = False
        _timer = Nothing
    End Sub

    Private Sub ResetGaps()
        _latestGap = 1.0
        _latestSolverGap = 1.0
    End Sub

    Private Sub WriteToGapStatsFile()
        ' Rows are written only after the file is open and RunStarting has set the start time.
        SyncLock _gapFileLock
            If _gapStatsFile IsNot Nothing AndAlso
                mPhaseStartTime <> Nothing Then

                Dim secondsSinceStart As Long
                ' Integer division truncates, e.g. 2.9 s elapsed is logged as 2.
                secondsSinceStart = (Date.Now - mPhaseStartTime).Ticks \ TimeSpan.TicksPerSecond

                Dim vMem = Process.GetCurrentProcess().VirtualMemorySize64
                Dim ws = Process.GetCurrentProcess().WorkingSet64

                With _gapStatsFile
                    ' Columns are elapsed seconds, the reported gap and the solver gap to seven
                    ' decimals, then the two scaled memory figures.
                    .WriteLine("{0:d}, {1:f7}, {2:f7}, {3}, {4}",
                           secondsSinceStart,
                           _latestGap,
                           _latestSolverGap,
                           vMem * 9.31322574615478515625E-10,
                           ws * 9.31322574615478515625E-10)
                End With
            End If
        End SyncLock
    End Sub

    Private Sub CloseGapStatFile()
        SyncLock _gapFileLock
            If _gapStatsFile IsNot Nothing Then
                _gapStatsFile.Close()
                _gapStatsFile = Nothing
            End If
        End SyncLock
    End Sub

    Private Sub OnOptimizerUpdate(sender As IOptimizationStatusReporter,
                                  e As IOptimizationStatusReporter.ProgressUpdateEventArgs) _
                             Handles _reporter.ProgressUpdate
        With e
            Select Case .ReportType
                Case OptimizationStatus.Preparing
                    OpenGapFile()
                    PrepareTimer()

                Case OptimizationStatus.UpdatingReportingGap
                    ' Only the magnitude is kept, so a reported -0.05 is logged as 0.05000000.
                    _latestGap = Math.Abs(.Value)

                Case OptimizationStatus.UpdatingSolverGap
                    _latestSolverGap = Math.Abs(.Value)

                Case OptimizationStatus.RunStarting
                    mPhaseStartTime = Date.Now
                    ' Gaps restart at 1.0 so rows before the first update don't carry the previous
                    ' run's values.
                    ResetGaps()
                    ResumeTimer()

                Case OptimizationStatus.RunComplete
                    PauseTimer()
                    ' A final row after pausing captures the gaps at completion, which can fall
                    ' between timer ticks.
                    WriteToGapStatsFile()

                Case OptimizationStatus.OptimizationSeriesComplete,
                        OptimizationStatus.PostProcessing
                    ' The timer stops before the last row and the close, so no tick writes to a
                    ' closed file. Monitor(Nothing) then detaches the reporter handler.
                    TerminateTimer()
                    WriteToGapStatsFile()
                    CloseGapStatFile()
                    Monitor(Nothing)
            End Select

        End With

    End Sub

    Private Sub OnTimerEvent(sender As Object,
                             e As ElapsedEventArgs) Handles _timer.Elapsed

        WriteToGapStatsFile()
    End Sub
End Class ' GapStatsMonitor
