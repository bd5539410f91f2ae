' Holds one immutable finding from a validation rule: its severity, a grouping text, the label of
' the item concerned and a message, all fixed at construction.
Namespace Validation
    Public Class ValidationIssue
        ''' <summary>
        ''' Only Error counts as a failure in ModelValidator.Validate.
        ''' </summary>
        Public Enum SeverityLevel
            [Error]
            Warning
            Information
        End Enum

        Public Sub New(ByVal severity As SeverityLevel,
                       ByVal grouping As String,
                       ByVal itemLabel As String,
                       ByVal message As String)
            Me.Severity = severity
            Me.Grouping = grouping
            Me.ItemLabel = itemLabel
            Me.Message = message
        End Sub

        Public ReadOnly Severity As SeverityLevel
        Public ReadOnly Grouping As String
        Public ReadOnly ItemLabel As String
        Public ReadOnly Message As String
    End Class
End Namespace
