/*
 * Exercises pontopessoal.aspx on the running site in two ways. Site.Answers writes the blocks that
 * database queries are answered with, and each block is keyed by a "-- fragment" of the query
 * text. Site.LogMark and Site.Log(mark) cut the SQL log down to what one request sent.
 * PontoPessoalTests checks the grid queries built from filters, view options and ordering, and
 * PunchRowTests works the numbered punch rows as employee 7 after signing in.
 */
using System;
using Xunit;

public class PontoPessoalTests
{
    const string Page = "pontopessoal.aspx";
    /// <summary>
    /// Answers the punch-count query with one day for employee 7 that has 3 punches.
    /// </summary>
    static readonly string MaxPontos3 = "-- AS MaxPontos From\nNumeroEmpregado;Data;MaxPontos\n7;2026-12-15;3";

    [Fact]
    public void FirstLoad_AsksForTodaysPunchCount_AndShowsThatThereAreNone()
    {
        int mark = Site.LogMark();
        Site site = new Site();
        site.Get(Page);
        // The first GET asks for the punch count, with no button pressed.
        Assert.Contains("Count(DataHora) AS MaxPontos", Site.Log(mark));
        // The date filter is today's date, formatted yyyy-MM-dd.
        Assert.Contains(" Ponto.Data >= '" + DateTime.Now.ToString("yyyy-MM-dd") + "'", Site.Log(mark));
        Assert.Contains("Não existem picagens registadas.", site.Html);
    }

    [Fact]
    public void WithPunches_TheGridQueryHasAColumnPerPunchRoundedUpToEven_AndThePageShowsTheRows()
    {
        Site site = new Site();
        site.Get(Page);
        // The answer's header fixes the grid columns. Because of the rounding the test expects, 3
        // punches give four punch columns, 01 to 04, and the fourth is left empty here.
        Site.Answers(MaxPontos3, "-- OrdemEntradaDia In ([01],[02],[03],[04])\nNúm;Nome;Data;01;02;03;04\n7;Ana Silva;2026-12-15;08:00;12:00;13:00;");
        int mark = Site.LogMark();
        // Posts the search button's name and value as a browser does when it is clicked.
        site.Post("btnPesquisar", "Pesquisar");
        // A max of 3 must yield the four columns [01] to [04] in the pivot, so an odd count is
        // rounded up to an even one.
        Assert.Contains("FOR OrdemEntradaDia In ([01],[02],[03],[04]) )", Site.Log(mark));
        Assert.Matches("<td>Ana Silva</td><td>2026-12-15</td><td>08:00</td><td>12:00</td><td>13:00</td>", site.Html);
        Assert.DoesNotContain("Não existem picagens registadas.", site.Html);
    }

    [Fact]
    public void TickingExtrasAndAbsences_SendsTheGridQueryOverExtrasAbsencesAndDaysProcessed()
    {
        Site site = new Site();
        site.Get(Page);
        Site.Answers(MaxPontos3, "-- MinutosE As Extras\nNúm;Nome;Data;01;02;03;04;Extras;Faltas\n7;Ana Silva;2026-12-15;08:00;12:00;13:00;;30;");
        int mark = Site.LogMark();
        // Ticking the box posts back on its own, so the grid is rebuilt without pressing
        // Pesquisar.
        site.Post("__EVENTTARGET", "ChkVisualizarExtraFaltas", "ChkVisualizarExtraFaltas", "on");
        string log = Site.Log(mark);
        // The query labels each punch column with two digits and takes Nome as Null. The name
        // shown on the page comes from the queued answer row.
        Assert.Contains("SELECT qryPontoRefCruzada.NumeroEmpregado As [Núm], Null As Nome, Cast(qryPontoRefCruzada.Data As Date) As Data, DiasProcEmpregado.DiadeSemana, qryPontoRefCruzada.[1] As [01]", log);
        Assert.Contains("qryPontoRefCruzada.[4] As [04], ", log);
        // Faltas comes from the absences view, and the employee number and date are repeated under
        // second names.
        Assert.Contains("qryPontoRefCruzadaFaltas.MinutosF As Faltas, qryPontoRefCruzada.NumeroEmpregado As NumeroEmpregado2, qryPontoRefCruzada.Data As Data2, 1 As Tipo FROM DiasProcEmpregado INNER JOIN", log);
        Assert.Contains("As qryPontoRefCruzadaExtras ON", log);
        Assert.Contains("<td>Ana Silva</td>", site.Html);
    }

    [Fact]
    public void AFilterNumberThatIsNoNumber_ShowsTheErrorInRed_AndAnEmptyGrid()
    {
        Site site = new Site();
        site.Get(Page);
        // "abc" in the filter-number box is no number. The red label begins "Erro: 0", and no grid
        // cell is rendered.
        site.Post("txtFiltro", "abc", "btnPesquisar", "Pesquisar");
        Assert.Matches("<span id=\"lblMsg\" style=\"color:Red;\">Erro: 0", site.Html);
        Assert.DoesNotContain("<td>", site.Html);
    }

    [Fact]
    public void ASavedFiltersPessoalLine_ReachesTheExtrasViewThroughTheEmployeeNumber()
    {
        Site site = new Site();
        site.Get(Page);
        // A saved line on a Pessoal field, whose value is written already quoted.
        string lines = "-- From OpcoesFiltrosLinhas\nLinha;Campo;Operador;Valor\n1;Pessoal.CentroCusto;=;'A'";
        // Seven copies of the filter-line block, then the punch count, are written as separate
        // blocks.
        Site.Answers(string.Join("\n\n", System.Linq.Enumerable.Repeat(lines, 7)), MaxPontos3);
        int mark = Site.LogMark();
        // Filter 5 is chosen and the extras view is ticked in the same post.
        site.Post("txtFiltro", "5", "__EVENTTARGET", "ChkVisualizarExtraFaltas", "ChkVisualizarExtraFaltas", "on");
        // The Pessoal condition becomes a subquery on employee number inside the punch query's
        // Where clause.
        Assert.Contains("Where (Ponto.Anulado = 0 Or Ponto.Manual Is Null) And  Ponto.NumeroEmpregado In (Select Pessoal.NumeroEmpregado From Pessoal Where Pessoal.CentroCusto = 'A' )", Site.Log(mark));
        // The same subquery filters the extras and absences grid through
        // qryPontoRefCruzada.NumeroEmpregado.
        Assert.Contains("WHERE  qryPontoRefCruzada.NumeroEmpregado In (Select Pessoal.NumeroEmpregado From Pessoal Where Pessoal.CentroCusto = 'A' )", Site.Log(mark));
    }

    [Fact]
    public void ASavedFilterOnTheDaysLastPunchNumber_StillTakesTheDayWithMostPunchesFirst()
    {
        Site site = new Site();
        site.Get(Page);
        string lines = "-- From OpcoesFiltrosLinhas\nLinha;Campo;Operador;Valor\n1;MaxOrdemEntradaDia;>;2";
        Site.Answers(string.Join("\n\n", System.Linq.Enumerable.Repeat(lines, 7)));
        int mark = Site.LogMark();
        site.Post("txtFiltro", "5", "btnPesquisar", "Pesquisar");
        // The condition on the day's last punch number is applied to the outer QPonto2 query. The
        // days are still ordered by MaxPontos descending, so the day with most punches comes
        // first.
        Assert.Contains(") As QPonto2 Where  MaxOrdemEntradaDia > 2  Order By  MaxPontos Desc", Site.Log(mark));
    }

    [Fact]
    public void ByWorkshopAndSchedule_OrdersTheGridQueryByWorkshopThenSchedule()
    {
        Site site = new Site();
        site.Get(Page);
        Site.Answers(MaxPontos3);
        int mark = Site.LogMark();
        // Option 3 of cboDiasPonto is picked through its own postback.
        site.Post("__EVENTTARGET", "cboDiasPonto", "cboDiasPonto", "3");
        // The pivot is wrapped in qryPontoOficinaHorario and ordered by workshop, then schedule,
        // then employee number and date.
        Assert.Contains("FOR OrdemEntradaDia In ([01],[02],[03],[04]) ) AS p ) As qryPontoOficinaHorario Order By [Oficina/Secção], [Horário], [Núm], Data", Site.Log(mark));
    }

    [Fact]
    public void ImportErrors_AreShownInTheirPanel_ToWhoMayReadThem()
    {
        Site site = new Site();
        // The three blocks answer, in turn, the check that an import error exists, the permission
        // count and the error rows.
        Site.Answers("-- Select Top 1 ErrosImportacaoExportacao.NumeroRegisto\nNumeroRegisto\n1", "-- From Permissoes\nN\n1",
            "-- Select * From ErrosImportacaoExportacao\nNumeroRegisto;Descricao\n1;linha errada");
        // The answers are written before the GET because the panel is filled on the page's first
        // load.
        site.Get(Page);
        Assert.Contains("Erros de importação:", site.Html);
        Assert.Contains("<td>linha errada</td>", site.Html);
    }
}

public class PunchRowTests
{
    static Site SignedIn()
    {
        Site site = new Site();
        // Posts employee number 7 to the sign-in page, which moves on to pontopessoal.
        site.SignIn("7");
        return site;
    }

    [Fact]
    public void DayForwardAcrossAMonthsEnd_AndBack()
    {
        Site site = SignedIn();
        // Click posts the image button's .x and .y coordinates with the given box values. One day
        // after 2026-11-30 rolls into December, to 2026-12-01.
        site.Click("btnDiaMaisDia5", "txtDataProcDia5", "2026-11-30");
        Assert.Equal("2026-12-01", site.Text("txtDataProcDia5"));
        // With no values given, the box is posted back as the page shows it, 2026-12-01.
        site.Click("btnDiaMenosDia5");
        Assert.Equal("2026-11-30", site.Text("txtDataProcDia5"));
    }

    [Fact]
    public void BeginChangeSave_UpdatesThatPunchAsAManualChange()
    {
        Site site = SignedIn();
        // Starting a change holds the punch as it is now: 08:00 on 2026-12-14.
        site.Click("btnAlterarRegistoDia6", "txtDataProcDia6", "2026-12-14", "txtDataDia6", "2026-12-14", "txtHoraDia6", "08:00");
        int mark = Site.LogMark();
        site.Click("btnGravarDia6", "txtHoraDia6", "08:15");
        // Only the hour is edited. The update finds the punch by the held 08:00 (@p5) among
        // punches not annulled, sets Manual to -6 and moves all three dates to 08:15.
        Assert.Contains("Update Ponto Set Ponto.Data=?, Ponto.DataHora=?, Ponto.DataHoraHorario=?, Ponto.Manual=-6 Where Ponto.NumeroEmpregado=? And Ponto.DataHoraHorario=? And Ponto.Anulado=0 | @p1=2026-12-14 00:00:00 | @p2=2026-12-14 08:15:00 | @p3=2026-12-14 08:15:00 | @p4=7 | @p5=2026-12-14 08:00:00", Site.Log(mark));
        // The day is then reloaded for that employee, and the old time no longer appears.
        Assert.Contains("Ponto.NumeroEmpregado =7 And Ponto.Data = '2026-12-14'", Site.Log(mark));
        Assert.DoesNotContain("2026-12-14 08:00", site.Html);
    }

    [Fact]
    public void SaveWithNoOriginal_InsertsANewManualPunch()
    {
        Site site = SignedIn();
        int mark = Site.LogMark();
        site.Click("btnGravarDia7", "txtDataDia7", "2026-12-14", "txtHoraDia7", "17:30");
        // With no change begun, saving inserts a new punch marked Manual -1. Its day order is one
        // more than the punches already stored for that day.
        Assert.Contains("Insert Into Ponto (NumeroEmpregado, Data, DataHora, DataHoraHorario, Manual, Anulado, OrdemEntradaDia) Select ?, ?, ?, ?, -1, 0, Count(*)+1 From Ponto Where Ponto.NumeroEmpregado=? And Ponto.Data=? | @p1=7 | @p2=2026-12-14 00:00:00 | @p3=2026-12-14 17:30:00", Site.Log(mark));
    }

    [Fact]
    public void Delete_AnnulsThePunchShown_AndClearsTheRow()
    {
        Site site = SignedIn();
        int mark = Site.LogMark();
        site.Click("btnEliminarDia8", "txtDataDia8", "2026-12-14", "txtHoraDia8", "12:00");
        // Deleting marks the punch at the shown date and time as annulled rather than removing it,
        // and the time box is emptied.
        Assert.Contains("Update Ponto Set Ponto.Anulado=-1 Where Ponto.NumeroEmpregado=? And Ponto.DataHoraHorario=? | @p1=7 | @p2=2026-12-14 12:00:00", Site.Log(mark));
        Assert.Equal("", site.Text("txtHoraDia8"));
    }

    [Fact]
    public void BeginChangeUndo_PutsTheOriginalBackInTheBoxes()
    {
        Site site = SignedIn();
        site.Click("btnAlterarRegistoDia5", "txtDataDia5", "2026-12-14", "txtHoraDia5", "08:00");
        // The boxes are changed to 2026-12-13 09:00 before undoing, and the values held when the
        // change began are expected back.
        site.Click("btnAnularAlteracaoDia5", "txtDataDia5", "2026-12-13", "txtHoraDia5", "09:00");
        Assert.Equal("2026-12-14", site.Text("txtDataDia5"));
        Assert.Equal("08:00", site.Text("txtHoraDia5"));
    }

    [Fact]
    public void SaveWithAnEmptyTime_ShowsTheErrorInRed_AndSendsNothing()
    {
        Site site = SignedIn();
        int mark = Site.LogMark();
        // An empty time fails before any statement is sent: the label shows "Erro: " in red, and
        // neither an insert nor an update is logged.
        site.Click("btnGravarDia5", "txtDataDia5", "2026-12-14", "txtHoraDia5", "");
        Assert.Matches("<span id=\"lblMsg\" style=\"color:Red;\">Erro: ", site.Html);
        Assert.DoesNotContain("Insert Into Ponto", Site.Log(mark));
        Assert.DoesNotContain("Update Ponto Set Ponto.", Site.Log(mark));
    }
}
