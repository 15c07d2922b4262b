/*
 * Stores report and page values in the current user's ASP.NET session, each under a fixed key that
 * starts with its class name. Relatorios.Guardar does all the writing for both classes, and each
 * Definir method only chooses the key.
 */
using System.Web;

namespace LordaVex
{
    /// <summary>What the report and export pages read: each value kept in the user's session.</summary>
    public static class Relatorios
    {
        /// <summary>
        /// Internal so Variaveis can share it. A later call with the same key replaces the earlier
        /// value in that session.
        /// </summary>
        internal static void Guardar(string chave, object valor)
        {
            // Outside a request, or with session state turned off, the value is dropped silently,
            // with no error.
            if (HttpContext.Current != null && HttpContext.Current.Session != null)
                HttpContext.Current.Session[chave] = valor;
        }

        public static void DefinirSQL(string sql) { Guardar("Relatorios.SQL", sql); }
        public static void DefinirSqlFiltro(string sql) { Guardar("Relatorios.SqlFiltro", sql); }
        public static void DefinirTitulo(string titulo) { Guardar("Relatorios.Titulo", titulo); }
        public static void DefinirSQLExportacao(string sql) { Guardar("Relatorios.SQLExportacao", sql); }
        public static void DefinirSQLExportacaoHeader(string cabecalho) { Guardar("Relatorios.SQLExportacaoHeader", cabecalho); }
        public static void DefinirSQLExportacaoWord(string sql) { Guardar("Relatorios.SQLExportacaoWord", sql); }
    }

    /// <summary>The page's values that other pages use, kept in the user's session.</summary>
    public static class Variaveis
    {
        public static void DefinirSQL(string sql) { Relatorios.Guardar("Variaveis.SQL", sql); }
        /// <summary>
        /// DateTime, int and bool values are stored boxed as object, so a reader must cast back to
        /// that same type.
        /// </summary>
        public static void DefinirDataInicioProcessamento(System.DateTime data) { Relatorios.Guardar("Variaveis.DataInicioProcessamento", data); }
        public static void DefinirCodigosFaltaCompensacao(string codigos) { Relatorios.Guardar("Variaveis.CodigosFaltaCompensacao", codigos); }
        public static void DefinirmaxPontosDia(int maxPontosDia) { Relatorios.Guardar("Variaveis.maxPontosDia", maxPontosDia); }
        public static void DefinirintFiltro(int filtro) { Relatorios.Guardar("Variaveis.intFiltro", filtro); }
        public static void DefinirOcultarExtrasFaltasWeb(bool ocultar) { Relatorios.Guardar("Variaveis.OcultarExtrasFaltasWeb", ocultar); }
    }
}
