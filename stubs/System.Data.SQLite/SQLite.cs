// Stand-in for System.Data.SQLite (connection, command, data reader): hands on to Mono's Mono.Data.Sqlite.
using System.Collections;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.SQLite
{
    public class SQLiteConnection
    {
        internal readonly SqliteConnection Inner;
        /// <summary>
        /// This class has no Close or Dispose, unlike System.Data.SQLite's connection, so the Mono
        /// connection cannot be closed through it.
        /// </summary>
        public SQLiteConnection(string connectionString) { Inner = new SqliteConnection(connectionString); }
        public void Open() { Inner.Open(); }
    }

    public class SQLiteCommand
    {
        private readonly SqliteCommand inner;
        /// <summary>
        /// Only the text and connection are taken. There are no parameters or ExecuteNonQuery here,
        /// as System.Data.SQLite's command offers.
        /// </summary>
        public SQLiteCommand(string commandText, SQLiteConnection connection) { inner = new SqliteCommand(commandText, connection.Inner); }
        public SQLiteDataReader ExecuteReader() { return new SQLiteDataReader(inner.ExecuteReader()); }
    }

    /// <summary>A reader over the rows of a query; DataTable.Load reads it as any other DbDataReader.</summary>
    public class SQLiteDataReader : DbDataReader
    {
        private readonly SqliteDataReader r;
        internal SQLiteDataReader(SqliteDataReader reader) { r = reader; }
        public override object this[string name] => r[name];
        public override object this[int ordinal] => r[ordinal];
        public override bool HasRows => r.HasRows;
        public override bool Read() => r.Read();
        public override bool NextResult() => r.NextResult();
        public override int Depth => r.Depth;
        public override int FieldCount => r.FieldCount;
        public override bool IsClosed => r.IsClosed;
        public override int RecordsAffected => r.RecordsAffected;
        public override void Close() => r.Close();
        public override DataTable GetSchemaTable() => r.GetSchemaTable();
        public override IEnumerator GetEnumerator() => r.GetEnumerator();
        public override string GetName(int ordinal) => r.GetName(ordinal);
        public override int GetOrdinal(string name) => r.GetOrdinal(name);
        public override string GetDataTypeName(int ordinal) => r.GetDataTypeName(ordinal);
        public override Type GetFieldType(int ordinal) => r.GetFieldType(ordinal);
        public override object GetValue(int ordinal) => r.GetValue(ordinal);
        public override int GetValues(object[] values) => r.GetValues(values);
        public override bool IsDBNull(int ordinal) => r.IsDBNull(ordinal);
        public override bool GetBoolean(int ordinal) => r.GetBoolean(ordinal);
        public override byte GetByte(int ordinal) => r.GetByte(ordinal);
        public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length) => r.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length);
        public override char GetChar(int ordinal) => r.GetChar(ordinal);
        public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length) => r.GetChars(ordinal, dataOffset, buffer, bufferOffset, length);
        public override DateTime GetDateTime(int ordinal) => r.GetDateTime(ordinal);
        public override decimal GetDecimal(int ordinal) => r.GetDecimal(ordinal);
        public override double GetDouble(int ordinal) => r.GetDouble(ordinal);
        public override float GetFloat(int ordinal) => r.GetFloat(ordinal);
        public override Guid GetGuid(int ordinal) => r.GetGuid(ordinal);
        public override short GetInt16(int ordinal) => r.GetInt16(ordinal);
        public override int GetInt32(int ordinal) => r.GetInt32(ordinal);
        public override long GetInt64(int ordinal) => r.GetInt64(ordinal);
        public override string GetString(int ordinal) => r.GetString(ordinal);
    }
}
