' Access database provider that opens files through the Microsoft ACE OLE DB 12.0 engine and keeps
' its own connection, exposed through the overridden Connection property. CreateNewDatabase builds
' a fresh database file with an ADOX Catalog, opens it with this provider, and creates each table
' of the given schema. RemoveAllRowsFromTable empties a table through the provider's connection
' and then pauses. The shared members use Shadows, so they are reached only through this class
' name.
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.IO
Imports ADOX
Imports DBEngine
Imports System.Threading

Public Class DbProviderMdb64
    Inherits DBProviderMDB

    Private _Connection As DbConnection
    Overrides ReadOnly Property Connection() As DbConnection
        Get
            Return _Connection
        End Get
    End Property

    Public Sub New(ByVal path As String)
        MyBase.New(path)
    End Sub

    Public Overrides Sub Open(ByVal path As String)
        ' Open must run before Connection is used; until then the field is Nothing.
        _Connection = New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;data source=" & path)
        Connection.Open()
    End Sub

    Public Shared Shadows Function CreateNewDatabase(ByVal path As String, ByVal schema As DSSchema) As DBProvider
        Dim f As New FileInfo(path)
        ' Any existing file at the path is deleted first, so the catalog always creates a fresh,
        ' empty database.
        If f.Exists Then f.Delete()
        Dim cat As New Catalog
        cat.Create("Provider=Microsoft.ACE.OLEDB.12.0;data source=" & path)
        Dim provider As New DbProviderMdb64(path)
        provider.Open(path)

        For Each table As DSTable In schema.Tables
            provider.CreateTable(table)
        Next
        Return provider
    End Function

    Public Shared Shadows Function RemoveAllRowsFromTable(ByVal provider As DBProvider, ByVal tableName As String, Optional ByVal nDelay As Integer = 20) As Boolean
        Try
            Dim cmd As DbCommand = provider.Connection.CreateCommand()
            ' "DELETE * FROM" is the Access SQL form; the table name is inserted into the text
            ' unchanged.
            cmd.CommandText = String.Format("DELETE * FROM {0}", tableName)
            cmd.ExecuteNonQuery()
            ' The thread sleeps for nDelay milliseconds after the delete, 20 by default.
            Thread.Sleep(nDelay)
        Catch e As OleDbException
            Return False
        End Try
        Return True
    End Function
End Class
