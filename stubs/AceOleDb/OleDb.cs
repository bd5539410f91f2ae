// Stand-in for System.Data.OleDb with the ACE OLE DB provider: the OleDb types the program uses, in the global
// namespace (so Visual Basic binds them before the files' Imports System.Data.OleDb), over Mono.Data.Sqlite.
// A project file is an SQLite file; the Access SQL the program issues is translated here.
using System;
using System.Data;
using System.Data.Common;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

public sealed class OleDbException : DbException
{
    public OleDbException(string message, Exception inner) : base(message, inner) { }
}

public static class OleDbSchemaGuid
{
    public static readonly Guid Foreign_Keys = new Guid("c8b522c4-5cf3-11ce-ade5-00aa0044773d");
    public static readonly Guid Constraint_Column_Usage = new Guid("c8b522bb-5cf3-11ce-ade5-00aa0044773d");
}

public sealed class OleDbConnection : DbConnection
{
    private string _connectionString = "";
    internal SqliteConnection Inner;

    public OleDbConnection() { }
    public OleDbConnection(string connectionString) { _connectionString = connectionString; }

    /// <summary>The file named by "data source=" in an ACE connection string.</summary>
    internal static string DataSourceOf(string connectionString)
    {
        var m = Regex.Match(connectionString ?? "", @"data source\s*=\s*([^;]*)", RegexOptions.IgnoreCase);
        if (!m.Success) throw new ArgumentException("The connection string names no data source.");
        return m.Groups[1].Value.Trim().Trim('"');
    }

    internal static SqliteConnection OpenFile(string connectionString)
    {
        var path = DataSourceOf(connectionString);
        if (!System.IO.File.Exists(path))
            throw new OleDbException($"Could not find file '{path}'.", null);
        var c = new SqliteConnection("Data Source=" + path);
        try { c.Open(); }
        catch (SqliteException e) { throw new OleDbException(e.Message, e); }
        return c;
    }

    public override string ConnectionString { get => _connectionString; set => _connectionString = value ?? ""; }
    public override string Database => "";
    public override string DataSource => DataSourceOf(_connectionString);
    public override string ServerVersion => Inner?.ServerVersion ?? "";
    public override ConnectionState State => Inner == null ? ConnectionState.Closed : Inner.State;

    public override void Open()
    {
        if (State == ConnectionState.Open) throw new InvalidOperationException("The connection is already open.");
        Inner = OpenFile(_connectionString);
    }

    public override void Close()
    {
        Inner?.Dispose();
        Inner = null;
    }

    public override void ChangeDatabase(string databaseName) => throw new NotSupportedException();

    protected override void Dispose(bool disposing)
    {
        if (disposing) Close();
        base.Dispose(disposing);
    }

    public new OleDbCommand CreateCommand() => new OleDbCommand { Connection = this };
    protected override DbCommand CreateDbCommand() => CreateCommand();

    /// <summary>
    /// The isolationLevel argument is not passed on here, while OleDbConnection.BeginTransaction
    /// hands the requested level to the provider.
    /// </summary>
    protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        => new OleDbTransaction(this, Inner.BeginTransaction());

    /// <summary>Foreign keys or key columns of every table, in the OLE DB schema-rowset column names.</summary>
    public DataTable GetOleDbSchemaTable(Guid schema, object[] restrictions)
    {
        // The restrictions are ignored, and any schema other than Foreign_Keys yields primary-key
        // columns, whereas OLE DB filters the rows by the restrictions and returns each schema's
        // own rowset with its full set of columns.
        bool fk = schema == OleDbSchemaGuid.Foreign_Keys;
        var result = new DataTable();
        if (fk) { result.Columns.Add("FK_TABLE_NAME"); result.Columns.Add("FK_COLUMN_NAME"); result.Columns.Add("FK_NAME"); result.Columns.Add("PK_TABLE_NAME"); result.Columns.Add("PK_COLUMN_NAME"); }
        else { result.Columns.Add("TABLE_NAME"); result.Columns.Add("COLUMN_NAME"); result.Columns.Add("CONSTRAINT_NAME"); }
        var tables = new System.Collections.Generic.List<string>();
        using (var cmd = Inner.CreateCommand())
        {
            cmd.CommandText = "SELECT name FROM sqlite_master WHERE type = 'table'";
            using (var r = cmd.ExecuteReader()) while (r.Read()) tables.Add(r.GetString(0));
        }
        foreach (var t in tables)
        {
            using (var cmd = Inner.CreateCommand())
            {
                cmd.CommandText = fk ? $"PRAGMA foreign_key_list([{t}])" : $"PRAGMA table_info([{t}])";
                using (var r = cmd.ExecuteReader())
                    while (r.Read())
                    {
                        // FK_NAME is built from the table and column names rather than read from
                        // the file, and every key column gets the constraint name PrimaryKey
                        // whatever the file calls its key.
                        if (fk) result.Rows.Add(t, r["from"], $"{t}_{r["from"]}_FK", r["table"], r["to"]);
                        else if (Convert.ToInt64(r["pk"]) > 0) result.Rows.Add(t, r["name"], "PrimaryKey");
                    }
            }
        }
        return result;
    }
}

public sealed class OleDbTransaction : DbTransaction
{
    private readonly OleDbConnection _connection;
    internal readonly SqliteTransaction Inner;
    internal OleDbTransaction(OleDbConnection connection, SqliteTransaction inner) { _connection = connection; Inner = inner; }
    protected override DbConnection DbConnection => _connection;
    public override IsolationLevel IsolationLevel => Inner.IsolationLevel;
    public override void Commit() => Inner.Commit();
    public override void Rollback() => Inner.Rollback();
}

public sealed class OleDbCommand : DbCommand
{
    private readonly SqliteCommand _inner = new SqliteCommand();
    private OleDbConnection _connection;
    private OleDbTransaction _transaction;

    public override string CommandText { get; set; } = "";
    public override int CommandTimeout { get => _inner.CommandTimeout; set => _inner.CommandTimeout = value; }
    public override CommandType CommandType { get => _inner.CommandType; set => _inner.CommandType = value; }
    public override UpdateRowSource UpdatedRowSource { get => _inner.UpdatedRowSource; set => _inner.UpdatedRowSource = value; }
    public override bool DesignTimeVisible { get; set; }
    protected override DbConnection DbConnection { get => _connection; set => _connection = (OleDbConnection)value; }
    protected override DbParameterCollection DbParameterCollection => _inner.Parameters;
    protected override DbTransaction DbTransaction { get => _transaction; set => _transaction = (OleDbTransaction)value; }

    protected override DbParameter CreateDbParameter() => _inner.CreateParameter();
    public override void Cancel() => _inner.Cancel();
    /// <summary>
    /// Prepare does nothing here, while OleDbCommand.Prepare asks the provider to prepare the
    /// command and throws when the connection is not open.
    /// </summary>
    public override void Prepare() { }

    protected override void Dispose(bool disposing)
    {
        if (disposing) _inner.Dispose();
        base.Dispose(disposing);
    }

    /// <summary>Access SQL the program issues, in SQLite's dialect.</summary>
    internal static string Translate(string sql)
    {
        const RegexOptions o = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        // DELETE * FROM t
        sql = Regex.Replace(sql, @"^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", o);
        // SELECT ... INTO t FROM ...  ->  CREATE TABLE t AS SELECT ... FROM ...
        var m = Regex.Match(sql, @"^\s*SELECT\s+(.*?)\s+INTO\s+(\w+)\s+FROM\b(.*)$", o);
        if (m.Success) sql = $"CREATE TABLE {m.Groups[2].Value} AS SELECT {m.Groups[1].Value} FROM{m.Groups[3].Value}";
        // UPDATE t AS a INNER JOIN u AS b ON cond SET a.x = ...  ->  UPDATE t AS a SET x = ... FROM u AS b WHERE cond
        m = Regex.Match(sql, @"^\s*UPDATE\s+(\w+)\s+AS\s+(\w+)\s+INNER\s+JOIN\s+(\w+)\s+AS\s+(\w+)\s+ON\s+(.*?)\s+SET\s+(.*)$", o);
        if (m.Success)
        {
            var set = Regex.Replace(m.Groups[6].Value, $@"\b{m.Groups[2].Value}\.(\w+)\s*=", "$1 =", o);
            sql = $"UPDATE {m.Groups[1].Value} AS {m.Groups[2].Value} SET {set} FROM {m.Groups[3].Value} AS {m.Groups[4].Value} WHERE {m.Groups[5].Value}";
        }
        // Access type words without an SQLite affinity of their own
        if (Regex.IsMatch(sql, @"^\s*(CREATE|ALTER)\s+TABLE\b", o))
            sql = Regex.Replace(sql, @"\b(STRING|MEMO)\b", "TEXT", o);
        return sql;
    }

    private SqliteCommand Prepared()
    {
        if (_connection?.Inner == null) throw new InvalidOperationException("The connection is not open.");
        _inner.Connection = _connection.Inner;
        _inner.Transaction = _transaction?.Inner;
        _inner.CommandText = Translate(CommandText);
        return _inner;
    }

    public override int ExecuteNonQuery()
    {
        try { return Prepared().ExecuteNonQuery(); }
        catch (SqliteException e) { throw new OleDbException(e.Message, e); }
    }

    public override object ExecuteScalar()
    {
        try { return Prepared().ExecuteScalar(); }
        catch (SqliteException e) { throw new OleDbException(e.Message, e); }
    }

    public new OleDbDataReader ExecuteReader() => (OleDbDataReader)ExecuteDbDataReader(CommandBehavior.Default);

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
    {
        try { return new OleDbDataReader(Prepared().ExecuteReader(behavior)); }
        catch (SqliteException e) { throw new OleDbException(e.Message, e); }
    }
}

public sealed class OleDbDataReader : DbDataReader
{
    private readonly DbDataReader _r;
    internal OleDbDataReader(DbDataReader inner) { _r = inner; }

    public override object this[int ordinal] => _r[ordinal];
    public override object this[string name] => _r[name];
    public override int Depth => _r.Depth;
    public override int FieldCount => _r.FieldCount;
    public override bool HasRows => _r.HasRows;
    public override bool IsClosed => _r.IsClosed;
    public override int RecordsAffected => _r.RecordsAffected;
    public override bool GetBoolean(int i) => _r.GetBoolean(i);
    public override byte GetByte(int i) => _r.GetByte(i);
    public override long GetBytes(int i, long o, byte[] b, int bo, int n) => _r.GetBytes(i, o, b, bo, n);
    public override char GetChar(int i) => _r.GetChar(i);
    public override long GetChars(int i, long o, char[] b, int bo, int n) => _r.GetChars(i, o, b, bo, n);
    public override string GetDataTypeName(int i) => _r.GetDataTypeName(i);
    public override DateTime GetDateTime(int i) => _r.GetDateTime(i);
    public override decimal GetDecimal(int i) => _r.GetDecimal(i);
    public override double GetDouble(int i) => _r.GetDouble(i);
    public override Type GetFieldType(int i) => _r.GetFieldType(i);
    public override float GetFloat(int i) => _r.GetFloat(i);
    public override Guid GetGuid(int i) => _r.GetGuid(i);
    public override short GetInt16(int i) => _r.GetInt16(i);
    public override int GetInt32(int i) => _r.GetInt32(i);
    public override long GetInt64(int i) => _r.GetInt64(i);
    public override string GetName(int i) => _r.GetName(i);
    public override int GetOrdinal(string name) => _r.GetOrdinal(name);
    public override string GetString(int i) => _r.GetString(i);
    public override object GetValue(int i) => _r.GetValue(i);
    public override int GetValues(object[] values) => _r.GetValues(values);
    public override bool IsDBNull(int i) => _r.IsDBNull(i);
    public override bool NextResult() => _r.NextResult();
    public override System.Collections.IEnumerator GetEnumerator() => ((System.Collections.IEnumerable)_r).GetEnumerator();
    public override void Close() => _r.Close();

    public override bool Read()
    {
        try { return _r.Read(); }
        catch (SqliteException e) { throw new OleDbException(e.Message, e); }
    }
}
