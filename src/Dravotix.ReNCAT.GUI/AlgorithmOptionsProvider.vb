Imports System.IO
Imports DBEngine
Imports Dravotix.ReNCAT.JEGA

''' <summary>
''' Serves optimizer options from the first active row of iAlgorithmOptions. Every property reads
''' that row on each access.
''' </summary>
Public Class AlgorithmOptionsProvider
    Implements IAlgorithmOptionsProvider

    ''' <summary>
    ''' Chosen once in the constructor and never selected again, so every property reads this same
    ''' row even if a different row later becomes the first active one.
    ''' </summary>
    Private _row As DBEngine.DBRow
    Private _dataSet As DBEngine.DBDataSet

    ''' <summary>
    ''' Needs a table named iAlgorithmOptions. When several rows are active, the first in ActiveRows
    ''' order wins and the rest are ignored.
    ''' </summary>
    Public Sub New(ByVal dataSet As DBDataSet)
        ' LINQ First throws when the table has no active row.
        _row = DbUtilities.ActiveRows(dataSet.Tables("iAlgorithmOptions")).First
        _dataSet = dataSet
    End Sub


    Public ReadOnly Property PopulationSize As Integer Implements IAlgorithmOptionsProvider.PopulationSize
        Get
            ' Each getter converts with CType on every read, so a stored value that cannot become
            ' the property's type throws when it is read, not at construction. A Nothing value
            ' becomes 0 here.
            Return CType(_row("PopulationSize"), Integer)
        End Get
    End Property

    Public ReadOnly Property FitnessAssessorName As String Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.FitnessAssessorName
        Get
            ' Column names do not always match property names. For example, this reads
            ' FitnessAssessor and ConcurrentEvaluationCount reads EvaluationConcurrency, so the
            ' string literal is the only link to the table.
            Return CType(_row("FitnessAssessor"), String)
        End Get
    End Property

    Public ReadOnly Property ConcurrentEvaluationCount As Integer Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.ConcurrentEvaluationCount
        Get
            Return CType(_row("EvaluationConcurrency"), Integer)
        End Get
    End Property

    Public ReadOnly Property DominationCutoff As Integer Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.DominationCutoff
        Get
            Return CType(_row("DominationCutoff"), Integer)
        End Get
    End Property

    Public ReadOnly Property ShrinkageRate As Double Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.ShrinkageRate
        Get
            ' Double getters apply no range check, so whatever number the column holds reaches the
            ' caller unchanged.
            Return CType(_row("ShrinkageRate"), Double)
        End Get
    End Property

    Public ReadOnly Property MaxGenerationCount As ULong Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.MaxGenerationCount
        Get
            ' The value is read as Integer and widened; a negative value fails the conversion to
            ' ULong with OverflowException.
            Return CType(_row("MaxGenerations"), Integer)
        End Get
    End Property

    ''' <summary>
    ''' Passes through Integer like MaxGenerationCount, so despite the ULong type the usable range
    ''' is 0 to Integer.MaxValue. A stored 3000000000 already fails the conversion to Integer.
    ''' </summary>
    Public ReadOnly Property MaxEvaluations As ULong Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.MaxEvaluations
        Get
            Return CType(_row("MaxEvaluations"), Integer)
        End Get
    End Property

    Public ReadOnly Property MaxTimeInSeconds As Integer Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.MaxTimeInSeconds
        Get
            Return CType(_row("MaxTime"), Integer)
        End Get
    End Property

    Public ReadOnly Property MutatorName As String Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.MutatorName
        Get
            ' String getters return the stored text as is, and a Nothing value stays Nothing;
            ' among the string properties, only LoggingFileName supplies a default.
            Return CType(_row("MutationMethod"), String)
        End Get
    End Property

    Public ReadOnly Property MutationRate As Double Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.MutationRate
        Get
            Return CType(_row("MutationRate"), Double)
        End Get
    End Property

    Public ReadOnly Property NicherName As String Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.NicherName
        Get
            Return CType(_row("NichingMethod"), String)
        End Get
    End Property

    Public ReadOnly Property MaxNichedDesignCount As ULong Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.MaxNichedDesignCount
        Get
            ' This and MaxNichingCacheSize both read the MaxNicheCacheSize column.
            Return CType(_row("MaxNicheCacheSize"), Integer)
        End Get
    End Property

    Public ReadOnly Property NichingPercentage As Double Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.NichingPercentage
        Get
            Return CType(_row("NichingPercentage"), Double)
        End Get
    End Property

    Public ReadOnly Property CacheNichedDesigns As Boolean Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.CacheNichedDesigns
        Get
            ' CType to Boolean maps a stored number 0 to False and any other number to True.
            Return CType(_row("CacheNichedDesigns"), Boolean)
        End Get
    End Property

    ''' <summary>
    ''' MaxNichedDesignCount reads the same column, but a Nothing value gives it the 0 that
    ''' CType(Nothing, Integer) yields, while here it gives ULong.MaxValue. A stored 500 gives 500
    ''' from both.
    ''' </summary>
    Public ReadOnly Property MaxNichingCacheSize() As ULong Implements IAlgorithmOptionsProvider.MaxNichingCacheSize
        Get
            Dim lvReturn As Object = _row("MaxNicheCacheSize")
            ' When the row yields Nothing, the size falls back to ULong.MaxValue.
            If lvReturn Is Nothing Then
                Return ULong.MaxValue
            Else
                Return CType(lvReturn, Integer)
            End If
        End Get
    End Property

    Public ReadOnly Property CrosserName As String Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.CrosserName
        Get
            Return CType(_row("CrosserName"), String)
        End Get
    End Property

    Public ReadOnly Property CrossoverRate As Double Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.CrossoverRate
        Get
            Return CType(_row("CrossoverRate"), Double)
        End Get
    End Property

    Public ReadOnly Property CrossoverPointCount As UInteger Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.CrossoverPointCount
        Get
            ' Read as Integer and widened to UInteger, so the stored value must not be negative.
            Return CType(_row("CrossoverPoints"), Integer)
        End Get
    End Property

    Public ReadOnly Property RandomSeed As Integer Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.RandomSeed
        Get
            Return CType(_row("RandomSeed"), Integer)
        End Get
    End Property

    Public ReadOnly Property LoggingFileName As String Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.LoggingFileName
        Get
            ' If() substitutes the default path only when the column value is Nothing.
            Return If(CType(_row("LogFileName"), String), GetDefaultLoggingFile())
        End Get
    End Property

    ''' <summary>
    ''' Called only when LogFileName is Nothing, and evaluated again on each such read, so it
    ''' follows the Documents folder of the user running the process.
    ''' </summary>
    Private Function GetDefaultLoggingFile() As String
        ' ReNCAT.log in the user's Documents folder.
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "ReNCAT.log")
    End Function

    Public ReadOnly Property LogLevel As String Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.LogLevel
        Get
            Return CType(_row("LogLevel"), String)
        End Get
    End Property

    Public ReadOnly Property PrintEachGeneration As Boolean Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.PrintEachGeneration
        Get
            ' Reads PrintEachPop, and PrintFinalPopulation below reads PrintFinalPop, so both
            ' flags depend on those abbreviated column names.
            Return CType(_row("PrintEachPop"), Boolean)
        End Get
    End Property

    Public ReadOnly Property PrintFinalPopulation As Boolean Implements Dravotix.ReNCAT.JEGA.IAlgorithmOptionsProvider.PrintFinalPopulation
        Get
            Return CType(_row("PrintFinalPop"), Boolean)
        End Get
    End Property
    Public ReadOnly Property TrackedPercentChange As Double Implements IAlgorithmOptionsProvider.TrackedPercentChange
        Get
            Return CType(_row("TrackedPercentChange"), Double)
        End Get
    End Property
    Public ReadOnly Property TrackedGenerations As ULong Implements IAlgorithmOptionsProvider.TrackedGenerations
        Get
            ' TrackedGenerations takes the same path from Integer to ULong, so its range is 0 to
            ' Integer.MaxValue.
            Return CType(_row("TrackedGenerations"), Integer)
        End Get
    End Property
End Class
