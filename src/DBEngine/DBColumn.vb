Imports System.Globalization

Public Class DBColumn
    Private _foreignKeyColumn As DBColumn

    ''' <summary>
    ''' ClrType is set before DefaultValue because the default is converted to it. The invariant
    ''' culture means a text default such as "1.5" parses the same on every machine.
    ''' </summary>
    Friend Sub New(table As DBTable, index As Integer, definition As DSColumn)
        Me.Table = table
        Me.Index = index
        Name = definition.Name
        Caption = definition.Caption
        Description = definition.Description
        Group = definition.Group
        DataType = definition.DataType
        IsPrimaryKey = definition.IsPrimaryKey
        ClrType = ClrTypeOf(DataType)
        If definition.DefaultValue IsNot Nothing Then
            DefaultValue = Convert.ChangeType(definition.DefaultValue, ClrType, CultureInfo.InvariantCulture)
        End If
    End Sub

    Public ReadOnly Property Table As DBTable
    Public ReadOnly Property Index As Integer
    Public ReadOnly Property Name As String
    Public ReadOnly Property Caption As String
    Public ReadOnly Property Description As String
    Public ReadOnly Property Group As String
    Public ReadOnly Property DataType As eDBType
    Public ReadOnly Property IsPrimaryKey As Boolean
    Public ReadOnly Property DefaultValue As Object
    Friend ReadOnly Property ClrType As Type

    ''' <summary>The primary key column this column refers to, or Nothing.</summary>
    Public ReadOnly Property ForeignKeyColumn As DBColumn
        Get
            Return _foreignKeyColumn
        End Get
    End Property

    ''' <summary>
    ''' Called from DBDataSet.LoadSchema only after every table exists, because the target table may
    ''' be built after this column's table.
    ''' </summary>
    Friend Sub SetForeignKeyColumn(column As DBColumn)
        _foreignKeyColumn = column
    End Sub

    ''' <summary>
    ''' kstring, its alias gText and any unlisted value all map to String.
    ''' </summary>
    Friend Shared Function ClrTypeOf(type As eDBType) As Type
        Select Case type
            Case eDBType.kdecimal : Return GetType(Decimal)
            Case eDBType.kboolean : Return GetType(Boolean)
            Case eDBType.kbyte : Return GetType(Byte)
            Case eDBType.kshort : Return GetType(Short)
            Case eDBType.kinteger : Return GetType(Integer)
            Case eDBType.ksingle : Return GetType(Single)
            Case eDBType.kdouble : Return GetType(Double)
            Case eDBType.kdatetime : Return GetType(Date)
            Case Else : Return GetType(String)
        End Select
    End Function

    ''' <summary>
    ''' The value as this column's CLR type; NULL (Nothing, DBNull, or an empty text for a non-text column) is Nothing.
    ''' </summary>
    Friend Function Coerce(value As Object) As Object
        ' Nothing and DBNull both become Nothing. A value already of the column's type is returned
        ' as it is, without conversion.
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
        If value.GetType() Is ClrType Then Return value
        ' An empty text for a non-text column is treated as NULL instead of being handed to
        ' ChangeType, which cannot parse it. Any other value is converted with the current
        ' culture, so Integer 5 becomes 5.0 in a Double column and "abc" throws in an Integer
        ' column.
        If TypeOf value Is String AndAlso ClrType IsNot GetType(String) AndAlso CStr(value) = "" Then Return Nothing
        Return Convert.ChangeType(value, ClrType)
    End Function
End Class

''' <summary>
''' The columns of a table in order, also found by name (Nothing for an unknown name).
''' </summary>
Public Class DBColumnCollection
    Implements IEnumerable(Of DBColumn)

    ''' <summary>
    ''' The list position of each column equals its Index.
    ''' </summary>
    Private ReadOnly _columns As New List(Of DBColumn)
    ''' <summary>
    ''' Name lookup ignores case, and a second column whose name differs only in case makes Add
    ''' throw.
    ''' </summary>
    Private ReadOnly _byName As New Dictionary(Of String, DBColumn)(StringComparer.OrdinalIgnoreCase)

    Friend Sub Add(column As DBColumn)
        _columns.Add(column)
        _byName.Add(column.Name, column)
    End Sub

    ''' <summary>
    ''' An unknown name returns Nothing instead of throwing, while the integer indexer throws for an
    ''' index out of range.
    ''' </summary>
    Default Public ReadOnly Property Item(name As String) As DBColumn
        Get
            Dim column As DBColumn = Nothing
            _byName.TryGetValue(name, column)
            Return column
        End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As DBColumn
        Get
            Return _columns(index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _columns.Count
        End Get
    End Property

    Public Function ContainsName(name As String) As Boolean
        Return _byName.ContainsKey(name)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of DBColumn) Implements IEnumerable(Of DBColumn).GetEnumerator
        Return _columns.GetEnumerator()
    End Function

    ''' <summary>
    ''' Non-generic enumeration hands off to the typed enumerator, in the same column order.
    ''' </summary>
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
