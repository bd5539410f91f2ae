' Runs a list of rule delegates against one model and reports progress through events rather than
' a collected result. Validate raises ValidationStarted with the rule count. Then, for each rule
' in the order added, it raises ValidationIssueDetected for every issue yielded and
' ValidationStepComplete once that rule is done. Finally it raises ValidationCompleted. Listeners
' such as a logger attach to these events to gather the issues.
Namespace Validation
    Public Class ModelValidator(Of ModelT)
        ''' <summary>
        ''' A rule may yield any number of issues, including none.
        ''' </summary>
        Public Delegate Function Rule(ByVal model As ModelT) As IEnumerable(Of ValidationIssue)
        Public Event ValidationStarted(ByVal sender As ModelValidator(Of ModelT), ByVal model As ModelT, ByVal stepCount As Integer)
        Public Event ValidationStepComplete(ByVal sender As ModelValidator(Of ModelT), ByVal model As ModelT)
        Public Event ValidationIssueDetected(ByVal sender As ModelValidator(Of ModelT), ByVal model As ModelT, ByVal validationMessage As ValidationIssue)
        Public Event ValidationCompleted(ByVal sender As ModelValidator(Of ModelT), ByVal model As ModelT, ByVal hadErrors As Boolean)

        Private _businessRules As New List(Of Rule)

        Public Overridable ReadOnly Property ValidationStepCount As Integer
            Get
                Return _businessRules.Count
            End Get
        End Property

        Public Function Validate(ByVal model As ModelT) As Boolean
            'Validation begins
            RaiseEvent ValidationStarted(Me, model, _businessRules.Count)
            Dim errorCount As Integer = 0
            For Each businessRule As Rule In _businessRules
                'First apply the business rules as constructed
                For Each violation In businessRule(model)
                    'Add to the error count, moving forward in the ienumerable and raising
                    'events as we detect violations
                    If (violation.Severity = ValidationIssue.SeverityLevel.Error) Then errorCount += 1
                    ' Each issue is raised as the rule's sequence is enumerated, so a lazily built
                    ' sequence is reported item by item.
                    RaiseEvent ValidationIssueDetected(Me, model, violation)
                Next

                RaiseEvent ValidationStepComplete(Me, model)
            Next
            ' Only Error-severity issues fail validation. Warnings and information are reported
            ' but leave the result True, and so does an empty rule list.
            Dim hadErrors As Boolean = errorCount > 0
            RaiseEvent ValidationCompleted(Me, model, hadErrors)

            Return Not hadErrors
        End Function

        Public Sub AddRule(ByVal rule As Rule)
            _businessRules.Add(rule)
        End Sub

        Protected Sub OnValidationIssueDetected(ByVal model As ModelT, ByVal violation As ValidationIssue)
            RaiseEvent ValidationIssueDetected(Me, model, violation)
        End Sub

        Protected Sub OnValidationStepComplete(ByVal model As ModelT)
            RaiseEvent ValidationStepComplete(Me, model)
        End Sub
    End Class
End Namespace
