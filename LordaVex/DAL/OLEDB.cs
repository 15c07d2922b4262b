using System.Data;
using System.Data.Common;

namespace LordaVex.DAL.OLEDB
{
    /// <summary>
    /// A connection to the database of the ConnStr setting, through the ADO.NET provider whose invariant
    /// name the ProviderName setting gives. The page sets DataAdapter.SelectCommand.CommandText and fills.
    /// </summary>
    public class LigacaoOLEDB
    {
        public DbDataAdapter DataAdapter { get; private set; }

        public LigacaoOLEDB()
        {
            DataAdapter = Fabrica().CreateDataAdapter();
            DataAdapter.SelectCommand = NovaLigacao().CreateCommand();
        }

        internal static DbProviderFactory Fabrica()
        {
            return DbProviderFactories.GetFactory(FuncoesWeb.LerWebConfig("ProviderName"));
        }

        internal static DbConnection NovaLigacao()
        {
            DbConnection ligacao = Fabrica().CreateConnection();
            ligacao.ConnectionString = FuncoesWeb.LerWebConfig("ConnStr");
            return ligacao;
        }
    }

    /// <summary>
    /// Runs one statement on a connection of its own, opened and closed for it. The values, if any, are
    /// passed as positional parameters (?) of the statement.
    /// </summary>
    public static class LigacaoFastOLEDB
    {
        static DbCommand Comando(DbConnection ligacao, string sql, object[] valores)
        {
            DbCommand comando = ligacao.CreateCommand();
            comando.CommandText = sql;
            for (int i = 0; i < valores.Length; i++)
            {
                DbParameter parametro = comando.CreateParameter();
                parametro.ParameterName = "@p" + (i + 1);
                parametro.Value = valores[i] ?? System.DBNull.Value;
                comando.Parameters.Add(parametro);
            }
            ligacao.Open();
            return comando;
        }

        public static object FastExecScalar(string sql, params object[] valores)
        {
            using (DbConnection ligacao = LigacaoOLEDB.NovaLigacao())
                return Comando(ligacao, sql, valores).ExecuteScalar();
        }

        public static int FastExecNonQuery(string sql, params object[] valores)
        {
            using (DbConnection ligacao = LigacaoOLEDB.NovaLigacao())
                return Comando(ligacao, sql, valores).ExecuteNonQuery();
        }

        public static DataTable FastExecReader(string sql, params object[] valores)
        {
            DataTable tabela = new DataTable();
            using (DbConnection ligacao = LigacaoOLEDB.NovaLigacao())
            using (DbDataReader leitor = Comando(ligacao, sql, valores).ExecuteReader())
                tabela.Load(leitor);
            return tabela;
        }
    }
}
