Imports Dravotix.MADS.ApplicationUtils.Validation

Public Class ValidationTests

    ''' <summary>
    ''' The issues differ only in severity, so the counts below depend on severity alone.
    ''' </summary>
    Private Shared Function Issue(severity As ValidationIssue.SeverityLevel) As ValidationIssue
        Return New ValidationIssue(severity, "Group", "Item", "Message")
    End Function

    <Fact>
    Public Sub Validate_FailsOnlyOnErrorsAndLogsBySeverity()
        Dim validator As New ModelValidator(Of String)
        Dim logger As New ValidationLogger(Of String)
        ' The logger is attached before either run, so it keeps the issues from both.
        logger.Attach(validator)
        Dim steps = 0
        ' The event fires once per rule per run: one rule in the first run and two in the second,
        ' so 3.
        AddHandler validator.ValidationStepComplete, Sub(s, m) steps += 1
        validator.AddRule(Function(m) {Issue(ValidationIssue.SeverityLevel.Warning), Issue(ValidationIssue.SeverityLevel.Information)})
        ' Warnings and information alone do not fail validation.
        Assert.True(validator.Validate("model"))

        validator.AddRule(Function(m) {Issue(ValidationIssue.SeverityLevel.Error)})
        Dim hadErrors As Boolean
        AddHandler validator.ValidationCompleted, Sub(s, m, errors) hadErrors = errors
        ' Rules build up, so the second run applies both rules and fails on the error.
        Assert.False(validator.Validate("model"))

        Assert.True(hadErrors)
        Assert.Equal(3, steps)
        Assert.Equal(1, logger.IssuesBySeverity(ValidationIssue.SeverityLevel.Error).Count)
        Assert.Equal(2, logger(ValidationIssue.SeverityLevel.Warning).Count)
        ' The first run logs 2 issues and the second logs 3, so 5 in all; the warning appears once
        ' per run.
        Assert.Equal(5, logger.AllIssues.Count)
    End Sub
End Class
