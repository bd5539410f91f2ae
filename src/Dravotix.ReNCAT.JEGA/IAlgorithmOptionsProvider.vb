''' <summary>
''' Read-only settings for a genetic-algorithm run: population size and fitness assessor, concurrent
''' evaluation count, domination cutoff and shrinkage rate, stopping limits on generations,
''' evaluations and seconds, names and rates for the mutation, niching and crossover operators,
''' niching cache limits, random seed, logging and printing switches, and a tracked percent change
''' over a number of generations.
''' </summary>
Public Interface IAlgorithmOptionsProvider

    ReadOnly Property PopulationSize As Integer
    ReadOnly Property FitnessAssessorName As String

    ReadOnly Property ConcurrentEvaluationCount As Integer
    ReadOnly Property DominationCutoff As Integer
    ReadOnly Property ShrinkageRate As Double

    ReadOnly Property MaxGenerationCount As ULong
    ReadOnly Property MaxEvaluations As ULong
    ReadOnly Property MaxTimeInSeconds As Integer

    ReadOnly Property MutatorName As String
    ReadOnly Property MutationRate As Double

    ReadOnly Property NicherName As String
    ReadOnly Property MaxNichedDesignCount As ULong
    ReadOnly Property NichingPercentage As Double

    ReadOnly Property CacheNichedDesigns As Boolean
    ReadOnly Property MaxNichingCacheSize As ULong

    ReadOnly Property CrosserName As String
    ReadOnly Property CrossoverRate As Double
    ReadOnly Property CrossoverPointCount As UInteger

    ReadOnly Property RandomSeed As Integer

    ReadOnly Property LoggingFileName As String
    ReadOnly Property LogLevel As String

    ReadOnly Property PrintEachGeneration As Boolean
    ReadOnly Property PrintFinalPopulation As Boolean

    ReadOnly Property TrackedPercentChange As Double
    ReadOnly Property TrackedGenerations As ULong

End Interface
