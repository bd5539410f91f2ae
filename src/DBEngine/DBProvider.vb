Imports System.Data.Common

''' <summary>
''' A database file the data set loads from and saves to. Subclasses supply the connection.
''' </summary>
Public MustInherit Class DBProvider
    Protected Sub New(path As String)
        FilePath = path
    End Sub

    Public ReadOnly Property FilePath As String
    Public MustOverride ReadOnly Property Connection As DbConnection
    Public MustOverride Sub Open(path As String)

    Public Sub Open()
        Open(FilePath)
    End Sub

    Public Sub Close()
        If Connection IsNot Nothing Then Connection.Close()
    End Sub

    Public Function ExecuteSql(sql As String) As Integer
        Using command = Connection.CreateCommand()
            command.CommandText = sql
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Copies the database file to path.</summary>
    Public Sub CreateCopy(path As String)
        IO.File.Copy(FilePath, path, True)
        ' The copy of a read-only file is the new file Save As writes to.
        IO.File.SetAttributes(path, IO.File.GetAttributes(path) And Not IO.FileAttributes.ReadOnly)
    End Sub

    ''' <summary>Creates the schema table in the database (Access DDL; foreign keys are kept by the program, not the file).</summary>
    Public Sub CreateTable(table As DSTable)
        Dim columns = table.Columns.Select(Function(c) $"[{c.Name}] {SqlType(c.DataType)}{If(c.IsPrimaryKey, " PRIMARY KEY", "")}")
        ExecuteSql($"CREATE TABLE [{table.Name}] ({String.Join(", ", columns)})")
    End Sub

    Private Shared Function SqlType(type As eDBType) As String
        Select Case type
            Case eDBType.kdecimal : Return "CURRENCY"
            Case eDBType.kboolean : Return "BIT"
            Case eDBType.kbyte : Return "BYTE"
            Case eDBType.kshort : Return "SHORT"
            Case eDBType.kinteger : Return "LONG"
            Case eDBType.ksingle : Return "SINGLE"
            Case eDBType.kdouble : Return "DOUBLE"
            Case eDBType.kdatetime : Return "DATETIME"
            Case Else : Return "TEXT(255)"
        End Select
    End Function
End Class

''' <summary>
''' A provider for an Access database file.
''' </summary>
Public MustInherit Class DBProviderMDB
    Inherits DBProvider

    Protected Sub New(path As String)
        MyBase.New(path)
    End Sub
End Class
