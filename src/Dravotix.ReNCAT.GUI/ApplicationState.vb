''' <summary>
''' State of the running program that the main window, the data model and the optimisation share:
''' whether a model is open and being edited or run, whether a file is open, the super-user mode and
''' where to ask whether results exist.
''' </summary>
Public Module ApplicationState

    Public Enum eRunState
        NoModel
        Editing
        Running
        Paused
    End Enum

    Public Enum eFileState
        NoFile
        NewFile
        OpenFile
    End Enum

    Public Property RunState As eRunState = eRunState.NoModel

    Public Property FileState As eFileState = eFileState.NoFile

    Public Property IsInSuperUserMode As Boolean

    Public Property ResultsProvider As IResultsStateProvider

    Public ReadOnly Property ResultsExist As Boolean
        Get
            Return ResultsProvider IsNot Nothing AndAlso ResultsProvider.ResultsExist
        End Get
    End Property
End Module
