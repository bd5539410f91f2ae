''' <summary>
''' Translates display names for fitness assessors, niching methods, mutators, crossers and log
''' levels into the identifiers or byte levels handed to the optimizer configuration. The module
''' constructor builds each dictionary once and exposes its key collection as the list of names a
''' caller may offer. Lookups elsewhere use the dictionary indexer, so a name that is not a key
''' throws KeyNotFoundException instead of falling back to a default.
''' </summary>
Public Module OptionNames

    Private _FitnessAssessors As IReadOnlyCollection(Of String)
    Public ReadOnly Property FitnessAssessors As IReadOnlyCollection(Of String)
        Get
            Return _FitnessAssessors
        End Get
    End Property

    Private _Nichers As IReadOnlyCollection(Of String)
    Public ReadOnly Property Nichers As IReadOnlyCollection(Of String)
        Get
            Return _Nichers
        End Get
    End Property

    Private _Mutators As IReadOnlyCollection(Of String)
    Public ReadOnly Property Mutators As IReadOnlyCollection(Of String)
        Get
            Return _Mutators
        End Get
    End Property

    Private _Crossers As IReadOnlyCollection(Of String)
    Public ReadOnly Property Crossers As IReadOnlyCollection(Of String)
        Get
            Return _Crossers
        End Get
    End Property

    Public ReadOnly LogLevels As IReadOnlyCollection(Of String)


    Friend ReadOnly FitnessAssessorMap As IReadOnlyDictionary(Of String, String)
    Friend ReadOnly NichingMethodMap As IReadOnlyDictionary(Of String, String)
    Friend ReadOnly MutatorMap As IReadOnlyDictionary(Of String, String)
    Friend ReadOnly CrosserMap As IReadOnlyDictionary(Of String, String)
    Friend ReadOnly LogLevelMap As IReadOnlyDictionary(Of String, Byte)

    Sub New()
        ' "Domination Count" is the assessor chosen when the caller leaves the name empty, so it
        ' must remain a key or that default lookup throws.
        FitnessAssessorMap = New Dictionary(Of String, String) From
            {
                {"Layer Rank", "layer_rank"},
                {"Domination Count", "domination_count"}
            }
        _FitnessAssessors = FitnessAssessorMap.Keys
        ' "None" likewise serves as the fallback niching name when none is given.
        NichingMethodMap = New Dictionary(Of String, String) From
           {
               {"Orthogonal Distance", "distance"},
               {"Radial Distance", "radial"},
               {"Max Designs", "max_designs"},
               {"None", "null_niching"}
           }
        _Nichers = NichingMethodMap.Keys
        ' Other possibilities are uniform and random_bit
        MutatorMap = New Dictionary(Of String, String) From
           {
               {"Replace Uniform", "replace_uniform"},
               {"Random Bit", "bit_random"},
               {"Replace Local", "local_uniform"}
           }
        _Mutators = MutatorMap.Keys
        CrosserMap = New Dictionary(Of String, String) From
           {
               {"Multi-Point", "multi_point_real"},
               {"Random Shuffle", "shuffle_random"},
               {"None", "null_crossover"}
           }
        _Crossers = CrosserMap.Keys
        ' Unlike the other maps this one yields a byte, which is used both as the configuration's
        ' default logging level and to reset the global level.
        LogLevelMap = New Dictionary(Of String, Byte) From
            {
                {"Debug", 0},
                {"Verbose", 1},
                {"Normal", 2},
                {"Quiet", 3},
                {"Silent", 4},
                {"Fatal", 255}
           }
        ' Like the other name lists, this is the dictionary's key view, so keys match
        ' case-sensitively under the default string comparer.
        LogLevels = LogLevelMap.Keys
    End Sub
End Module
