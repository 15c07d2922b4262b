/*
 * Lets the signed-in employee view and correct their own clock punches, one editing row per punch,
 * beside a grid that CarregaGrelha loads. Page_Load reads the hide-column settings from
 * web.config, writes the employee's cost centres into a label, and loads the grid. Each row has a
 * processing-day box with minus and plus buttons, date and time boxes, and buttons to start an
 * edit, save, delete and cancel, all routed to shared helpers. AlterarRegisto stores the punch's
 * current date and time in the row's original label, which is kept across postbacks in view state.
 * While that label is filled, Gravar updates the matching punch; when it is empty, Gravar inserts
 * a new one. Eliminar annuls a punch, AnularAlteracao restores the stored value, and every
 * database change ends with the grid reloaded for that day.
 */
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using System.Data.SqlClient;
using System.Net.Mail;
using System.Web.Configuration;
using System.Web.Services;

public partial class pontopessoal : System.Web.UI.Page
{
    private ImageButton _btnAnularAlteracaoDia4;
    protected virtual ImageButton btnAnularAlteracaoDia4
    {
        get { return _btnAnularAlteracaoDia4; }
        // The setter removes the handler from the old button before storing the new one, then adds
        // it to the new one. Replacing the control therefore moves the Click subscription: the old
        // button stays unwired and the handler is never attached twice. Every ImageButton property
        // below follows this pattern with its own handler.
        set
        {
            // The first assignment starts from null, and the assigned value may also be null, so
            // both sides are checked before touching Click.
            if (_btnAnularAlteracaoDia4 != null)
                _btnAnularAlteracaoDia4.Click -= btnAnularAlteracaoDia4_Click;
            _btnAnularAlteracaoDia4 = value;
            if (_btnAnularAlteracaoDia4 != null)
                _btnAnularAlteracaoDia4.Click += btnAnularAlteracaoDia4_Click;
        }
    }

    /// <summary>
    /// This label shows the day's value as it was before editing. The row's handlers below set its
    /// text.
    /// </summary>
    protected virtual Label lblDataHoraDiaOriginal4 { get; set; }

    protected virtual Label lblAlinhar4 { get; set; }

    protected virtual Label lblAlinhar4_2 { get; set; }

    protected virtual Panel pnlEditDiaSub1 { get; set; }

    // Dia 5
    private ImageButton _btnDiaMenosDia5;
    /// <summary>
    /// Row 5's minus button moves txtDataProcDia5 back one day through DiaMudar. Text that is not a
    /// valid date leaves the box unchanged.
    /// </summary>
    protected virtual ImageButton btnDiaMenosDia5
    {
        get { return _btnDiaMenosDia5; }
        set
        {
            if (_btnDiaMenosDia5 != null)
                _btnDiaMenosDia5.Click -= btnDiaMenosDia5_Click;
            _btnDiaMenosDia5 = value;
            if (_btnDiaMenosDia5 != null)
                _btnDiaMenosDia5.Click += btnDiaMenosDia5_Click;
        }
    }

    /// <summary>
    /// Processing day of row 5. Gravar and Eliminar use it as the punch's Ponto.Data; when it is
    /// not a valid yyyy-MM-dd value, they fall back to the date typed in txtDataDia5.
    /// </summary>
    protected virtual TextBox txtDataProcDia5 { get; set; }

    private ImageButton _btnDiaMaisDia5;
    protected virtual ImageButton btnDiaMaisDia5
    {
        get { return _btnDiaMaisDia5; }
        set
        {
            if (_btnDiaMaisDia5 != null)
                _btnDiaMaisDia5.Click -= btnDiaMaisDia5_Click;
            _btnDiaMaisDia5 = value;
            if (_btnDiaMaisDia5 != null)
                _btnDiaMaisDia5.Click += btnDiaMaisDia5_Click;
        }
    }

    /// <summary>
    /// Joined with txtHoraDia5 by a single space and parsed as "yyyy-MM-dd HH:mm". A date in this
    /// box with "08:30" in the time box gives that day at 08:30.
    /// </summary>
    protected virtual TextBox txtDataDia5 { get; set; }

    protected virtual TextBox txtHoraDia5 { get; set; }

    private ImageButton _btnAlterarRegistoDia5;
    /// <summary>
    /// Clicking this button copies the row's current date and time into lblDataHoraDiaOriginal5.
    /// That switches the next save from an insert to an update of the punch at that time.
    /// </summary>
    protected virtual ImageButton btnAlterarRegistoDia5
    {
        get { return _btnAlterarRegistoDia5; }
        set
        {
            if (_btnAlterarRegistoDia5 != null)
                _btnAlterarRegistoDia5.Click -= btnAlterarRegistoDia5_Click;
            _btnAlterarRegistoDia5 = value;
            if (_btnAlterarRegistoDia5 != null)
                _btnAlterarRegistoDia5.Click += btnAlterarRegistoDia5_Click;
        }
    }

    private ImageButton _btnGravarDia5;
    /// <summary>
    /// Saves row 5. It updates the punch that the original label points to, or inserts a new punch
    /// when the label is empty.
    /// </summary>
    protected virtual ImageButton btnGravarDia5
    {
        get { return _btnGravarDia5; }
        set
        {
            if (_btnGravarDia5 != null)
                _btnGravarDia5.Click -= btnGravarDia5_Click;
            _btnGravarDia5 = value;
            if (_btnGravarDia5 != null)
                _btnGravarDia5.Click += btnGravarDia5_Click;
        }
    }

    private ImageButton _btnEliminarDia5;
    /// <summary>
    /// This is the delete button for day 5. Its handler annuls the punch that the row shows.
    /// </summary>
    protected virtual ImageButton btnEliminarDia5
    {
        get { return _btnEliminarDia5; }
        set
        {
            if (_btnEliminarDia5 != null)
                _btnEliminarDia5.Click -= btnEliminarDia5_Click;
            _btnEliminarDia5 = value;
            if (_btnEliminarDia5 != null)
                _btnEliminarDia5.Click += btnEliminarDia5_Click;
        }
    }

    private ImageButton _btnAnularAlteracaoDia5;
    /// <summary>
    /// Cancels an edit in progress on row 5 by putting the stored date and time back into the
    /// boxes.
    /// </summary>
    protected virtual ImageButton btnAnularAlteracaoDia5
    {
        get { return _btnAnularAlteracaoDia5; }
        set
        {
            if (_btnAnularAlteracaoDia5 != null)
                _btnAnularAlteracaoDia5.Click -= btnAnularAlteracaoDia5_Click;
            _btnAnularAlteracaoDia5 = value;
            if (_btnAnularAlteracaoDia5 != null)
                _btnAnularAlteracaoDia5.Click += btnAnularAlteracaoDia5_Click;
        }
    }

    /// <summary>
    /// Empty means no edit is in progress on row 5. Otherwise it holds "date time" in the same
    /// format Gravar parses.
    /// </summary>
    protected virtual Label lblDataHoraDiaOriginal5 { get; set; }

    protected virtual Label lblAlinhar5 { get; set; }

    protected virtual Label lblAlinhar5_2 { get; set; }

    // Dia 6
    private ImageButton _btnDiaMenosDia6;
    /// <summary>
    /// Row 6 repeats row 5's layout with its own controls. Its handlers pass only row 6 controls,
    /// so its processing day and original label stay separate from other rows.
    /// </summary>
    protected virtual ImageButton btnDiaMenosDia6
    {
        get { return _btnDiaMenosDia6; }
        set
        {
            if (_btnDiaMenosDia6 != null)
                _btnDiaMenosDia6.Click -= btnDiaMenosDia6_Click;
            _btnDiaMenosDia6 = value;
            if (_btnDiaMenosDia6 != null)
                _btnDiaMenosDia6.Click += btnDiaMenosDia6_Click;
        }
    }

    protected virtual TextBox txtDataProcDia6 { get; set; }

    private ImageButton _btnDiaMaisDia6;
    protected virtual ImageButton btnDiaMaisDia6
    {
        get { return _btnDiaMaisDia6; }
        set
        {
            if (_btnDiaMaisDia6 != null)
                _btnDiaMaisDia6.Click -= btnDiaMaisDia6_Click;
            _btnDiaMaisDia6 = value;
            if (_btnDiaMaisDia6 != null)
                _btnDiaMaisDia6.Click += btnDiaMaisDia6_Click;
        }
    }

    protected virtual TextBox txtDataDia6 { get; set; }

    protected virtual TextBox txtHoraDia6 { get; set; }

    private ImageButton _btnAlterarRegistoDia6;
    protected virtual ImageButton btnAlterarRegistoDia6
    {
        get { return _btnAlterarRegistoDia6; }
        set
        {
            if (_btnAlterarRegistoDia6 != null)
                _btnAlterarRegistoDia6.Click -= btnAlterarRegistoDia6_Click;
            _btnAlterarRegistoDia6 = value;
            if (_btnAlterarRegistoDia6 != null)
                _btnAlterarRegistoDia6.Click += btnAlterarRegistoDia6_Click;
        }
    }

    private ImageButton _btnGravarDia6;
    protected virtual ImageButton btnGravarDia6
    {
        get { return _btnGravarDia6; }
        set
        {
            if (_btnGravarDia6 != null)
                _btnGravarDia6.Click -= btnGravarDia6_Click;
            _btnGravarDia6 = value;
            if (_btnGravarDia6 != null)
                _btnGravarDia6.Click += btnGravarDia6_Click;
        }
    }

    private ImageButton _btnEliminarDia6;
    /// <summary>
    /// Row 6's delete sets Anulado=-1 on the signed-in employee's punch whose DataHoraHorario
    /// equals the original label, or the typed date and time when no edit was started.
    /// </summary>
    protected virtual ImageButton btnEliminarDia6
    {
        get { return _btnEliminarDia6; }
        set
        {
            if (_btnEliminarDia6 != null)
                _btnEliminarDia6.Click -= btnEliminarDia6_Click;
            _btnEliminarDia6 = value;
            if (_btnEliminarDia6 != null)
                _btnEliminarDia6.Click += btnEliminarDia6_Click;
        }
    }

    private ImageButton _btnAnularAlteracaoDia6;
    protected virtual ImageButton btnAnularAlteracaoDia6
    {
        get { return _btnAnularAlteracaoDia6; }
        set
        {
            if (_btnAnularAlteracaoDia6 != null)
                _btnAnularAlteracaoDia6.Click -= btnAnularAlteracaoDia6_Click;
            _btnAnularAlteracaoDia6 = value;
            if (_btnAnularAlteracaoDia6 != null)
                _btnAnularAlteracaoDia6.Click += btnAnularAlteracaoDia6_Click;
        }
    }

    /// <summary>
    /// Same role as lblDataHoraDiaOriginal5, for row 6.
    /// </summary>
    protected virtual Label lblDataHoraDiaOriginal6 { get; set; }

    protected virtual Label lblAlinhar6 { get; set; }

    protected virtual Label lblAlinhar6_2 { get; set; }

    // Dia 7
    private ImageButton _btnDiaMenosDia7;
    /// <summary>
    /// Row 7 repeats the same controls and the same handler wiring as rows 5 and 6.
    /// </summary>
    protected virtual ImageButton btnDiaMenosDia7
    {
        get { return _btnDiaMenosDia7; }
        set
        {
            if (_btnDiaMenosDia7 != null)
                _btnDiaMenosDia7.Click -= btnDiaMenosDia7_Click;
            _btnDiaMenosDia7 = value;
            if (_btnDiaMenosDia7 != null)
                _btnDiaMenosDia7.Click += btnDiaMenosDia7_Click;
        }
    }

    protected virtual TextBox txtDataProcDia7 { get; set; }

    private ImageButton _btnDiaMaisDia7;
    protected virtual ImageButton btnDiaMaisDia7
    {
        get { return _btnDiaMaisDia7; }
        set
        {
            if (_btnDiaMaisDia7 != null)
                _btnDiaMaisDia7.Click -= btnDiaMaisDia7_Click;
            _btnDiaMaisDia7 = value;
            if (_btnDiaMaisDia7 != null)
                _btnDiaMaisDia7.Click += btnDiaMaisDia7_Click;
        }
    }

    protected virtual TextBox txtDataDia7 { get; set; }

    protected virtual TextBox txtHoraDia7 { get; set; }

    private ImageButton _btnAlterarRegistoDia7;
    protected virtual ImageButton btnAlterarRegistoDia7
    {
        get { return _btnAlterarRegistoDia7; }
        set
        {
            if (_btnAlterarRegistoDia7 != null)
                _btnAlterarRegistoDia7.Click -= btnAlterarRegistoDia7_Click;
            _btnAlterarRegistoDia7 = value;
            if (_btnAlterarRegistoDia7 != null)
                _btnAlterarRegistoDia7.Click += btnAlterarRegistoDia7_Click;
        }
    }

    private ImageButton _btnGravarDia7;
    protected virtual ImageButton btnGravarDia7
    {
        get { return _btnGravarDia7; }
        set
        {
            if (_btnGravarDia7 != null)
                _btnGravarDia7.Click -= btnGravarDia7_Click;
            _btnGravarDia7 = value;
            if (_btnGravarDia7 != null)
                _btnGravarDia7.Click += btnGravarDia7_Click;
        }
    }

    private ImageButton _btnEliminarDia7;
    protected virtual ImageButton btnEliminarDia7
    {
        get { return _btnEliminarDia7; }
        set
        {
            if (_btnEliminarDia7 != null)
                _btnEliminarDia7.Click -= btnEliminarDia7_Click;
            _btnEliminarDia7 = value;
            if (_btnEliminarDia7 != null)
                _btnEliminarDia7.Click += btnEliminarDia7_Click;
        }
    }

    private ImageButton _btnAnularAlteracaoDia7;
    protected virtual ImageButton btnAnularAlteracaoDia7
    {
        get { return _btnAnularAlteracaoDia7; }
        set
        {
            if (_btnAnularAlteracaoDia7 != null)
                _btnAnularAlteracaoDia7.Click -= btnAnularAlteracaoDia7_Click;
            _btnAnularAlteracaoDia7 = value;
            if (_btnAnularAlteracaoDia7 != null)
                _btnAnularAlteracaoDia7.Click += btnAnularAlteracaoDia7_Click;
        }
    }

    /// <summary>
    /// Same role as lblDataHoraDiaOriginal5, for row 7. Filling or clearing it decides whether the
    /// row's save updates or inserts.
    /// </summary>
    protected virtual Label lblDataHoraDiaOriginal7 { get; set; }

    protected virtual Label lblAlinhar7 { get; set; }

    protected virtual Label lblAlinhar7_2 { get; set; }

    // Dia 8
    private ImageButton _btnDiaMenosDia8;
    /// <summary>
    /// Row 8 repeats the same controls and handler wiring.
    /// </summary>
    protected virtual ImageButton btnDiaMenosDia8
    {
        get { return _btnDiaMenosDia8; }
        set
        {
            if (_btnDiaMenosDia8 != null)
                _btnDiaMenosDia8.Click -= btnDiaMenosDia8_Click;
            _btnDiaMenosDia8 = value;
            if (_btnDiaMenosDia8 != null)
                _btnDiaMenosDia8.Click += btnDiaMenosDia8_Click;
        }
    }

    protected virtual TextBox txtDataProcDia8 { get; set; }

    private ImageButton _btnDiaMaisDia8;
    protected virtual ImageButton btnDiaMaisDia8
    {
        get { return _btnDiaMaisDia8; }
        set
        {
            if (_btnDiaMaisDia8 != null)
                _btnDiaMaisDia8.Click -= btnDiaMaisDia8_Click;
            _btnDiaMaisDia8 = value;
            if (_btnDiaMaisDia8 != null)
                _btnDiaMaisDia8.Click += btnDiaMaisDia8_Click;
        }
    }

    protected virtual TextBox txtDataDia8 { get; set; }

    protected virtual TextBox txtHoraDia8 { get; set; }

    private ImageButton _btnAlterarRegistoDia8;
    protected virtual ImageButton btnAlterarRegistoDia8
    {
        get { return _btnAlterarRegistoDia8; }
        set
        {
            if (_btnAlterarRegistoDia8 != null)
                _btnAlterarRegistoDia8.Click -= btnAlterarRegistoDia8_Click;
            _btnAlterarRegistoDia8 = value;
            if (_btnAlterarRegistoDia8 != null)
                _btnAlterarRegistoDia8.Click += btnAlterarRegistoDia8_Click;
        }
    }

    private ImageButton _btnGravarDia8;
    protected virtual ImageButton btnGravarDia8
    {
        get { return _btnGravarDia8; }
        set
        {
            if (_btnGravarDia8 != null)
                _btnGravarDia8.Click -= btnGravarDia8_Click;
            _btnGravarDia8 = value;
            if (_btnGravarDia8 != null)
                _btnGravarDia8.Click += btnGravarDia8_Click;
        }
    }

    private ImageButton _btnEliminarDia8;
    protected virtual ImageButton btnEliminarDia8
    {
        get { return _btnEliminarDia8; }
        set
        {
            if (_btnEliminarDia8 != null)
                _btnEliminarDia8.Click -= btnEliminarDia8_Click;
            _btnEliminarDia8 = value;
            if (_btnEliminarDia8 != null)
                _btnEliminarDia8.Click += btnEliminarDia8_Click;
        }
    }

    private ImageButton _btnAnularAlteracaoDia8;
    protected virtual ImageButton btnAnularAlteracaoDia8
    {
        get { return _btnAnularAlteracaoDia8; }
        set
        {
            if (_btnAnularAlteracaoDia8 != null)
                _btnAnularAlteracaoDia8.Click -= btnAnularAlteracaoDia8_Click;
            _btnAnularAlteracaoDia8 = value;
            if (_btnAnularAlteracaoDia8 != null)
                _btnAnularAlteracaoDia8.Click += btnAnularAlteracaoDia8_Click;
        }
    }

    /// <summary>
    /// Same role as lblDataHoraDiaOriginal5, for row 8.
    /// </summary>
    protected virtual Label lblDataHoraDiaOriginal8 { get; set; }

    protected virtual Label lblAlinhar8 { get; set; }

    protected virtual Label lblAlinhar8_2 { get; set; }

    protected virtual Panel pnlEditDiaSub2 { get; set; }

    // Dia 9
    private ImageButton _btnDiaMenosDia9;
    /// <summary>
    /// Row 9's minus button shifts txtDataProcDia9 back one day.
    /// </summary>
    protected virtual ImageButton btnDiaMenosDia9
    {
        get { return _btnDiaMenosDia9; }
        set
        {
            if (_btnDiaMenosDia9 != null)
                _btnDiaMenosDia9.Click -= btnDiaMenosDia9_Click;
            _btnDiaMenosDia9 = value;
            if (_btnDiaMenosDia9 != null)
                _btnDiaMenosDia9.Click += btnDiaMenosDia9_Click;
        }
    }

    /// <summary>
    /// Processing day of row 9, stepped by DiaMudar in yyyy-MM-dd form.
    /// </summary>
    protected virtual TextBox txtDataProcDia9 { get; set; }

    // Fields that CarregaGrelha shares with the page's other methods
    string strSqlFiltroPublic = "";
    string strFiltroPessoalCentrosCusto = "";
    string strQryPontoRefCruzadaFaltas = "";
    string strQryPontoRefCruzadaExtras = "";
    string strQryPontoRefCruzadaSubsidios = "";
    int maxPontosDia;
    int NumColunas;
    int intOcultarExtrasFaltasWeb;

    // Days processed per employee, and the column of its day, that the grid's SQL joins
    const string TabelaDPE = "DiasProcEmpregado";
    const string TabelaDPEData = "Inicio";
    // The pivot's last punch column
    const int IndexFaltasExtrasConfirmacaoFalta = 20;
    // Object type of the time clocks (Objectos.TipoObjecto), and this page's option number
    const int OBJ_RELOGIOS = 1;
    const int intEsta_Opcao = 21;

    /// <summary>
    /// Every query in this page takes its employee number from login.NumeroEmpregado, including the
    /// cost-centre lookup, inserts, updates and annulments.
    /// </summary>
    LordaVex.Login login = new LordaVex.Login();
    LordaVex.Permissoes permissoes = new LordaVex.Permissoes();

    // Columns that the grid hides: the web.config setting of the same name without "bln"
    bool blnOcultarLocalizacao, blnOcultarLocalizacaoDescricao, blnOcultarNotas, blnOcultarHorario, blnOcultarOficina, blnOcultarCentroCusto, blnOcultarSaldo, blnOcultarAcumuladoBH;

    /// <summary>
    /// A setting is on only when its web.config value parses as a boolean true, for example "True"
    /// or "true". A value such as "1", "yes" or an empty string fails TryParse, so the column stays
    /// visible.
    /// </summary>
    static bool LerOpcao(string chave)
    {
        bool valor;
        return bool.TryParse(LordaVex.FuncoesWeb.LerWebConfig(chave), out valor) && valor;
    }

    /// <summary>
    /// On a postback this runs before the clicked button's handler, so the grid is loaded here
    /// first and then reloaded by Gravar or Eliminar after they change the database.
    /// </summary>
    protected void Page_Load(object sender, System.EventArgs e)
    {
        blnOcultarLocalizacao = LerOpcao("OcultarLocalizacao");
        blnOcultarLocalizacaoDescricao = LerOpcao("OcultarLocalizacaoDescricao");
        blnOcultarNotas = LerOpcao("OcultarNotas");
        blnOcultarHorario = LerOpcao("OcultarHorario");
        blnOcultarOficina = LerOpcao("OcultarOficina");
        blnOcultarCentroCusto = LerOpcao("OcultarCentroCusto");
        blnOcultarSaldo = LerOpcao("OcultarSaldo");
        blnOcultarAcumuladoBH = LerOpcao("OcultarAcumuladoBH");

        // the signed-in employee's cost centres, as an SQL list ('A','B')
        string strCentrosCusto = "";
        // The query is parameterised on the employee number, but each centre code is embedded in a
        // literal. Each embedded quote is doubled, so a code O'X becomes 'O''X' inside the list.
        foreach (System.Data.DataRow linha in LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecReader("Select PessoalCentrosCusto.CentroCusto From PessoalCentrosCusto Where PessoalCentrosCusto.NumeroEmpregado=?", login.NumeroEmpregado).Rows)
            strCentrosCusto = strCentrosCusto + (strCentrosCusto == "" ? "(" : ",") + "'" + System.Convert.ToString(linha[0]).Replace("'", "''") + "'";
        // One row X gives "('X')". With no rows the label becomes empty, not "()".
        lblPessoalCentrosCusto.Text = strCentrosCusto == "" ? "" : strCentrosCusto + ")";

        // Page_Load passes employee 0, the current time and IsPostBack/!IsPostBack. The row
        // handlers call with the signed-in employee, the saved day, true and false.
        CarregaGrelha(0, System.DateTime.Now, System.DateTime.MinValue, IsPostBack, !IsPostBack);
    }

    // Punch rows: each edits one punch of the signed-in employee; dates yyyy-MM-dd, times HH:mm
    void MostrarErro(string strMensagem)
    {
        // Every validation failure in the row handlers goes through here, which shows lblMsg in
        // red with an "Erro: " prefix.
        lblMsg.ForeColor = System.Drawing.Color.Red;
        lblMsg.Text = "Erro: " + strMensagem;
        lblMsg.Visible = true;
    }

    /// <summary>
    /// The text is trimmed first because DateTimeStyles.None rejects leading and trailing spaces.
    /// Parsing uses the invariant culture, so dates must always be written as the exact pattern,
    /// regardless of the server's regional settings.
    /// </summary>
    static bool LerData(string strTexto, string strFormato, out System.DateTime dtData)
    {
        return System.DateTime.TryParseExact(strTexto.Trim(), strFormato, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out dtData);
    }

    /// <summary>
    /// AddDays carries across month and year ends, so the last day of a month plus one becomes the
    /// first of the next.
    /// </summary>
    void DiaMudar(TextBox txtDataProc, int intDias)
    {
        System.DateTime dtDia;
        if (LerData(txtDataProc.Text, "yyyy-MM-dd", out dtDia))
            txtDataProc.Text = dtDia.AddDays(intDias).ToString("yyyy-MM-dd");
    }

    /// <summary>
    /// The pieces are trimmed and joined by exactly one space. This is the only separator that
    /// Gravar and Eliminar parse and that AnularAlteracao splits on.
    /// </summary>
    void AlterarRegisto(TextBox txtData, TextBox txtHora, Label lblOriginal)
    {
        lblOriginal.Text = txtData.Text.Trim() + " " + txtHora.Text.Trim();
    }

    /// <summary>
    /// Gravar saves the row: it validates the date and time, picks the processing day, then either
    /// updates the edited punch or inserts a new one. It clears the edit state and reloads the grid
    /// for that day.
    /// </summary>
    void Gravar(TextBox txtDataProc, TextBox txtData, TextBox txtHora, Label lblOriginal)
    {
        System.DateTime dtDataHora, dtDia, dtOriginal;
        // Date and time must parse together as "yyyy-MM-dd HH:mm". If they don't, nothing is
        // written and the row keeps its text and original label.
        if (!LerData(txtData.Text + " " + txtHora.Text, "yyyy-MM-dd HH:mm", out dtDataHora))
        {
            MostrarErro("data ou hora inválida.");
            return;
        }
        // An empty or invalid processing day falls back to the punch's own date, so Ponto.Data is
        // always set.
        if (!LerData(txtDataProc.Text, "yyyy-MM-dd", out dtDia))
            dtDia = dtDataHora.Date;

        // OLEDB binds "?" parameters by position, so the argument order here must follow the SQL.
        // The update matches on the old DataHoraHorario among non-annulled punches and sets
        // Manual=-6. The insert uses Manual=-1, and OrdemEntradaDia is the count of the employee's
        // rows for that day plus one: three existing rows give 4.
        if (LerData(lblOriginal.Text, "yyyy-MM-dd HH:mm", out dtOriginal))
            LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery("Update Ponto Set Ponto.Data=?, Ponto.DataHora=?, Ponto.DataHoraHorario=?, Ponto.Manual=-6 Where Ponto.NumeroEmpregado=? And Ponto.DataHoraHorario=? And Ponto.Anulado=0",
                dtDia, dtDataHora, dtDataHora, login.NumeroEmpregado, dtOriginal);
        else
            LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery("Insert Into Ponto (NumeroEmpregado, Data, DataHora, DataHoraHorario, Manual, Anulado, OrdemEntradaDia) Select ?, ?, ?, ?, -1, 0, Count(*)+1 From Ponto Where Ponto.NumeroEmpregado=? And Ponto.Data=?",
                login.NumeroEmpregado, dtDia, dtDataHora, dtDataHora, login.NumeroEmpregado, dtDia);

        // Clearing the label ends the edit, so a further save on this row inserts instead of
        // updating again.
        lblOriginal.Text = "";
        // The reload targets the processing day, so the grid shows the day the punch was filed
        // under.
        CarregaGrelha(login.NumeroEmpregado, dtDia, System.DateTime.MinValue, true, false);
    }

    /// <summary>
    /// Eliminar annuls a punch instead of deleting the row, then empties the row and reloads the
    /// grid.
    /// </summary>
    void Eliminar(TextBox txtDataProc, TextBox txtData, TextBox txtHora, Label lblOriginal)
    {
        System.DateTime dtDataHora, dtDia;
        // The original label wins when an edit is in progress, so the punch as stored is annulled
        // even if the boxes were already changed.
        if (!LerData(lblOriginal.Text != "" ? lblOriginal.Text : txtData.Text + " " + txtHora.Text, "yyyy-MM-dd HH:mm", out dtDataHora))
        {
            MostrarErro("data ou hora inválida.");
            return;
        }
        if (!LerData(txtDataProc.Text, "yyyy-MM-dd", out dtDia))
            dtDia = dtDataHora.Date;

        // The match uses DataHoraHorario and the employee only, so every row of that employee at
        // that exact minute is marked Anulado=-1.
        LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery("Update Ponto Set Ponto.Anulado=-1 Where Ponto.NumeroEmpregado=? And Ponto.DataHoraHorario=?", login.NumeroEmpregado, dtDataHora);

        // The boxes and the label are emptied so the row no longer shows the annulled punch and a
        // later save starts a new one.
        txtData.Text = "";
        txtHora.Text = "";
        lblOriginal.Text = "";
        CarregaGrelha(login.NumeroEmpregado, dtDia, System.DateTime.MinValue, true, false);
    }

    /// <summary>
    /// AnularAlteracao does nothing when no edit was started, because the label is then empty.
    /// </summary>
    void AnularAlteracao(TextBox txtData, TextBox txtHora, Label lblOriginal)
    {
        if (lblOriginal.Text == "")
            return;
        // The label text has the form "date time". The part before the space goes back to the date
        // box and the part after it, such as "08:30", goes back to the time box.
        txtData.Text = lblOriginal.Text.Split(' ')[0];
        txtHora.Text = lblOriginal.Text.Split(' ')[1];
        lblOriginal.Text = "";
    }

    /// <summary>
    /// Row 4 wires only its cancel button here. It restores txtDataDia4 and txtHoraDia4 from
    /// lblDataHoraDiaOriginal4.
    /// </summary>
    protected void btnAnularAlteracaoDia4_Click(object sender, ImageClickEventArgs e) { AnularAlteracao(txtDataDia4, txtHoraDia4, lblDataHoraDiaOriginal4); }

    /// <summary>
    /// Each row's handlers pass that row's own boxes and label. A wrong number here would make one
    /// row's button edit another row's punch.
    /// </summary>
    protected void btnDiaMenosDia5_Click(object sender, ImageClickEventArgs e) { DiaMudar(txtDataProcDia5, -1); }
    protected void btnDiaMaisDia5_Click(object sender, ImageClickEventArgs e) { DiaMudar(txtDataProcDia5, 1); }
    protected void btnAlterarRegistoDia5_Click(object sender, ImageClickEventArgs e) { AlterarRegisto(txtDataDia5, txtHoraDia5, lblDataHoraDiaOriginal5); }
    protected void btnGravarDia5_Click(object sender, ImageClickEventArgs e) { Gravar(txtDataProcDia5, txtDataDia5, txtHoraDia5, lblDataHoraDiaOriginal5); }
    protected void btnEliminarDia5_Click(object sender, ImageClickEventArgs e) { Eliminar(txtDataProcDia5, txtDataDia5, txtHoraDia5, lblDataHoraDiaOriginal5); }
    protected void btnAnularAlteracaoDia5_Click(object sender, ImageClickEventArgs e) { AnularAlteracao(txtDataDia5, txtHoraDia5, lblDataHoraDiaOriginal5); }

    /// <summary>
    /// Row 6 handlers, identical in shape to row 5.
    /// </summary>
    protected void btnDiaMenosDia6_Click(object sender, ImageClickEventArgs e) { DiaMudar(txtDataProcDia6, -1); }
    protected void btnDiaMaisDia6_Click(object sender, ImageClickEventArgs e) { DiaMudar(txtDataProcDia6, 1); }
    protected void btnAlterarRegistoDia6_Click(object sender, ImageClickEventArgs e) { AlterarRegisto(txtDataDia6, txtHoraDia6, lblDataHoraDiaOriginal6); }
    protected void btnGravarDia6_Click(object sender, ImageClickEventArgs e) { Gravar(txtDataProcDia6, txtDataDia6, txtHoraDia6, lblDataHoraDiaOriginal6); }
    protected void btnEliminarDia6_Click(object sender, ImageClickEventArgs e) { Eliminar(txtDataProcDia6, txtDataDia6, txtHoraDia6, lblDataHoraDiaOriginal6); }
    protected void btnAnularAlteracaoDia6_Click(object sender, ImageClickEventArgs e) { AnularAlteracao(txtDataDia6, txtHoraDia6, lblDataHoraDiaOriginal6); }

    protected void btnDiaMenosDia7_Click(object sender, ImageClickEventArgs e) { DiaMudar(txtDataProcDia7, -1); }
    protected void btnDiaMaisDia7_Click(object sender, ImageClickEventArgs e) { DiaMudar(txtDataProcDia7, 1); }
    protected void btnAlterarRegistoDia7_Click(object sender, ImageClickEventArgs e) { AlterarRegisto(txtDataDia7, txtHoraDia7, lblDataHoraDiaOriginal7); }
    protected void btnGravarDia7_Click(object sender, ImageClickEventArgs e) { Gravar(txtDataProcDia7, txtDataDia7, txtHoraDia7, lblDataHoraDiaOriginal7); }
    protected void btnEliminarDia7_Click(object sender, ImageClickEventArgs e) { Eliminar(txtDataProcDia7, txtDataDia7, txtHoraDia7, lblDataHoraDiaOriginal7); }
    protected void btnAnularAlteracaoDia7_Click(object sender, ImageClickEventArgs e) { AnularAlteracao(txtDataDia7, txtHoraDia7, lblDataHoraDiaOriginal7); }

    protected void btnDiaMenosDia8_Click(object sender, ImageClickEventArgs e) { DiaMudar(txtDataProcDia8, -1); }
    protected void btnDiaMaisDia8_Click(object sender, ImageClickEventArgs e) { DiaMudar(txtDataProcDia8, 1); }
    protected void btnAlterarRegistoDia8_Click(object sender, ImageClickEventArgs e) { AlterarRegisto(txtDataDia8, txtHoraDia8, lblDataHoraDiaOriginal8); }
    protected void btnGravarDia8_Click(object sender, ImageClickEventArgs e) { Gravar(txtDataProcDia8, txtDataDia8, txtHoraDia8, lblDataHoraDiaOriginal8); }
    protected void btnEliminarDia8_Click(object sender, ImageClickEventArgs e) { Eliminar(txtDataProcDia8, txtDataDia8, txtHoraDia8, lblDataHoraDiaOriginal8); }
    protected void btnAnularAlteracaoDia8_Click(object sender, ImageClickEventArgs e) { AnularAlteracao(txtDataDia8, txtHoraDia8, lblDataHoraDiaOriginal8); }

    /// <summary>
    /// Row 9 only steps its processing day back here.
    /// </summary>
    protected void btnDiaMenosDia9_Click(object sender, ImageClickEventArgs e) { DiaMudar(txtDataProcDia9, -1); }
}
