' Runs one optimization through the JEGA engine for a DBDataSet and stores the outcome in a
' ResultsSet. RunOptimizationAsync captures the caller's SynchronizationContext, marks the run as
' Running, builds or reuses a model, then creates a fresh engine with its event handlers installed
' and awaits its solution provider. The engine's events are re-raised as this class's events. They
' are posted to the captured context when they arrive on another thread. The completion handler
' unhooks the engine, returns RunState to NotRunning and drops the engine, so EvaluationCount
' reads 0 between runs.
Imports System.ComponentModel
Imports System.Threading
Imports Dravotix.ReNCAT.JEGA

Public Class OptimizationManager

#Region " Constants and Shared Fields "

    Private Const LOG_FNAME_DATE_FMT As String = "dd-MM-yyyy-HH-mm-ss-ff"
    Private Shared ReadOnly APP_DATA_PATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp,
                                                                             My.Application.Info.Title & " " &
                                                                             My.Application.Info.Version.ToString)
    Private Shared ReadOnly CERRTXT As System.IO.StreamWriter
    Private Shared ReadOnly COUTTXT As System.IO.StreamWriter

    Private Shared _fitnessAssessors As Dictionary(Of String, String)
    Private Shared _nichingMethods As Dictionary(Of String, String)
    Private Shared _logLevelMap As Dictionary(Of String, Byte)

#End Region ' Constants and Shared Fields

#Region " Vars "

    Private _startTime As Date
    Private _runState As eRunState
    ''' <summary>
    ''' Captured at the start of each async run. The four engine handlers compare it with the
    ''' current context to choose between posting and raising inline.
    ''' </summary>
    Private _mainSyncContext As SynchronizationContext
    Private _jega As Jega.OptimizationManager

#End Region ' Vars

#Region " Events "

    Public Event OptimizationStarted(sender As OptimizationManager)
    Public Event ModelConstructed(sender As OptimizationManager,
                                  model As Model.Model)
    Public Event OptimizationComplete(sender As OptimizationManager,
                                      success As Boolean)
    Public Event PostProcessingStarted(sender As OptimizationManager)

#End Region ' Events

#Region " Props "

    Public Enum eRunState As Byte

        NotRunning = 0
        Running = 1
        Paused = 2

    End Enum

    Public Property RunState As eRunState
        Get
            Return _runState
        End Get
        Private Set(value As eRunState)
            ' Writes only on change and mirrors each state into ApplicationState, mapping
            ' NotRunning to Editing. Setting the same value again touches nothing.
            If Not _runState.Equals(value) Then
                _runState = value
                Select Case _runState
                    Case eRunState.Running
                        ApplicationState.RunState = ApplicationState.eRunState.Running
                    Case eRunState.Paused
                        ApplicationState.RunState = ApplicationState.eRunState.Paused
                    Case eRunState.NotRunning
                        ApplicationState.RunState = ApplicationState.eRunState.Editing
                End Select
            End If
        End Set
    End Property

    Public ReadOnly Property StartTime As Date
        Get
            Return _startTime
        End Get
    End Property

    Public ReadOnly Property EvaluationCount As Integer
        Get
            ' 0 outside a run: _jega is Nothing before the first run and is cleared when
            ' optimization completes.
            Return If(_jega?.EvaluationCount, 0)
        End Get
    End Property

    Public Structure StatusReport

        Public GenerationCount As Integer
        Public EvaluationCount As Integer
        Public PopulationSize As Integer
        Public Density As Double
        Public Depth As Double
        Public Expanse As Double
        Public ParetoMetric As Double
        Public PercentChange As Double

        ''' <summary>
        ''' Copies each field of the engine's report one for one, so progress subscribers receive
        ''' this class's type rather than the engine's.
        ''' </summary>
        Public Sub New(innerReport As Jega.OptimizationManager.StatusReport)
            GenerationCount = innerReport.GenerationCount
            EvaluationCount = innerReport.EvaluationCount
            PopulationSize = innerReport.PopulationSize
            Density = innerReport.Density
            Depth = innerReport.Depth
            Expanse = innerReport.Expanse
            ParetoMetric = innerReport.ParetoMetric
            PercentChange = innerReport.PercentChange
        End Sub

    End Structure

#End Region ' Props

#Region " Methods "

    ''' <summary>
    ''' Blocks until the run finishes. The async path is started by Task.Run, so it captures a
    ''' thread-pool context, which is normally none. Engine events are therefore raised directly on
    ''' whichever thread delivers them.
    ''' </summary>
    Public Function RunOptimization(dataSet As DBEngine.DBDataSet,
                                    results As Results.ResultsSet) As Boolean
        Dim t = Task.Run(Function() RunOptimizationAsync(dataSet, results, Nothing, Nothing))
        t.Wait()
        Return t.Result
    End Function

    Private Function RunJegaOptimizationAsync(model As Model.Model,
                                              dataSet As DBEngine.DBDataSet,
                                              progress As IProgress(Of StatusReport),
                                              cancel As CancellationToken) As Task(Of Results.ISolutionProvider)
        ' Each run gets a new engine, which HandleOnOptimizationComplete unhooks and releases.
        _jega = New Jega.OptimizationManager()
        InstallJegaEventHandlers(_jega)

        ' Progress(Of T) captures the context current here and invokes the lambda there. Each
        ' engine report is converted to StatusReport and forwarded to the caller's progress, or
        ' dropped when progress is Nothing.
        Dim jegaProgress As New Progress(Of Jega.OptimizationManager.StatusReport)(Sub(innerReport) progress?.Report(New StatusReport(innerReport)))
        Dim modelWrapper As IModelProvider = DBDataSetModelBuilder.WrapModelForJega(model)

        Return _jega.RunOptimizationAsync(modelWrapper, New AlgorithmOptionsProvider(dataSet), jegaProgress, cancel)
    End Function

    ''' <summary>
    ''' Each handler added here has a matching RemoveHandler in UninstallJegaEventHandlers, and the
    ''' two lists must stay in step.
    ''' </summary>
    Private Sub InstallJegaEventHandlers(jega As Jega.OptimizationManager)
        AddHandler jega.OptimizationStarted, AddressOf HandleOnOptimizationStarted
        AddHandler jega.ModelConstructed, AddressOf HandleOnModelConstructed
        AddHandler jega.PostProcessingStarted, AddressOf HandleOnPostProcessingStarted
        AddHandler jega.OptimizationComplete, AddressOf HandleOnOptimizationComplete
    End Sub

    Private Sub UninstallJegaEventHandlers(jega As Jega.OptimizationManager)
        RemoveHandler jega.OptimizationStarted, AddressOf HandleOnOptimizationStarted
        RemoveHandler jega.ModelConstructed, AddressOf HandleOnModelConstructed
        RemoveHandler jega.PostProcessingStarted, AddressOf HandleOnPostProcessingStarted
        RemoveHandler jega.OptimizationComplete, AddressOf HandleOnOptimizationComplete
    End Sub

#Region " JEGA Event Handling "

    Private Sub HandleOnOptimizationStarted(sender As Jega.OptimizationManager)
        ' Compared by reference. On the captured context's own thread the event fires
        ' synchronously; elsewhere it is queued to that context and runs later.
        If _mainSyncContext IsNot SynchronizationContext.Current Then
            _mainSyncContext.Post(Sub() RaiseEvent OptimizationStarted(Me), Nothing)
        Else
            RaiseEvent OptimizationStarted(Me)
        End If
    End Sub

    Private Sub HandleOnModelConstructed(sender As Jega.OptimizationManager,
                                         model As Model.Model)
        If _mainSyncContext IsNot SynchronizationContext.Current Then
            _mainSyncContext.Post(Sub() RaiseEvent ModelConstructed(Me, model), Nothing)
        Else
            RaiseEvent ModelConstructed(Me, model)
        End If
    End Sub

    Private Sub HandleOnPostProcessingStarted(sender As Jega.OptimizationManager)
        If _mainSyncContext IsNot SynchronizationContext.Current Then
            _mainSyncContext.Post(Sub() RaiseEvent PostProcessingStarted(Me), Nothing)
        Else
            RaiseEvent PostProcessingStarted(Me)
        End If
    End Sub

    Private Sub HandleOnOptimizationComplete(sender As Jega.OptimizationManager,
                                             sucess As Boolean)

        ' Unhooks from the finishing engine first, so no later event from that engine reaches this
        ' manager.
        UninstallJegaEventHandlers(sender)
        ' Set on the engine's thread before subscribers hear of completion, so they already see
        ' NotRunning and ApplicationState in Editing.
        RunState = eRunState.NotRunning
        If _mainSyncContext IsNot SynchronizationContext.Current Then
            _mainSyncContext.Post(Sub() RaiseEvent OptimizationComplete(Me, sucess), Nothing)
        Else
            RaiseEvent OptimizationComplete(Me, sucess)
        End If
        ' When the event was posted, subscribers run after this line, so they find _jega cleared
        ' and EvaluationCount at 0.
        _jega = Nothing

    End Sub

#End Region ' JEGA Event Handling

    Public Async Function RunOptimizationAsync(dataSet As DBEngine.DBDataSet,
                                               results As Results.ResultsSet,
                                               Optional progress As IProgress(Of StatusReport) = Nothing,
                                               Optional cancel As CancellationToken = Nothing) As Task(Of Boolean)

        ' Captured before the first Await, while Current is still the caller's context.
        _mainSyncContext = SynchronizationContext.Current
        _startTime = Now
        ' Only HandleOnOptimizationComplete sets this back to NotRunning; nothing in this method
        ' does.
        RunState = eRunState.Running

        ' A warm start adds to the kept results, which hold the model their designs were built on.
        Dim model = results.Model
        If Not results.HasResults Then model = Await DBDataSetModelBuilder.BuildModelAsync(dataSet)
        Dim solutionProvider = Await RunJegaOptimizationAsync(model, dataSet, progress, cancel)

        ' A Nothing solutionProvider returns False and leaves results unchanged.
        If solutionProvider IsNot Nothing Then
            ' AddSolutions runs on a thread-pool thread. The awaiting caller resumes and gets True
            ' only after it returns.
            Await Task.Run(Sub() results.AddSolutions(solutionProvider, model))
            Return True
        End If

        Return False
    End Function

#End Region ' Methods

End Class
