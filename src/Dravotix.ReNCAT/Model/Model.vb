Namespace Model
''' <summary>
''' Top-level class of the API for ReNCAT.
''' Constructing instance of this class provides the means by which all aspects of ReNCAT will be assembled including domain, critical services, assessment parameters, and solver results.
''' </summary>
Public Class Model

    ''' <summary>
    ''' Gets the model's area of interest
    ''' </summary>
    Public ReadOnly Property Domain As Domain

    ''' <summary>
    ''' Gets the facility category to service mapping
    ''' </summary>
    Public ReadOnly Property Services As BenefitMap

    ''' <summary>
    ''' Gets the assessment specification
    ''' </summary>
    Public ReadOnly Property AssessmentModel As AssessmentModel

    ''' <summary>
    ''' Services and Domain are assigned before AssessmentModel receives this instance, so both are
    ''' already non-null while it is constructed.
    ''' </summary>
    Friend Sub New()
        _Services = New BenefitMap()
        _Domain = New Domain()
        _AssessmentModel = New AssessmentModel(Me)
    End Sub
End Class
End Namespace
