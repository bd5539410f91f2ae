''' <summary>
''' A settable implementation of IEntityView.Column whose constructor gives it editable, visible
''' defaults, with no data map, drop-down list or group, and marks it as neither a sort-order nor a
''' separator column.
''' </summary>
Public Class ColumnDefBase
    Implements IEntityView.Column
#Region "Constructor"
    ''' <summary>
    ''' Caption, DataType, Description, Format and Key are not assigned here, so they stay Nothing
    ''' until a caller sets them.
    ''' </summary>
    Public Sub New()
        AllowEditing = True
        DataMap = Nothing
        DropDownList = Nothing
        GroupName = Nothing
        IsSortOrder = False
        IsSeparator = False
        Visible = True
    End Sub
#End Region

    Public Property AllowEditing As Boolean _
    Implements IEntityView.Column.AllowEditing

    Public Property Caption As String _
    Implements IEntityView.Column.Caption

    Public Property DataMap As System.Collections.IDictionary _
 Implements IEntityView.Column.DataMap

    Public Property DropDownList As IEnumerable(Of String) _
    Implements IEntityView.Column.DropDownList

    Public Property DataType As Type _
    Implements IEntityView.Column.DataType

    Public Property Description As String _
    Implements IEntityView.Column.Description

    Public Property Format As String _
    Implements IEntityView.Column.Format

    Public Property GroupName As String _
    Implements IEntityView.Column.GroupName

    Public Property IsSortOrder As Boolean _
Implements IEntityView.Column.IsSortOrder

    Public Property IsSeparator As Boolean _
    Implements IEntityView.Column.IsSeparator

    ''' <summary>
    ''' Key has no default and nothing here checks that it is unique across columns.
    ''' </summary>
    Public Property Key As Object Implements IEntityView.Column.Key

    Public Property Visible As Boolean _
    Implements IEntityView.Column.Visible

End Class
