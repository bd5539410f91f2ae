' Collects issues raised by one or more ModelValidator instances, keeping them both in arrival
' order and grouped by severity. Attach subscribes to ValidationIssueDetected and Detach
' unsubscribes. Nothing here clears the lists, so issues accumulate across validations.
Namespace Validation
    Public Class ValidationLogger(Of ModelT)
        Private _allIssues As New List(Of ValidationIssue)
        Private _issuesByType As New Dictionary(Of ValidationIssue.SeverityLevel, List(Of ValidationIssue))

        Public Sub Attach(ByVal validator As ModelValidator(Of ModelT))
            AddHandler validator.ValidationIssueDetected, AddressOf OnValidationIssueDetected
        End Sub

        Public Sub Detach(ByVal validator As ModelValidator(Of ModelT))
            RemoveHandler validator.ValidationIssueDetected, AddressOf OnValidationIssueDetected
        End Sub

        ''' <summary>
        ''' Returns the internal list itself, so it grows as later issues arrive.
        ''' </summary>
        Public ReadOnly Property AllIssues As IReadOnlyList(Of ValidationIssue)
            Get
                Return _allIssues
            End Get
        End Property

        ''' <summary>
        ''' Returns the live list for that severity, or a new empty array when no issue of that
        ''' severity has arrived yet.
        ''' </summary>
        Default Public ReadOnly Property IssuesBySeverity(ByVal severity As ValidationIssue.SeverityLevel) As IReadOnlyList(Of ValidationIssue)
            Get
                If _issuesByType.ContainsKey(severity) Then
                    Return _issuesByType(severity)
                Else
                    Return New ValidationIssue() {}
                End If
            End Get
        End Property

        Private Sub OnValidationIssueDetected(ByVal sender As ModelValidator(Of ModelT), ByVal m As ModelT, ByVal issue As ValidationIssue)
            _allIssues.Add(issue)
            ' A severity's list is created when its first issue arrives.
            If Not _issuesByType.ContainsKey(issue.Severity) Then
                _issuesByType.Add(issue.Severity, New List(Of ValidationIssue))
            End If
            _issuesByType.Item(issue.Severity).Add(issue)
        End Sub

    End Class
End Namespace
