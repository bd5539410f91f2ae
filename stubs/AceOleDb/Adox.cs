// Stand-in for the ADOX and ADODB COM libraries: creating an (SQLite) project file and renaming tables and
// columns, the parts of ADOX/ADODB the program calls.
using System;
using Mono.Data.Sqlite;

namespace ADODB
{
    public class Connection
    {
        internal SqliteConnection Inner;

        /// <summary>
        /// UserID, Password and Options are ignored here, while ADODB's Open hands them to the
        /// provider.
        /// </summary>
        public void Open(string ConnectionString, string UserID = "", string Password = "", int Options = -1)
            => Inner = OleDbConnection.OpenFile(ConnectionString);

        public void Close()
        {
            Inner?.Dispose();
            Inner = null;
        }

        public ObjectStateEnum State => Inner == null ? ObjectStateEnum.adStateClosed : ObjectStateEnum.adStateOpen;
    }

    public enum ObjectStateEnum { adStateClosed = 0, adStateOpen = 1 }
}

namespace ADOX
{
    public class Catalog
    {
        /// <summary>An ADODB.Connection (or a connection string) whose file the catalog describes.</summary>
        public object ActiveConnection { get; set; }

        public Tables Tables => new Tables(this);

        /// <summary>Creates an empty database file; fails when the file exists, as ADOX does.</summary>
        public object Create(string ConnectString)
        {
            var path = OleDbConnection.DataSourceOf(ConnectString);
            if (System.IO.File.Exists(path)) throw new System.IO.IOException($"Database '{path}' already exists.");
            SqliteConnection.CreateFile(path);
            var c = new ADODB.Connection();
            c.Open(ConnectString);
            ActiveConnection = c;
            return c;
        }

        internal void Execute(string sql)
        {
            var con = ActiveConnection as ADODB.Connection;
            if (con == null) { con = new ADODB.Connection(); con.Open((string)ActiveConnection); ActiveConnection = con; }
            using (var cmd = con.Inner.CreateCommand())
            {
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
            }
        }
    }

    public class Tables
    {
        private readonly Catalog _catalog;
        internal Tables(Catalog catalog) { _catalog = catalog; }
        /// <summary>
        /// Refresh does nothing here, whereas ADOX rereads the collection from the database.
        /// </summary>
        public void Refresh() { }
        /// <summary>
        /// Only a name works as the index here, since an ordinal fails on the string cast, and an
        /// unknown name isn't reported until a rename runs, unlike ADOX.
        /// </summary>
        public Table this[object index] => new Table(_catalog, (string)index);
    }

    public class Table
    {
        private readonly Catalog _catalog;
        private string _name;
        internal Table(Catalog catalog, string name) { _catalog = catalog; _name = name; }

        public string Name
        {
            get => _name;
            set { _catalog.Execute($"ALTER TABLE [{_name}] RENAME TO [{value}]"); _name = value; }
        }

        public Columns Columns => new Columns(this);
        internal Catalog Catalog => _catalog;
    }

    public class Columns
    {
        private readonly Table _table;
        internal Columns(Table table) { _table = table; }
        public Column this[object index] => new Column(_table, (string)index);
    }

    public class Column
    {
        private readonly Table _table;
        private string _name;
        internal Column(Table table, string name) { _table = table; _name = name; }

        public string Name
        {
            get => _name;
            set { _table.Catalog.Execute($"ALTER TABLE [{_table.Name}] RENAME COLUMN [{_name}] TO [{value}]"); _name = value; }
        }
    }
}
