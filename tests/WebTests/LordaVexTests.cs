/*
 * Calls FuncoesWeb, ImportarDadosExternos and Permissoes in-process. StandInDatabase.Queue
 * supplies the tables each query gets back, keyed by a piece of the query text. sql.log in the
 * base directory holds each statement sent, with its ? placeholders followed by " | @pN=value"
 * pairs. The tests assert on those pairs to check the parameters as well as the SQL.
 */
using System;
using System.Data;
using System.IO;
using LordaVex;
using SqlServerStandIn;
using Xunit;

/// <summary>The LordaVex library in-process, on the database stand-in (tables queued by the tests).</summary>
public class LordaVexTests
{
    /// <summary>
    /// Columns.Add(string) makes every column a string column, so the ints given in the rows are
    /// stored as text.
    /// </summary>
    static DataTable Table(string columns, params object[][] rows)
    {
        DataTable t = new DataTable();
        foreach (string c in columns.Split(';')) t.Columns.Add(c);
        foreach (object[] r in rows) t.Rows.Add(r);
        return t;
    }

    static string Log()
    {
        string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql.log");
        // Gives "" before anything has been logged, so a mark taken from it starts at 0.
        return File.Exists(path) ? File.ReadAllText(path) : "";
    }

    static void QueueFilterLines()
    {
        StandInDatabase.Queue("From OpcoesFiltrosLinhas", Table("Linha;Campo;Operador;Valor",
            new object[] { 1, "Ponto.Data", ">=", "2026-12-01" },
            new object[] { 2, "Ponto.Relogio", "=", "3" },
            new object[] { 3, "Pessoal.NumeroEmpregado", "=", "7" },
            new object[] { 4, "Ponto.Data", "<=", "2026-12-31" }));
    }

    [Fact]
    public void CriaFiltro2_SplitsTheNamedFieldsIntoTheRef_AndATypedValueReplacesTheSavedOne()
    {
        QueueFilterLines();
        string[,] typed = new string[7, 3];
        typed[3, 0] = "9";
        string clocks = "";
        string filter = FuncoesWeb.CriaFiltro2(5, typed, "Relogio, MaxOrdemEntradaDia", ref clocks);
        Assert.Equal(" Ponto.Data >= #2026-12-01#  And  Pessoal.NumeroEmpregado = 9  And  Ponto.Data <= #2026-12-31# ", filter);
        Assert.Equal(" Ponto.Relogio = 3 ", clocks);
    }

    [Fact]
    public void CriaFiltro2_WithoutLinesGivesEmptyStrings()
    {
        // Starts non-empty to show that the ref is reset to "" and not left as it was.
        string clocks = "x";
        Assert.Equal("", FuncoesWeb.CriaFiltro2(6, new string[7, 3], "Relogio", ref clocks));
        Assert.Equal("", clocks);
    }

    [Fact]
    public void LerFiltro_GivesTheFiltersDateRange_ATypedDateTakingPrecedence()
    {
        QueueFilterLines();
        StandInDatabase.Queue("OpcoesFiltros.Descricao", Table("Descricao", new object[] { "Dezembro" }));
        string[,] typed = new string[7, 3];
        typed[4, 1] = "2026-12-20";
        Assert.Equal("5;Dezembro;2026-12-01;2026-12-20", FuncoesWeb.lerFiltro(5, typed));
    }

    [Fact]
    public void StrTran_ReplacesAllWithZeros_OrFromAnOccurrenceForACount()
    {
        Assert.Equal("'a' And 'b' And 'c'", FuncoesWeb.StrTran("#a# And #b# And #c#", "#", "'", 0, 0));
        // Start 2 and count 2 replace the 2nd and 3rd "#" (after a and before b) and leave the 1st
        // and 4th: "#a' And 'b# And #c#".
        Assert.Equal("#a' And 'b# And #c#", FuncoesWeb.StrTran("#a# And #b# And #c#", "#", "'", 2, 2));
    }

    [Fact]
    public void TemCampo_AsksTheCatalogue()
    {
        StandInDatabase.Queue("INFORMATION_SCHEMA.COLUMNS", Table("N", new object[] { 1 }));
        Assert.True(FuncoesWeb.TemCampo("Ponto", "IdObjecto"));
        Assert.Contains("Select Count(*) From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME=? And COLUMN_NAME=? | @p1=Ponto | @p2=IdObjecto", Log());
        // After the first call, no other table is queued for this query, and the test expects
        // false.
        Assert.False(FuncoesWeb.TemCampo("Ponto", "Nada"));
    }

    [Fact]
    public void ImportarDadosExternos2_InsertsTheGoodLine_RecordsTheBadOne_AndRemovesTheFile()
    {
        string folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "importar");
        Directory.CreateDirectory(folder);
        string file = Path.Combine(folder, "picagens.txt");
        File.WriteAllLines(file, new[] { "7;2026-12-14 08:01;3", "sete;ontem;3" });
        // Records the log length now, so the substring below holds only this import's statements.
        int mark = Log().Length;
        ImportarDadosExternos.ImportarDadosExternos2(true, 21);
        string log = Log().Substring(mark);
        // The Data parameter is the day at midnight, while DataHora and DataHoraHorario both carry
        // the punch time. OrdemEntradaDia becomes one more than that employee's punches already
        // stored for the day.
        Assert.Contains("Insert Into Ponto (NumeroEmpregado, Data, DataHora, DataHoraHorario, Relogio, Anulado, OrdemEntradaDia) Select ?, ?, ?, ?, ?, 0, Count(*)+1 From Ponto Where Ponto.NumeroEmpregado=? And Ponto.Data=? | @p1=7 | @p2=2026-12-14 00:00:00 | @p3=2026-12-14 08:01:00 | @p4=2026-12-14 08:01:00 | @p5=3", log);
        // Option 21 and the file name come from the call and the file. @p4 is the 1-based number
        // of the bad line and @p5 its raw text. The date is matched loosely because it is taken at
        // import time.
        Assert.Matches(@"Insert Into ErrosImportacaoExportacao \(Opcao, Data, Ficheiro, Linha, Descricao\) Values \(\?, \?, \?, \?, \?\) \| @p1=21 \| @p2=[0-9: -]+ \| @p3=picagens.txt \| @p4=2 \| @p5=sete;ontem;3", log);
        Assert.False(File.Exists(file));
    }

    [Fact]
    public void VerificaPermissao_IsZeroForAnEmployeeWithoutTheRight()
    {
        StandInDatabase.Queue("From Permissoes", Table("N", new object[] { 0 }));
        Assert.Equal(0, new Permissoes().VerificaPermissao(86, "Ler"));
        // The expected parameters are 0 first, then option 86 and action "Ler" as passed.
        Assert.Contains("Permissoes.Opcao=? And Permissoes.Accao=? | @p1=0 | @p2=86 | @p3=Ler", Log());
    }
}
