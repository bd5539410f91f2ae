' Presents the solutions of a results set as a read-only list with one text column, one row per
' solution, keyed by zero-based index.
Imports Dravotix.ReNCAT.Results
Public Class SolutionListView
    Inherits AbstractReadOnlyEntityView
    Private Const NameColumnKey As Integer = 1


    Public Shared Function CreateInitialColumnDefs() As IEnumerable(Of ColumnDefBase)
        Dim cols As New List(Of ColumnDefBase)
        Return {New ColumnDefBase With {.AllowEditing = False,
                                        .Caption = "Solution",
                                        .DataType = GetType(System.String),
                                        .Description = "Solution",
                                        .Key = NameColumnKey}}
    End Function

    ''' <summary>
    ''' Captured once in the constructor, so the rows do not follow later changes to AllDesigns.
    ''' </summary>
    Private _solutionCount As Integer

    Sub New(results As ResultsSet)
        MyBase.New(CreateInitialColumnDefs)
        _solutionCount = results.AllDesigns.Count
    End Sub

    Public Overrides ReadOnly Property RowKeys As IEnumerable(Of Object)
        Get
            Return Enumerable.Range(0, _solutionCount).Cast(Of Object)()
        End Get
    End Property

    ''' <summary>
    ''' Only the name column has values: row key 3 gives "Solution 3", and any other column yields
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object
        If rkey IsNot Nothing And CInt(ckey) = NameColumnKey Then
            Return String.Format("Solution {0}", CInt(rkey))
        Else
            Return Nothing
        End If
    End Function

End Class
