''' <summary>
''' The schema of a data set as read from the schema XML file:
''' &lt;Schema&gt;&lt;Table Name Caption Type&gt;&lt;Column Name Type Caption Description Group PrimaryKey ForeignKey Default/&gt;...
''' </summary>
Public Class DSSchema
    Public ReadOnly Property Tables As New List(Of DSTable)

    Public Shared Function Load(path As String) As DSSchema
        Dim schema As New DSSchema()
        For Each t In XDocument.Load(path).Root.Elements("Table")
            Dim table As New DSTable With {
                .Name = t.@Name,
                .Caption = If(t.@Caption, t.@Name),
                .TableType = CType([Enum].Parse(GetType(eTableType), If(t.@Type, "Input"), True), eTableType)}
            For Each c In t.Elements("Column")
                table.Columns.Add(New DSColumn With {
                    .Name = c.@Name,
                    .Caption = If(c.@Caption, c.@Name),
                    .Description = c.@Description,
                    .Group = c.@Group,
                    .DataType = CType([Enum].Parse(GetType(eDBType), c.@Type, True), eDBType),
                    .IsPrimaryKey = (c.@PrimaryKey = "true"),
                    .ForeignKey = c.@ForeignKey,
                    .DefaultValue = c.@Default})
            Next
            schema.Tables.Add(table)
        Next
        Return schema
    End Function
End Class

Public Class DSTable
    Public Property Name As String
    Public Property Caption As String
    Public Property TableType As eTableType
    Public ReadOnly Property Columns As New List(Of DSColumn)
End Class

Public Class DSColumn
    Public Property Name As String
    Public Property Caption As String
    Public Property Description As String
    Public Property Group As String
    Public Property DataType As eDBType
    Public Property IsPrimaryKey As Boolean
    ''' <summary>Name of the table whose primary key this column refers to, or Nothing.</summary>
    Public Property ForeignKey As String
    ''' <summary>Default value as written in the schema (invariant culture), or Nothing.</summary>
    Public Property DefaultValue As String
End Class
