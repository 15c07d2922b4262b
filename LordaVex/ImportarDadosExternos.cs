using System;
using System.Globalization;
using System.IO;
using LordaVex.DAL.OLEDB;

namespace LordaVex
{
    public static class ImportarDadosExternos
    {
        /// <summary>
        /// Imports the punches that an automatic task or a web service left in the folder of the
        /// PastaImportacao setting: one punch a line, "employee number;yyyy-MM-dd HH:mm;clock number".
        /// Each good line goes into Ponto, each bad one into ErrosImportacaoExportacao with intOpcao (the
        /// calling option); each file is removed once read. blnAutomatica: called on its own, at page load.
        /// </summary>
        public static void ImportarDadosExternos2(bool blnAutomatica, int intOpcao)
        {
            string pasta = FuncoesWeb.LerWebConfig("PastaImportacao");
            if (pasta == "") return;
            pasta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, pasta);
            if (!Directory.Exists(pasta)) return;
            foreach (string ficheiro in Directory.GetFiles(pasta))
            {
                string[] linhas = File.ReadAllLines(ficheiro);
                for (int n = 0; n < linhas.Length; n++)
                {
                    if (linhas[n].Trim() == "") continue;
                    string[] campos = linhas[n].Split(';');
                    long numero, relogio;
                    DateTime dataHora;
                    if (campos.Length == 3 && long.TryParse(campos[0].Trim(), out numero) && long.TryParse(campos[2].Trim(), out relogio)
                        && DateTime.TryParseExact(campos[1].Trim(), new[] { "yyyy-MM-dd HH:mm", "yyyy-MM-dd HH:mm:ss" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out dataHora))
                    {
                        LigacaoFastOLEDB.FastExecNonQuery("Insert Into Ponto (NumeroEmpregado, Data, DataHora, DataHoraHorario, Relogio, Anulado, OrdemEntradaDia) Select ?, ?, ?, ?, ?, 0, Count(*)+1 From Ponto Where Ponto.NumeroEmpregado=? And Ponto.Data=?",
                            numero, dataHora.Date, dataHora, dataHora, relogio, numero, dataHora.Date);
                    }
                    else
                    {
                        LigacaoFastOLEDB.FastExecNonQuery("Insert Into ErrosImportacaoExportacao (Opcao, Data, Ficheiro, Linha, Descricao) Values (?, ?, ?, ?, ?)",
                            intOpcao, DateTime.Now, Path.GetFileName(ficheiro), n + 1, linhas[n]);
                    }
                }
                File.Delete(ficheiro);
            }
        }
    }
}
