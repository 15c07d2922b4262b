// Stand-in for SQL Server, which can't be had here: an ADO.NET provider that holds no data.
// A query answers an empty table, a scalar nothing, a statement 0 rows; each statement is appended,
// with its parameter values, to the file of the StandInLog setting. A query may instead be answered
// once by a table queued for the next statement whose text contains a given fragment: queued by a
// test's own call (StandInDatabase.Queue), or given in the file of the StandInRespostas setting.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.IO;
using System.Linq;

namespace SqlServerStandIn
{
    public static class StandInDatabase
    {
        static readonly object trinco = new object();
        static readonly List<KeyValuePair<string, DataTable>> fila = new List<KeyValuePair<string, DataTable>>();

        /// <summary>Answers the next query whose text contains fragment with table, once.</summary>
        public static void Queue(string fragment, DataTable table)
        {
            lock (trinco) fila.Add(new KeyValuePair<string, DataTable>(fragment, table));
        }

        static string Caminho(string chave)
        {
            string valor = ConfigurationManager.AppSettings[chave];
            return string.IsNullOrEmpty(valor) ? null : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, valor);
        }

        internal static DataTable Executar(DbCommand command)
        {
            lock (trinco)
            {
                string log = Caminho("StandInLog");
                if (log != null)
                {
                    string linha = command.CommandText.Replace("\r", " ").Replace("\n", " ");
                    foreach (DbParameter p in command.Parameters)
                        linha += " | " + p.ParameterName + "=" + (p.Value is DateTime d ? d.ToString("yyyy-MM-dd HH:mm:ss") : Convert.ToString(p.Value, CultureInfo.InvariantCulture));
                    Directory.CreateDirectory(Path.GetDirectoryName(log));
                    File.AppendAllText(log, linha + Environment.NewLine);
                }
                int i = fila.FindIndex(r => command.CommandText.Contains(r.Key));
                if (i >= 0)
                {
                    DataTable t = fila[i].Value;
                    fila.RemoveAt(i);
                    return t;
                }
                return DoFicheiro(command.CommandText);
            }
        }

        // The answers file: blocks separated by a blank line; a block is "-- fragment", a header line
        // of column names separated by ';', then its rows (an empty value is NULL).
        static DataTable DoFicheiro(string sql)
        {
            string ficheiro = Caminho("StandInRespostas");
            if (ficheiro == null || !File.Exists(ficheiro)) return null;
            List<string> blocos = File.ReadAllText(ficheiro).Replace("\r", "").Split(new[] { "\n\n" }, StringSplitOptions.RemoveEmptyEntries).ToList();
            for (int b = 0; b < blocos.Count; b++)
            {
                string[] linhas = blocos[b].Trim('\n').Split('\n');
                if (linhas.Length < 2 || !linhas[0].StartsWith("-- ") || !sql.Contains(linhas[0].Substring(3))) continue;
                DataTable t = new DataTable("Resposta");
                foreach (string coluna in linhas[1].Split(';')) t.Columns.Add(coluna);
                foreach (string linha in linhas.Skip(2))
                    t.Rows.Add(linha.Split(';').Select(v => v == "" ? (object)DBNull.Value : v).ToArray());
                blocos.RemoveAt(b);
                File.WriteAllText(ficheiro, string.Join("\n\n", blocos));
                return t;
            }
            return null;
        }
    }

    public sealed class StandInFactory : DbProviderFactory
    {
        public static readonly StandInFactory Instance = new StandInFactory();
        public override DbConnection CreateConnection() { return new StandInConnection(); }
        public override DbCommand CreateCommand() { return new StandInCommand(); }
        public override DbParameter CreateParameter() { return new StandInParameter(); }
        public override DbDataAdapter CreateDataAdapter() { return new StandInDataAdapter(); }
    }

    public sealed class StandInDataAdapter : DbDataAdapter { }

    public sealed class StandInConnection : DbConnection
    {
        ConnectionState estado = ConnectionState.Closed;
        public override string ConnectionString { get; set; }
        /// <summary>
        /// This stub always gives an empty name, whereas SqlConnection reports the database named
        /// in the connection string, or the current one once the connection is open.
        /// </summary>
        public override string Database { get { return ""; } }
        public override string DataSource { get { return "stand-in"; } }
        public override string ServerVersion { get { return "0"; } }
        public override ConnectionState State { get { return estado; } }
        /// <summary>
        /// Opening only flips the state in this stub, whereas SqlClient's SqlConnection.Open
        /// connects to the server and throws on an unreachable server or a bad connection string.
        /// </summary>
        public override void Open() { estado = ConnectionState.Open; }
        public override void Close() { estado = ConnectionState.Closed; }
        /// <summary>
        /// This stub ignores the call, whereas SqlConnection.ChangeDatabase switches the open
        /// connection to the named database.
        /// </summary>
        public override void ChangeDatabase(string databaseName) { }
        /// <summary>
        /// Transactions always throw NotSupportedException in this stub, whereas
        /// SqlConnection.BeginTransaction starts a transaction on the server.
        /// </summary>
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { throw new NotSupportedException(); }
        protected override DbCommand CreateDbCommand() { return new StandInCommand { Connection = this }; }
    }

    public sealed class StandInCommand : DbCommand
    {
        readonly StandInParameterCollection parametros = new StandInParameterCollection();
        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; }
        public override CommandType CommandType { get; set; }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }
        protected override DbConnection DbConnection { get; set; }
        protected override DbParameterCollection DbParameterCollection { get { return parametros; } }
        protected override DbTransaction DbTransaction { get; set; }
        /// <summary>
        /// This stub does nothing here, whereas SqlCommand.Cancel tries to stop a command that is
        /// running on the server.
        /// </summary>
        public override void Cancel() { }
        /// <summary>
        /// This stub does nothing here, whereas SqlCommand.Prepare creates a prepared version of
        /// the command on the server.
        /// </summary>
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() { return new StandInParameter(); }

        void Aberta()
        {
            if (Connection == null || Connection.State != ConnectionState.Open) throw new InvalidOperationException("The connection is not open.");
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            Aberta();
            return new DataTableReader(StandInDatabase.Executar(this) ?? new DataTable());
        }

        public override int ExecuteNonQuery()
        {
            Aberta();
            StandInDatabase.Executar(this);
            // This stub always returns 0, whereas SqlCommand.ExecuteNonQuery returns the rows
            // affected by INSERT, UPDATE or DELETE, and -1 for other statements.
            return 0;
        }

        public override object ExecuteScalar()
        {
            Aberta();
            DataTable t = StandInDatabase.Executar(this);
            return t != null && t.Rows.Count > 0 && t.Columns.Count > 0 ? t.Rows[0][0] : null;
        }
    }

    public sealed class StandInParameter : DbParameter
    {
        public override DbType DbType { get; set; }
        public override ParameterDirection Direction { get; set; }
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; }
        public override int Size { get; set; }
        public override string SourceColumn { get; set; }
        public override bool SourceColumnNullMapping { get; set; }
        public override object Value { get; set; }
        public override void ResetDbType() { }
    }

    public sealed class StandInParameterCollection : DbParameterCollection
    {
        readonly List<DbParameter> lista = new List<DbParameter>();
        public override int Count { get { return lista.Count; } }
        public override object SyncRoot { get { return lista; } }
        public override int Add(object value) { lista.Add((DbParameter)value); return lista.Count - 1; }
        public override void AddRange(Array values) { foreach (object v in values) Add(v); }
        public override void Clear() { lista.Clear(); }
        public override bool Contains(object value) { return lista.Contains((DbParameter)value); }
        public override bool Contains(string value) { return IndexOf(value) >= 0; }
        public override void CopyTo(Array array, int index) { ((System.Collections.ICollection)lista).CopyTo(array, index); }
        public override System.Collections.IEnumerator GetEnumerator() { return lista.GetEnumerator(); }
        public override int IndexOf(object value) { return lista.IndexOf((DbParameter)value); }
        public override int IndexOf(string parameterName) { return lista.FindIndex(p => p.ParameterName == parameterName); }
        public override void Insert(int index, object value) { lista.Insert(index, (DbParameter)value); }
        public override void Remove(object value) { lista.Remove((DbParameter)value); }
        public override void RemoveAt(int index) { lista.RemoveAt(index); }
        public override void RemoveAt(string parameterName) { lista.RemoveAt(IndexOf(parameterName)); }
        protected override DbParameter GetParameter(int index) { return lista[index]; }
        protected override DbParameter GetParameter(string parameterName) { return lista[IndexOf(parameterName)]; }
        protected override void SetParameter(int index, DbParameter value) { lista[index] = value; }
        protected override void SetParameter(string parameterName, DbParameter value) { lista[IndexOf(parameterName)] = value; }
    }
}
