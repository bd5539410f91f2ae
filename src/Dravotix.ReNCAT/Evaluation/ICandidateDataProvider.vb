Imports Dravotix.ReNCAT.Evaluation.Burden

Namespace Evaluation
    ''' <summary>
    ''' A candidate design: the facilities it keeps in service, asked through the same query that
    ''' burden calculation uses.
    ''' </summary>
    Public Interface ICandidateDataProvider
        Inherits IFacilityServiceContext
    End Interface
End Namespace
