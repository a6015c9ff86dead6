// Stand-in for Oracle.ManagedDataAccess.Client (Oracle's managed ADO.NET provider), whose net48
// build no registry serves here. It reaches no Oracle server: a connection keeps its string and
// state, a command keeps its text and parameters (System.Data.Common bases, so callers holding a
// DbConnection/DbCommand run through it), and executing a command throws NotSupportedException.
// Only what 001_zendaVex's ayudas.ApCabLin.vb uses: OracleConnection, OracleCommand
// (Parameters.Add, ExecuteReader), OracleDataReader.HasRows.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleConnection : DbConnection
    {
        private ConnectionState state = ConnectionState.Closed;
        public OracleConnection() { }
        public OracleConnection(string connectionString) { ConnectionString = connectionString; }
        public override string ConnectionString { get; set; }
        public override string Database => "";
        /// <summary>
        /// Always empty in this stub, unlike the Oracle provider, which gives the data source named
        /// in the connection string.
        /// </summary>
        public override string DataSource => "";
        public override string ServerVersion => "";
        public override ConnectionState State => state;
        /// <summary>
        /// Open only records the Open state, so an empty or malformed connection string never fails
        /// here, unlike the Oracle provider, which throws when the string is invalid or the server
        /// cannot be reached.
        /// </summary>
        public override void Open() { state = ConnectionState.Open; }
        public override void Close() { state = ConnectionState.Closed; }
        public override void ChangeDatabase(string databaseName) { throw NoServer(); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { throw NoServer(); }
        public new OracleCommand CreateCommand() => new OracleCommand { Connection = this };
        protected override DbCommand CreateDbCommand() => CreateCommand();
        internal static NotSupportedException NoServer() =>
            new NotSupportedException("Oracle stand-in: no Oracle client or server is available here.");
    }

    public sealed class OracleCommand : DbCommand
    {
        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; }
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override UpdateRowSource UpdatedRowSource { get; set; }
        public override bool DesignTimeVisible { get; set; }
        public new OracleConnection Connection { get; set; }
        protected override DbConnection DbConnection { get => Connection; set => Connection = (OracleConnection)value; }
        protected override DbTransaction DbTransaction { get; set; }
        public new OracleParameterCollection Parameters { get; } = new OracleParameterCollection();
        protected override DbParameterCollection DbParameterCollection => Parameters;
        protected override DbParameter CreateDbParameter() => new OracleParameter();
        /// <summary>
        /// Throws NotSupportedException whatever the connection state, unlike the Oracle provider,
        /// which throws InvalidOperationException when the connection is not open and otherwise
        /// runs the query.
        /// </summary>
        public new OracleDataReader ExecuteReader(CommandBehavior behavior) { throw OracleConnection.NoServer(); }
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => ExecuteReader(behavior);
        public override int ExecuteNonQuery() { throw OracleConnection.NoServer(); }
        public override object ExecuteScalar() { throw OracleConnection.NoServer(); }
        public override void Prepare() { }
        public override void Cancel() { }
    }

    /// <summary>Rows of a query; never made here, since no command executes.</summary>
    public abstract class OracleDataReader : DbDataReader { }

    public sealed class OracleParameter : DbParameter
    {
        public OracleParameter() { }
        public OracleParameter(string name, object value) { ParameterName = name; Value = value; }
        public override DbType DbType { get; set; } = DbType.Object;
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; }
        public override int Size { get; set; }
        public override string SourceColumn { get; set; }
        public override bool SourceColumnNullMapping { get; set; }
        public override object Value { get; set; }
        public override void ResetDbType() { DbType = DbType.Object; }
    }

    public sealed class OracleParameterCollection : DbParameterCollection
    {
        private readonly List<DbParameter> items = new List<DbParameter>();
        public OracleParameter Add(string name, object value)
        {
            var p = new OracleParameter(name, value);
            items.Add(p);
            return p;
        }
        public override int Add(object value) { items.Add((DbParameter)value); return items.Count - 1; }
        public override void AddRange(Array values) { foreach (var v in values) Add(v); }
        public override void Clear() { items.Clear(); }
        public override bool Contains(object value) => items.Contains((DbParameter)value);
        public override bool Contains(string value) => IndexOf(value) >= 0;
        public override void CopyTo(Array array, int index) { ((ICollection)items).CopyTo(array, index); }
        public override int Count => items.Count;
        public override IEnumerator GetEnumerator() => items.GetEnumerator();
        public override int IndexOf(object value) => items.IndexOf((DbParameter)value);
        public override int IndexOf(string parameterName) => items.FindIndex(p => p.ParameterName == parameterName);
        public override void Insert(int index, object value) { items.Insert(index, (DbParameter)value); }
        public override void Remove(object value) { items.Remove((DbParameter)value); }
        public override void RemoveAt(int index) { items.RemoveAt(index); }
        public override void RemoveAt(string parameterName) { items.RemoveAt(IndexOf(parameterName)); }
        public override object SyncRoot => ((ICollection)items).SyncRoot;
        protected override DbParameter GetParameter(int index) => items[index];
        protected override DbParameter GetParameter(string parameterName) => items[IndexOf(parameterName)];
        protected override void SetParameter(int index, DbParameter value) { items[index] = value; }
        protected override void SetParameter(string parameterName, DbParameter value) { items[IndexOf(parameterName)] = value; }
    }
}
