''' <summary>
''' Values to write into a row, by column index.
''' </summary>
Public Class DBColumnValues
    Inherits Dictionary(Of Integer, Object)
End Class

Public Class DBRowUpdateEventArgs
    Inherits EventArgs

    Public Sub New(row As DBRow, action As eRowAction)
        Me.Row = row
        Me.Action = action
    End Sub

    Public ReadOnly Property Row As DBRow
    Public ReadOnly Property Action As eRowAction
End Class

Public Class DBProgressEventArgs
    Inherits EventArgs

    Public Sub New(message As String, percent As Double)
        Me.Message = message
        Me.Percent = percent
    End Sub

    Public ReadOnly Property Message As String
    ''' <summary>Fraction done, 0 to 1.</summary>
    Public ReadOnly Property Percent As Double
End Class

''' <summary>
''' A row of a table. NULL is Nothing; values have the CLR type of their column. A new row is detached until
''' its table's AddRow; a deleted row stays in its table's Rows, state Deleted, until the data set is saved.
''' </summary>
Public Class DBRow
    Friend ReadOnly Values As Object()
    Friend State As eRowState = eRowState.Added
    ''' <summary>True while the row is in its table's Rows list.</summary>
    Friend InRows As Boolean
    ''' <summary>True when the saved file holds this row.</summary>
    Friend InFile As Boolean

    Friend Sub New(table As DBTable)
        Me.Table = table
        ReDim Values(table.Columns.Count - 1)
    End Sub

    Public ReadOnly Property Table As DBTable

    Public ReadOnly Property RowState As eRowState
        Get
            Return State
        End Get
    End Property

    Public ReadOnly Property PrimaryKey As Object
        Get
            Return Values(Table.PrimaryKeyIndex)
        End Get
    End Property

    Friend ReadOnly Property IsActive As Boolean
        Get
            Return InRows AndAlso State <> eRowState.Deleted
        End Get
    End Property

    Default Public Property Item(name As String) As Object
        Get
            Return Values(IndexOf(name))
        End Get
        Set(value As Object)
            Table.SetValue(Me, IndexOf(name), value)
        End Set
    End Property

    Default Public Property Item(index As Integer) As Object
        Get
            Return Values(index)
        End Get
        Set(value As Object)
            Table.SetValue(Me, index, value)
        End Set
    End Property

    Private Function IndexOf(name As String) As Integer
        Dim column = Table.Columns(name)
        If column Is Nothing Then Throw New ArgumentException($"Table '{Table.Name}' has no column '{name}'.", NameOf(name))
        Return column.Index
    End Function

    ''' <summary>The row's Name, as the program's messages name a row; the type name in a table without one.</summary>
    Public Overrides Function ToString() As String
        Return If(Table.Columns.ContainsName("Name"), CStr(Me("Name")), MyBase.ToString())
    End Function

    Public Sub DeleteRow()
        Table.DeleteRow(Me)
    End Sub

    Public Sub UpdateRow(values As DBColumnValues)
        Table.UpdateRow(Me, values)
    End Sub

    ''' <summary>
    ''' Fills dependents with the active rows of any table whose foreign key refers to this row; True when
    ''' there are none.
    ''' </summary>
    Public Function CanRowBeDeleted(dependents As List(Of DBRow), level As Integer) As Boolean
        Dim count = dependents.Count
        For Each other In Table.DataSet.Tables.Values
            For Each column In other.Columns.Where(Function(c) c.ForeignKeyColumn IsNot Nothing AndAlso c.ForeignKeyColumn.Table Is Table)
                dependents.AddRange(other.Rows.Where(Function(r) r.IsActive AndAlso Equals(r.Values(column.Index), PrimaryKey)))
            Next
        Next
        Return dependents.Count = count
    End Function
End Class
