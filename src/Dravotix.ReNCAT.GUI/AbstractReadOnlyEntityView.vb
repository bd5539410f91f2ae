''' <summary>
''' Base for entity views that can only be read: the constructor passes the columns to
''' AbstractEntityView and clears both capability flags, and every mutating override throws
''' InvalidOperationException.
''' </summary>
Public MustInherit Class AbstractReadOnlyEntityView
    Inherits AbstractEntityView

#Region "Constructors"
    Public Sub New(ByVal initialColumns As IEnumerable(Of IEntityView.Column))
        MyBase.New(initialColumns)
        Me.CanModifyEntities = False
        Me.CanAddRemoveEntities = False
    End Sub
#End Region

    Public Overrides Function AddNewEntity() As Object
        Throw New InvalidOperationException
    End Function

    ''' <summary>
    ''' Even opening a modification set throws, so a batch edit fails before any change is
    ''' attempted.
    ''' </summary>
    Public Overrides Sub BeginModificationSet()
        Throw New InvalidOperationException
    End Sub

    Public Overrides Sub DeleteEntity(rkey As Object)
        Throw New InvalidOperationException
    End Sub

    Public Overrides Sub EndModificationSet()
        Throw New InvalidOperationException
    End Sub

    Public Overrides Function SetCellValue(r As Object, c As Object, value As Object) As Boolean
        Throw New InvalidOperationException
    End Function
End Class
