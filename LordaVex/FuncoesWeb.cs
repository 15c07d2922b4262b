using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Linq;
using LordaVex.DAL.OLEDB;
using Microsoft.VisualBasic;

namespace LordaVex
{
    public static class FuncoesWeb
    {
        /// <summary>The appSettings value of chave, "" when absent.</summary>
        public static string LerWebConfig(string chave)
        {
            return ConfigurationManager.AppSettings[chave] ?? "";
        }

        /// <summary>Whether tabela has the column campo, from the database's catalogue.</summary>
        public static bool TemCampo(string tabela, string campo)
        {
            object n = LigacaoFastOLEDB.FastExecScalar("Select Count(*) From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME=? And COLUMN_NAME=?", tabela, campo);
            return Conversion.Val(Convert.ToString(n)) > 0;
        }

        /// <summary>The first value of campo in tabela where condicao (SQL of the caller), else omissao.</summary>
        public static string LerCampoTabela(string tabela, string campo, string condicao, string omissao)
        {
            object valor = LigacaoFastOLEDB.FastExecScalar("Select Top 1 " + campo + " From " + tabela + " Where " + condicao);
            return valor == null || valor is DBNull ? omissao : Convert.ToString(valor);
        }

        /// <summary>
        /// Replaces procurar by substituir from its occurrence number inicio on, quantidade times;
        /// 0 means from the first occurrence, and all of them.
        /// </summary>
        public static string StrTran(string texto, string procurar, string substituir, int inicio, int quantidade)
        {
            if (string.IsNullOrEmpty(texto) || string.IsNullOrEmpty(procurar)) return texto;
            System.Text.StringBuilder resultado = new System.Text.StringBuilder();
            int posicao = 0, ocorrencia = 0, feitas = 0, achada;
            while ((achada = texto.IndexOf(procurar, posicao, StringComparison.Ordinal)) >= 0)
            {
                ocorrencia++;
                resultado.Append(texto, posicao, achada - posicao);
                bool trocar = ocorrencia >= inicio && (quantidade == 0 || feitas < quantidade);
                resultado.Append(trocar ? substituir : procurar);
                if (trocar) feitas++;
                posicao = achada + procurar.Length;
            }
            return resultado.Append(texto, posicao, texto.Length - posicao).ToString();
        }

        /// <summary>
        /// The lines (field, operator, value) of saved filter number filtro, with the value typed for line n
        /// (valores[n,0], or the date valores[n,1]) in place of the saved one; dates between '#'.
        /// </summary>
        static List<string[]> LinhasFiltro(int filtro, string[,] valores)
        {
            List<string[]> linhas = new List<string[]>();
            DataTable tabela = LigacaoFastOLEDB.FastExecReader("Select OpcoesFiltrosLinhas.Linha, OpcoesFiltrosLinhas.Campo, OpcoesFiltrosLinhas.Operador, OpcoesFiltrosLinhas.Valor From OpcoesFiltrosLinhas Where OpcoesFiltrosLinhas.Filtro=? Order By OpcoesFiltrosLinhas.Linha", filtro);
            foreach (DataRow linha in tabela.Rows)
            {
                int n = (int)Conversion.Val(Convert.ToString(linha["Linha"]));
                string valor = Convert.ToString(linha["Valor"]);
                if (valores != null && n >= 1 && n < valores.GetLength(0))
                {
                    if (!string.IsNullOrEmpty(valores[n, 0])) valor = valores[n, 0];
                    else if (!string.IsNullOrEmpty(valores[n, 1])) valor = valores[n, 1];
                }
                if (!valor.StartsWith("#") && Information.IsDate(valor) && Conversion.Val(valor).ToString() != valor.Trim())
                    valor = "#" + Convert.ToDateTime(valor).ToString("yyyy-MM-dd") + "#";
                linhas.Add(new[] { Convert.ToString(linha["Campo"]), Convert.ToString(linha["Operador"]), valor });
            }
            return linhas;
        }

        /// <summary>
        /// The SQL condition of saved filter number filtro: its lines " Campo Operador Valor " joined with
        /// " And ". Lines whose field is named in campos (a comma-separated list) go, joined the same way,
        /// into filtroCampos instead.
        /// </summary>
        public static string CriaFiltro2(int filtro, string[,] valores, string campos, ref string filtroCampos)
        {
            string[] nomes = campos.Split(',').Select(c => c.Trim()).Where(c => c != "").ToArray();
            List<string> resultado = new List<string>(), separadas = new List<string>();
            foreach (string[] linha in LinhasFiltro(filtro, valores))
            {
                string campo = linha[0].Substring(linha[0].LastIndexOf('.') + 1);
                (nomes.Contains(campo) ? separadas : resultado).Add(" " + linha[0] + " " + linha[1] + " " + linha[2] + " ");
            }
            filtroCampos = string.Join(" And ", separadas);
            return string.Join(" And ", resultado);
        }

        /// <summary>"number;description;start;end": the filter's date range on the punch date, "" where it sets none.</summary>
        public static string lerFiltro(int filtro, string[,] valores)
        {
            string inicio = "", fim = "";
            foreach (string[] linha in LinhasFiltro(filtro, valores))
            {
                if (linha[0] != "Ponto.Data" && linha[0] != "Data") continue;
                string data = linha[2].Trim('#', '\'');
                if (linha[1].StartsWith(">") || linha[1] == "=") inicio = data;
                if (linha[1].StartsWith("<") || linha[1] == "=") fim = data;
            }
            object descricao = LigacaoFastOLEDB.FastExecScalar("Select OpcoesFiltros.Descricao From OpcoesFiltros Where OpcoesFiltros.Filtro=?", filtro);
            return filtro + ";" + Convert.ToString(descricao) + ";" + inicio + ";" + fim;
        }

        /// <summary>Absences (TipoHora 1) per employee and day within condicao, minutes totalled.</summary>
        public static string qryPontoRefCruzadaFaltas(string condicao)
        {
            return "SELECT HorasEmpregado.NumeroEmpregado As NumeroEmpregadoF, HorasEmpregado.Data As DataF, Min(HorasEmpregado.CodigoFalta) As CodigoFalta, Sum(HorasEmpregado.Minutos) As MinutosF FROM HorasEmpregado WHERE HorasEmpregado.TipoHora=1 And " + condicao + " GROUP BY HorasEmpregado.NumeroEmpregado, HorasEmpregado.Data";
        }

        /// <summary>Extra hours (TipoHora 2) per employee and day within condicao, minutes totalled.</summary>
        public static string qryPontoRefCruzadaExtras(string condicao)
        {
            return "SELECT HorasEmpregado.NumeroEmpregado As NumeroEmpregadoE, HorasEmpregado.Data As DataE, Sum(HorasEmpregado.Minutos) As MinutosE FROM HorasEmpregado WHERE HorasEmpregado.TipoHora=2 And " + condicao + " GROUP BY HorasEmpregado.NumeroEmpregado, HorasEmpregado.Data";
        }

        /// <summary>The subsidies of table Subsidios, as the column names [S_code].</summary>
        public static List<string> ColunasSubsidios()
        {
            return LigacaoFastOLEDB.FastExecReader("Select Subsidios.Subsidio From Subsidios Order By Subsidios.Subsidio").Rows.Cast<DataRow>().Select(r => "[S_" + Convert.ToString(r[0]) + "]").ToList();
        }

        /// <summary>Subsidies (TipoHora 3, HorasEmpregado.Subsidio) per employee and day within condicao: one column [S_code] each, minutes totalled.</summary>
        public static string qryPontoRefCruzadaSubsidios(string condicao)
        {
            string sql = "SELECT HorasEmpregado.NumeroEmpregado As NumeroEmpregadoS, HorasEmpregado.Data As DataS, 'S_' + Cast(HorasEmpregado.Subsidio As varchar(20)) As Subsidio, HorasEmpregado.Minutos FROM HorasEmpregado WHERE HorasEmpregado.TipoHora=3 And " + condicao;
            List<string> colunas = ColunasSubsidios();
            if (colunas.Count == 0)
                return "SELECT NumeroEmpregadoS, DataS FROM (" + sql + ") As s GROUP BY NumeroEmpregadoS, DataS";
            return "SELECT * FROM (" + sql + ") As s PIVOT (Sum(Minutos) FOR Subsidio In (" + string.Join(",", colunas) + ")) As p";
        }

        /// <summary>Deletes the unconfirmed absence and extra-hour records dated after the leaving date of employees who have left.</summary>
        public static void EliminarFaltasExtrasNaoConfirmadasEmpregadosDemitidos()
        {
            LigacaoFastOLEDB.FastExecNonQuery("Delete From HorasEmpregado Where HorasEmpregado.TipoHora In (1,2) And (HorasEmpregado.Confirmado=0 Or HorasEmpregado.Confirmado Is Null) And Exists (Select Pessoal.NumeroEmpregado From Pessoal Where Pessoal.NumeroEmpregado=HorasEmpregado.NumeroEmpregado And HorasEmpregado.Data > Pessoal.DataDemissao)");
        }
    }
}
