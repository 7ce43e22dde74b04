// Stand-in for the Pervasive PSQL ADO.NET provider (Pervasive.Data.SqlClient). There is no PSQL engine here: the types
// derive from the ADO.NET base classes and keep what they are given, and opening a connection fails with a clear message.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace Pervasive.Data.SqlClient
{
    public enum PsqlDbType { Char, VarChar, Integer, Decimal, Double, Date, DateTime, Time, Bit, LongVarChar }

    public class PsqlConnection : DbConnection
    {
        private ConnectionState state = ConnectionState.Closed;
        public PsqlConnection() { }
        public PsqlConnection(string connectionString) { ConnectionString = connectionString; }
        public override string ConnectionString { get; set; } = "";
        /// <summary>
        /// Database, DataSource and ServerVersion are fixed empty strings in this stub, whatever
        /// the connection string holds, while the real provider reports the database, server and
        /// engine version it is attached to.
        /// </summary>
        public override string Database => "";
        public override string DataSource => "";
        public override string ServerVersion => "";
        public override ConnectionState State => state;
        /// <summary>
        /// ChangeDatabase ignores its argument here, where the real provider switches the open
        /// connection to that database.
        /// </summary>
        public override void ChangeDatabase(string databaseName) { }
        public override void Close() => state = ConnectionState.Closed;
        /// <summary>
        /// Open always throws, so State never becomes Open here, while the real provider connects
        /// to the PSQL engine named in the connection string.
        /// </summary>
        public override void Open() => throw new InvalidOperationException("No Pervasive PSQL engine is reachable from the stand-in provider.");
        public new PsqlTransaction BeginTransaction() => new PsqlTransaction(this);
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => new PsqlTransaction(this);
        protected override DbCommand CreateDbCommand() => new PsqlCommand("", this);
    }

    public class PsqlTransaction : DbTransaction
    {
        private readonly PsqlConnection connection;
        public PsqlTransaction(PsqlConnection connection) { this.connection = connection; }
        public override IsolationLevel IsolationLevel => IsolationLevel.ReadCommitted;
        protected override DbConnection DbConnection => connection;
        /// <summary>
        /// Commit and Rollback do nothing in this stub, unlike the real provider, which ends the
        /// transaction on the engine.
        /// </summary>
        public override void Commit() { }
        public override void Rollback() { }
    }

    public class PsqlParameter : DbParameter
    {
        public PsqlParameter() { }
        public PsqlParameter(string name, PsqlDbType type) { ParameterName = name; PsqlDbType = type; }
        public PsqlParameter(string name, object value) { ParameterName = name; Value = value; }
        public PsqlDbType PsqlDbType { get; set; }
        public override DbType DbType { get; set; }
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; } = "";
        public override string SourceColumn { get; set; } = "";
        public override object Value { get; set; }
        public override bool SourceColumnNullMapping { get; set; }
        public override int Size { get; set; }
        public override void ResetDbType() { }
    }

    public class PsqlParameterCollection : DbParameterCollection
    {
        private readonly List<PsqlParameter> items = new List<PsqlParameter>();
        public PsqlParameter Add(PsqlParameter p) { items.Add(p); return p; }
        public override int Add(object value) { items.Add((PsqlParameter)value); return items.Count - 1; }
        public override void AddRange(Array values) { foreach (var v in values) Add(v); }
        public override void Clear() => items.Clear();
        public override bool Contains(object value) => items.Contains(value as PsqlParameter);
        public override bool Contains(string value) => IndexOf(value) >= 0;
        public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);
        public override int Count => items.Count;
        public override IEnumerator GetEnumerator() => items.GetEnumerator();
        public override int IndexOf(object value) => items.IndexOf(value as PsqlParameter);
        public override int IndexOf(string parameterName) => items.FindIndex(p => p.ParameterName == parameterName);
        public override void Insert(int index, object value) => items.Insert(index, (PsqlParameter)value);
        public override bool IsFixedSize => false;
        public override bool IsReadOnly => false;
        public override bool IsSynchronized => false;
        public override void Remove(object value) => items.Remove(value as PsqlParameter);
        public override void RemoveAt(int index) => items.RemoveAt(index);
        public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOf(parameterName));
        public override object SyncRoot => items;
        protected override DbParameter GetParameter(int index) => items[index];
        protected override DbParameter GetParameter(string parameterName) => items[IndexOf(parameterName)];
        protected override void SetParameter(int index, DbParameter value) => items[index] = (PsqlParameter)value;
        protected override void SetParameter(string parameterName, DbParameter value) => items[IndexOf(parameterName)] = (PsqlParameter)value;
    }

    /// <summary>Keeps its text and parameters; running it needs the engine, which is not here.</summary>
    public class PsqlCommand : DbCommand
    {
        private readonly PsqlParameterCollection parameters = new PsqlParameterCollection();
        public PsqlCommand() { }
        public PsqlCommand(string sql, PsqlConnection connection) { CommandText = sql; Connection = connection; }
        public override string CommandText { get; set; } = "";
        public override int CommandTimeout { get; set; } = 30;
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public new PsqlConnection Connection { get; set; }
        public new PsqlTransaction Transaction { get; set; }
        public new PsqlParameterCollection Parameters => parameters;
        protected override DbConnection DbConnection { get => Connection; set => Connection = (PsqlConnection)value; }
        protected override DbParameterCollection DbParameterCollection => parameters;
        protected override DbTransaction DbTransaction { get => Transaction; set => Transaction = (PsqlTransaction)value; }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }
        /// <summary>
        /// Cancel and Prepare are empty here, where the real provider acts on the engine.
        /// </summary>
        public override void Cancel() { }
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() => new PsqlParameter();
        private Exception NoEngine() => new InvalidOperationException("No Pervasive PSQL engine is reachable from the stand-in provider.");
        /// <summary>
        /// Every execute method throws in this stub, where the real provider runs the command on
        /// the engine and returns its count, value or reader.
        /// </summary>
        public override int ExecuteNonQuery() => throw NoEngine();
        public override object ExecuteScalar() => throw NoEngine();
        public new PsqlDataReader ExecuteReader() => throw NoEngine();
        public new PsqlDataReader ExecuteReader(CommandBehavior behavior) => throw NoEngine();
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw NoEngine();
    }

    /// <summary>The reader type the provider hands out; with no engine here, none is ever made.</summary>
    public abstract class PsqlDataReader : DbDataReader { }
}
