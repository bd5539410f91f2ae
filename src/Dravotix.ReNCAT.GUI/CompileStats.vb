''' <summary>
''' Build metadata constants: a repository revision label and a compile date.
''' </summary>
Public Class CompileStats
    Public Const RepositoryRevision As String = "Unversioned"
    Public Const CompileDate As Date = #3/6/2025#
End Class
