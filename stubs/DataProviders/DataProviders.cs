// Stand-in for the SQL Server (System.Data.SqlClient) and OLE DB (System.Data.OleDb) data
// providers, which need a SQL Server or Windows. It holds only the members that UDALib calls and
// hands every statement on to SQLite through Microsoft.Data.Sqlite, whatever the connection names.
using System.Data.Common;
using Microsoft.Data.Sqlite;

namespace System.Data.SqlClient {
    public class SqlConnection : SqliteConnection {
        public SqlConnection (string connectionString) : base (connectionString) { }
    }

    public class SqlCommand : SqliteCommand {
        public SqlCommand (string commandText, SqlConnection connection) : base (commandText, connection) { }
        public new SqlDataReader ExecuteReader () => new SqlDataReader (base.ExecuteReader ());
    }

    public class SqlDataReader : DataProviders.ForwardReader {
        internal SqlDataReader (DbDataReader reader) : base (reader) { }
    }

    public class SqlDataAdapter : DbDataAdapter {
        public new SqlCommand SelectCommand { get => (SqlCommand) base.SelectCommand; set => base.SelectCommand = value; }
    }
}

namespace System.Data.OleDb {
    public class OleDbConnection : SqliteConnection {
        // SQLite knows no Provider key, so it is left out: the rest names the database file.
        public OleDbConnection (string connectionString) : base (WithoutProvider (connectionString)) { }

        static string WithoutProvider (string connectionString) {
            var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
            builder.Remove ("Provider");
            return builder.ConnectionString;
        }
    }

    public class OleDbCommand : SqliteCommand {
        public OleDbCommand (string commandText, OleDbConnection connection) : base (commandText, connection) { }
        public new OleDbDataReader ExecuteReader () => new OleDbDataReader (base.ExecuteReader ());
    }

    public class OleDbDataReader : DataProviders.ForwardReader {
        internal OleDbDataReader (DbDataReader reader) : base (reader) { }
    }

    public class OleDbDataAdapter : DbDataAdapter {
        public new OleDbCommand SelectCommand { get => (OleDbCommand) base.SelectCommand; set => base.SelectCommand = value; }
    }
}

namespace DataProviders {
    /// <summary>A forward-only reader: Read, Close and a field of the current row by column name.</summary>
    public class ForwardReader {
        readonly DbDataReader reader;

        internal ForwardReader (DbDataReader reader) { this.reader = reader; }

        public bool Read () => reader.Read ();
        public void Close () => reader.Close ();
        public object this [string name] => reader [name];
    }
}
