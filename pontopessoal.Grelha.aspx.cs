/*
 * Builds, runs and binds the personal time-clock grid (grdDados) from punch rows in Ponto, and
 * assembles the matching report and export SQL. CarregaGrelha first runs on-the-fly schema
 * additions and data preparation, then turns the saved filter (txtFiltro plus six value/date
 * boxes) into several filter strings. It runs a max-punches query to size the punch columns, then
 * builds one of two query families: a cross-tab view with extras, faltas and subsidies (fed by
 * lercamposSql and AlterarFiltroPessoal), or a punches-only PIVOT. In both, day rows are unioned
 * with saldo and totals rows keyed by NumeroEmpregado2, Data2 and Tipo. Page members such as
 * strSqlFiltroPublic, maxPontosDia and strFiltroPessoalCentrosCusto carry state between steps.
 * Results also go to Relatorios and Variaveis for exports and later calculations.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using LordaVex.DAL.OLEDB;

public partial class pontopessoal : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
	/// <summary>
	/// The mode comes from lngNumeroEmpregado. 0 uses the saved filter in txtFiltro. A value of 1
	/// or more shows that employee on dtDatahora. -1 produces an empty grid, because the queries
	/// ask for employee 0. -2 shows people whose Nome contains "Definido", from dtDatahora up to
	/// dtDataFim. blnFiltroPorOmissao forces mode 0 and enables the 12-month cap on the saved
	/// dates. The method returns early after binding an empty grid, after a forced reload, or when
	/// the permission checks allow no rows.
	/// </summary>
	void CarregaGrelha(long lngNumeroEmpregado, DateTime dtDatahora, DateTime dtDataFim, bool blnPesquisar, bool blnFiltroPorOmissao)
	{
		bool blnOcultarExtrasFaltasWeb;
		bool blnACL;
		DataTable dtbMaxPontos = new DataTable();
		DataTable dtbPonto = new DataTable();
		DateTime dtaDataInicio = new DateTime();
		DateTime dtaDataFim = new DateTime();
		DateTime dtaDataInicio1 = new DateTime();
		DateTime dtaDataFim1 = new DateTime();
		DateTime dtDataInicioProcessamento = new DateTime();
		string strcpos;
		string strDelimitadorData;
		string strFiltroVazio;
		string strAcrescentarfiltroFaltas;
		// Rows 1 to 6 receive the text of the six value and date boxes (column 0 is the value,
		// column 1 the date). Row 0 and column 2 are left null here. The array is then passed to
		// every CriaFiltro2 and lerFiltro call.
		string[,] strFiltro = new string[7, 3];
		int intC;
		long numRows;
		// This is a progress marker. It is raised at each stage (1–16) and printed in the catch
		// block as "Erro: 0N", so a failure can be placed in the stage that was running.
		int intFiltro = 0;
		int i = 0;
		// TipoHora value whose FixaTiposHora.Meses is read below. That number ends up in i, which
		// later decides whether saldo anterior rows are built.
		int intPeriodicidadeHorasPositivas = 6;
		// Used only at the end, where its DataAdapter fills dtbPonto from the final grid query.
		// All other queries go through the static FastExec helpers.
		LordaVex.DAL.OLEDB.LigacaoOLEDB cligacao = new LordaVex.DAL.OLEDB.LigacaoOLEDB();

		string strSqlPonto = "";
		string strConsulta = "";
		string strSQLExportar = "";
		string strSQLExportarHeader = "";
		string strSQLExportarWord = "";
		string strSQLExportacaoTotais = "";
		string strSQLExportacaoWordTotais = "";
		string strSqlTotais = "";
		string strSqlTotaisExportar = "";
		string strSqlSaldoAnterior = "";
		string strSqlGrelha = "";
		string strcamposhtml = "";
		string strSqlSelectPlusDPE;
		string strCamposSelect = "";
		string strCamposSelectAux = "";
		string strCamposGrelha = "";
		string strCamposGrelhaExportar = "";
		string strCamposHeaderExportar = "";
		string strcamposgrelhatotais = "";
		string strCamposPivot = "";
		string strCamposPivotTotais = "";
		string strSaldoAnterior = "";
		string strSaldoAnteriorHoras = "";
		string strOrdenacao;
		string strcentrocusto1, strOficina, strHorario, strLocalizacao;
		string strCentrosCusto;
		string strCodigosFaltaCompensacao = "";
		string strDataInicioFecho;
		string strFiltroLido = "";
		string strFiltroControloExtras;
		string strFiltroPessoal = "";
		string strFiltroPessoalPonto;
		string strFiltroMaxOrdemEntradaDia = "";
		string strFiltroPontosNulos = "";
		string strFiltroPicagens = "";
		string strFiltroManual = "";
		string strFiltroRelogios;
		string strFiltroRelogiosSub;
		string strFiltroTotais;
		string strFiltroAuxiliar = "";
		string strFiltroFaltas = "";
		string strqryHorasEmpregado = "";
		string strqryHorasEmpregadoSaldos = "";
		string strqryHorasSaldos = "";
		string strqryPontoRefCruzada;
		string strqryPontoPivot;
		string strqryPontoRefCruzadaHorasEmpregado = "";
		string strqryTotais = "";
		try
		{
			// Periodicidade de compensação do horário em falta
			if (LordaVex.FuncoesWeb.TemCampo("FixaTiposHora", "Meses"))
			{
				// Val of an empty or non-numeric result is 0. So when no row matches, the label
				// shows 0 and i stays 0. i is not assigned anywhere else, and later "i == 1" is
				// the only switch for the saldo anterior rows.
				strcpos = "Select FixaTiposHora.Meses From FixaTiposHora Where FixaTiposHora.TipoHora=" + intPeriodicidadeHorasPositivas.ToString();
				i = (int)System.Math.Round(Conversion.Val(Operators.ConcatenateObject(LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecScalar(strcpos), "")));
				lblPeriodicidadeCompensacao.Text = i.ToString();
			}

			// Concatenating the scalar with "" turns an empty result into text that can be
			// compared with "". The error panel is filled only when at least one import error row
			// exists and permission 86 grants "Ler".
			if (Conversions.ToString(Operators.ConcatenateObject(LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecScalar("Select Top 1 ErrosImportacaoExportacao.NumeroRegisto From ErrosImportacaoExportacao"), "")) != "")
			{
				if (permissoes.VerificaPermissao(86, "Ler") != 0)
				{
					pnlErrosProcessamento.Visible = true;
					CarregaGrelhaErrosProcessamento();
				}
			}

			// Obtém a descrição do objecto pelo numero do relógio
			if (!LordaVex.FuncoesWeb.TemCampo("Ponto", "IdObjecto"))
			{
				// On-the-fly schema addition. The TemCampo check means the ALTER only runs while
				// the column is absent, so later loads skip it. The same pattern repeats below for
				// KmViaturaPropria, Activa, ExtraFerias and DataBloqueio.
				strcpos = "ALTER TABLE Ponto Add IdObjecto Int Null;";
				numRows = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery(strcpos);
			}

			// Fills Ponto.IdObjecto unless both location flags hide it. Each clock object that has
			// a Numero stamps its IdObjecto on the punches from the clock with that number. For
			// example, an object with IdObjecto 15 and Numero 3 sets 15 on every punch with
			// Relogio 3. Only rows whose IdObjecto is still null are touched, so values set
			// earlier are kept.
			if (!blnOcultarLocalizacao | !blnOcultarLocalizacaoDescricao)
			{
				strcpos = "Select Objectos.IdObjecto, Objectos.Numero From Objectos Where Objectos.TipoObjecto=" + Conversions.ToString(OBJ_RELOGIOS) + " And Not Objectos.Numero Is Null";
				dtbMaxPontos = LigacaoFastOLEDB.FastExecReader(strcpos);

				for (intC = 0; intC <= dtbMaxPontos.Rows.Count - 1; intC++)
				{
					strcpos = "Update Ponto Set Ponto.IdObjecto=" + dtbMaxPontos.Rows[intC]["IdObjecto"] + " Where Ponto.Relogio=" + dtbMaxPontos.Rows[intC]["Numero"] + " And Ponto.IdObjecto Is Null";
					numRows = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery(strcpos);
				}
				// dtbMaxPontos is reused as a scratch table for several unrelated queries in this
				// method. It is emptied after each use.
				dtbMaxPontos.Clear();
			}

			// KmViaturaPropria
			if (!LordaVex.FuncoesWeb.TemCampo("HorasEmpregado", "KmViaturaPropria"))
			{
				strcpos = "ALTER TABLE HorasEmpregado Add KmViaturaPropria Int Null;";
				numRows = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery(strcpos);
			}

			//JUSTIFICAÇÃO EXTRAS
			if (!LordaVex.FuncoesWeb.TemCampo("JustificacaoExtras", "Activa"))
			{
				// Existing justifications are set to -1, the same value this code writes for a
				// checked option. This way rows that existed before the column was added are not
				// left null.
				strcpos = "ALTER TABLE JustificacaoExtras Add Activa SmallInt Null;";
				numRows = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery(strcpos);
				strcpos = "Update JustificacaoExtras Set JustificacaoExtras.Activa=-1 Where JustificacaoExtras.Activa Is Null";
				numRows = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery(strcpos);
			}

			// retirar registos de faltas/extras nos dias em que os empregados organicamente ja nao pertencem ao nosso sistema
			LordaVex.FuncoesWeb.EliminarFaltasExtrasNaoConfirmadasEmpregadosDemitidos();

			// ler a importação do ponto na altura que carrega a página, caso a importação seja feita por uma tarefa automática, ou através de WS
			LordaVex.ImportarDadosExternos.ImportarDadosExternos2(true, intEsta_Opcao);

			// SQLServer: ignorar verificação de extras nas férias
			if (Strings.InStr(LordaVex.FuncoesWeb.LerWebConfig("ConnStr"), "sqloledb") != 0 && !LordaVex.FuncoesWeb.TemCampo("SisConfiguracaoGeral", "ExtraFerias"))
			{
				// Added only on SQL Server connections, which are recognised here by "sqloledb" in
				// the ConnStr setting.
				strcpos = "ALTER TABLE SisConfiguracaoGeral Add ExtraFerias smallint Null;";
				numRows = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery(strcpos);
			}

			// Campo para Bloquear uma determinada Importação
			if (!LordaVex.FuncoesWeb.TemCampo("MesesAberturaFecho", "DataBloqueio"))
			{
				strcpos = "ALTER TABLE MesesAberturaFecho Add DataBloqueio DateTime Null;";
				numRows = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery(strcpos);
			}

			// A default-filter load always runs in saved-filter mode, whatever employee number was
			// passed in.
			if (blnFiltroPorOmissao)
				lngNumeroEmpregado = 0;

			// The checkbox and the flag are inverted: checked means extras and faltas are shown,
			// so the hide flag is 0. intOcultarExtrasFaltasWeb is a page member, and
			// blnOcultarExtrasFaltasWeb is its local boolean copy.
			if (ChkVisualizarExtraFaltas.Checked)
				intOcultarExtrasFaltasWeb = 0;
			else
				intOcultarExtrasFaltasWeb = 1;
			blnOcultarExtrasFaltasWeb = intOcultarExtrasFaltasWeb != 0;

			// The label gets the flag before the filter step below may force it to true. So it can
			// differ from the value later passed to Variaveis.DefinirOcultarExtrasFaltasWeb.
			lblOcultarExtrasFaltasWeb.Text = blnOcultarExtrasFaltasWeb.ToString();

			// ACL pelos centros de custo do utilizador
			blnACL = !string.IsNullOrEmpty(LordaVex.FuncoesWeb.LerCampoTabela("PessoalCentrosCusto", "CentroCusto", "NumeroEmpregado=" + Conversions.ToString(login.NumeroEmpregado), "")) & !permissoes.Pessoal;

			// O select de picagens no intervalo e obter o máx de entradas do dia
			strSqlPonto = "SELECT Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora";

			// Date literal delimiter for the filters built below: a quote on SQL Server, '#'
			// otherwise. Many queries further down write their dates with quotes directly, in
			// yyyy-MM-dd form.
			if (Strings.InStr(LordaVex.FuncoesWeb.LerWebConfig("ConnStr"), "sqloledb") != 0)
				strDelimitadorData = "'";
			else
				strDelimitadorData = "#";

			strFiltroRelogios = "";

			// The saved filter is read only in mode 0 and only when a filter number is present. In
			// the other modes, strSqlFiltroPublic is overwritten further down.
			if (lngNumeroEmpregado == 0)
			{
				// strSqlFiltroPublic is a page member, not a local. It is cleared so that text
				// from an earlier call (including the recursive clearing call) does not leak into
				// this one.
				strSqlFiltroPublic = "";
				strFiltroRelogios = "";

				if (txtFiltro.Text != "")
				{
					// Copies the six value and date boxes into rows 1–6, the layout that
					// CriaFiltro2 and lerFiltro receive.
					strFiltro[1, 0] = txtFiltroValor1.Text;
					strFiltro[1, 1] = txtFiltroData1.Text;
					strFiltro[2, 0] = txtFiltroValor2.Text;
					strFiltro[2, 1] = txtFiltroData2.Text;
					strFiltro[3, 0] = txtFiltroValor3.Text;
					strFiltro[3, 1] = txtFiltroData3.Text;
					strFiltro[4, 0] = txtFiltroValor4.Text;
					strFiltro[4, 1] = txtFiltroData4.Text;
					strFiltro[5, 0] = txtFiltroValor5.Text;
					strFiltro[5, 1] = txtFiltroData5.Text;
					strFiltro[6, 0] = txtFiltroValor6.Text;
					strFiltro[6, 1] = txtFiltroData6.Text;

					// Each call names one field. Its ref argument receives that field's condition
					// on its own. The three are kept apart because each is applied at a different
					// stage: MaxOrdemEntradaDia after the per-day aggregation, Relogio as the
					// clock filter, and Manual inside the cross-tab source.
					LordaVex.FuncoesWeb.CriaFiltro2(Conversions.ToInteger(txtFiltro.Text), strFiltro, "MaxOrdemEntradaDia", ref strFiltroMaxOrdemEntradaDia);
					LordaVex.FuncoesWeb.CriaFiltro2(Conversions.ToInteger(txtFiltro.Text), strFiltro, "Relogio", ref strFiltroRelogios);
					LordaVex.FuncoesWeb.CriaFiltro2(Conversions.ToInteger(txtFiltro.Text), strFiltro, "Manual", ref strFiltroManual);

					// para não contar com as faltas
					if (!blnOcultarExtrasFaltasWeb)
					{
						strFiltroVazio = "";
						// The return value becomes the main filter. The ref output goes to
						// strFiltroVazio, which is reset before each call and discarded. The field
						// list differs only by Manual, which is also listed when extras and faltas
						// are shown.
						strSqlFiltroPublic = LordaVex.FuncoesWeb.CriaFiltro2(Conversions.ToInteger(txtFiltro.Text), strFiltro, "Relogio, MaxOrdemEntradaDia, Manual", ref strFiltroVazio);
					}
					else
					{
						strFiltroVazio = "";
						strSqlFiltroPublic = LordaVex.FuncoesWeb.CriaFiltro2(Conversions.ToInteger(txtFiltro.Text), strFiltro, "Relogio, MaxOrdemEntradaDia", ref strFiltroVazio);
					}

					// para contar com as faltas
					strFiltroVazio = "";
					// Filter for the punches of the max-punches query. Its field list always
					// includes Relogio, MaxOrdemEntradaDia and JustificacaoExtra, whatever the
					// view flag.
					strFiltroPicagens = LordaVex.FuncoesWeb.CriaFiltro2(Conversions.ToInteger(txtFiltro.Text), strFiltro, "Relogio, MaxOrdemEntradaDia, JustificacaoExtra", ref strFiltroVazio);

					// WEB não mostrar registos inválidos na navegação
					if (strFiltroMaxOrdemEntradaDia != "" | Strings.InStr(strSqlFiltroPublic, "TimeValue(") != 0)
						blnOcultarExtrasFaltasWeb = true;

					strFiltroVazio = "";
					// The field list depends on the flag just (possibly) changed. With the extras
					// view, Relogio and Manual are also passed.
					strFiltroPessoal = LordaVex.FuncoesWeb.CriaFiltro2(Conversions.ToInteger(txtFiltro.Text), strFiltro, !blnOcultarExtrasFaltasWeb ? "Relogio, RegistosDia, Horario, DiadeSemana, MaxOrdemEntradaDia, JustificacaoExtra, Manual" : "RegistosDia, Horario, DiadeSemana, MaxOrdemEntradaDia, JustificacaoExtra", ref strFiltroVazio);

					// No SQLServer
					if (strFiltroRelogios != "" && Strings.InStr(LordaVex.FuncoesWeb.LerWebConfig("ConnStr"), "sqloledb") != 0)
						strFiltroRelogios = LordaVex.FuncoesWeb.StrTran(strFiltroRelogios, "#", "'", 0, 0);

					// Inside this block, " Pessoal.NumeroEmpregado " is renamed to the Ponto
					// column in the three filters. The surrounding spaces make only the whole
					// field name match. The dates come from lerFiltro's ';'-separated text, where
					// field 2 is the start and field 3 the end. An empty field leaves the date at
					// DateTime.MinValue, which is replaced below by the open period start or by
					// now.
					if (!string.IsNullOrEmpty(strSqlFiltroPublic))
					{
						//Limitar as datas da pesquisa com o intervalo de fecho
						strSqlFiltroPublic = LordaVex.FuncoesWeb.StrTran(strSqlFiltroPublic, " Pessoal.NumeroEmpregado ", " Ponto.NumeroEmpregado ", 0, 0);
						if (Strings.InStr(LordaVex.FuncoesWeb.LerWebConfig("ConnStr"), "sqloledb") != 0)
							strSqlFiltroPublic = LordaVex.FuncoesWeb.StrTran(strSqlFiltroPublic, "#", "'", 0, 0);

						strFiltroPicagens = LordaVex.FuncoesWeb.StrTran(strFiltroPicagens, " Pessoal.NumeroEmpregado ", " Ponto.NumeroEmpregado ", 0, 0);
						if (Strings.InStr(LordaVex.FuncoesWeb.LerWebConfig("ConnStr"), "sqloledb") != 0)
							strFiltroPicagens = LordaVex.FuncoesWeb.StrTran(strFiltroPicagens, "#", "'", 0, 0);

						strFiltroPessoal = LordaVex.FuncoesWeb.StrTran(strFiltroPessoal, " Pessoal.NumeroEmpregado ", " Ponto.NumeroEmpregado ", 0, 0);
						if (Strings.InStr(LordaVex.FuncoesWeb.LerWebConfig("ConnStr"), "sqloledb") != 0)
							strFiltroPessoal = LordaVex.FuncoesWeb.StrTran(strFiltroPessoal, "#", "'", 0, 0);

						strFiltroLido = LordaVex.FuncoesWeb.lerFiltro(Conversions.ToInteger(txtFiltro.Text), strFiltro);
						if (strFiltroLido.Split(';')[2] != "")
							dtaDataInicio = Conversions.ToDate(strFiltroLido.Split(';')[2]);

						if (strFiltroLido.Split(';')[3] != "")
							dtaDataFim = Conversions.ToDate(strFiltroLido.Split(';')[3]);

						// The labels show DateTime.MinValue as text when the saved filter has no
						// date, rather than staying blank.
						if (strFiltroLido.Split(';')[2] != "")
							lblDataInicio.Text = strFiltroLido.Split(';')[2];
						else
							lblDataInicio.Text = Conversions.ToString(DateTime.MinValue);

						if (strFiltroLido.Split(';')[3] != "")
							lblDataFim.Text = strFiltroLido.Split(';')[3];
						else
							lblDataFim.Text = Conversions.ToString(DateTime.MinValue);
					}

					// primeira vez usa o dia inicial do fecho de ponto
					if (blnFiltroPorOmissao & strFiltroLido != "")
					{
						// Only on a default load: missing dates count as now. DateDiff in months
						// counts calendar month boundaries, so a start in January and an end in
						// March of the next year gives 14. Because that is more than 12, the range
						// collapses to today and both filters gain a today-only condition.
						// dtaDataInicio and dtaDataFim are not changed here, only the SQL text.
						if (strFiltroLido.Split(';')[2] != "")
							dtaDataInicio1 = Conversions.ToDate(strFiltroLido.Split(';')[2]);
						else
							dtaDataInicio1 = DateTime.Now;

						if (strFiltroLido.Split(';')[3] != "")
							dtaDataFim1 = Conversions.ToDate(strFiltroLido.Split(';')[3]);
						else
							dtaDataFim1 = DateTime.Now;

						if (DateAndTime.DateDiff(DateInterval.Month, dtaDataInicio1, dtaDataFim1) > 12)
						{
							dtaDataInicio1 = DateTime.Now;
							dtaDataFim1 = DateTime.Now;

							strSqlFiltroPublic = strSqlFiltroPublic + " And Ponto.Data >= '" + dtaDataInicio1.ToString("yyy-MM-dd") + "' And Ponto.Data <= '" + dtaDataFim1.ToString("yyy-MM-dd") + "'";
							strFiltroPicagens = strFiltroPicagens + " And Ponto.Data >= '" + dtaDataInicio1.ToString("yyy-MM-dd") + "' And Ponto.Data <= '" + dtaDataFim1.ToString("yyy-MM-dd") + "'";
						}
					}

					// Both exact spellings of TimeValue(...) on DataHoraHorario are rewritten to
					// Cast(... As Time) in the main filter and the punches filter. Any other
					// TimeValue form is left as it is.
					strSqlFiltroPublic = strSqlFiltroPublic.Replace("TimeValue(Ponto.DataHoraHorario)", "Cast(Ponto.DataHoraHorario As Time)");
					strSqlFiltroPublic = strSqlFiltroPublic.Replace("TimeValue(DataHoraHorario)", "Cast(DataHoraHorario As Time)");

					strFiltroPicagens = strFiltroPicagens.Replace("TimeValue(Ponto.DataHoraHorario)", "Cast(Ponto.DataHoraHorario As Time)");
					strFiltroPicagens = strFiltroPicagens.Replace("TimeValue(DataHoraHorario)", "Cast(DataHoraHorario As Time)");

					// When DiasProcEmpregado has Horario1, " Horario " becomes " Horario1 ". The
					// spaces around the name keep similar names such as Horario2 from being
					// changed.
					if (LordaVex.FuncoesWeb.TemCampo("DiasProcEmpregado", "Horario1"))
					{
						strSqlFiltroPublic = strSqlFiltroPublic.Replace(" Horario ", " Horario1 ");
						strFiltroPicagens = strFiltroPicagens.Replace(" Horario ", " Horario1 ");
					}

					// Shows the final saved-filter SQL on the page, after all the rewrites above.
					lblSqlFiltro.Text = strSqlFiltroPublic;
				}
			}

			// colocar a visualização de faltas se o filtro nao for válido para compensaçoes
			if (Strings.InStr(strSqlFiltroPublic, "RegistosDia IN (0,1") != 0 && Conversions.ToDouble(cboDiasPonto.SelectedValue) != 1)
			{
				// A "RegistosDia IN (0,1" filter with the day combo set to anything other than 1
				// forces the extras view and combo value 1. Both choices are saved in
				// OpcoesFiltrosLinhasValores for this filter and session user, with -1 for checked
				// and 0 for unchecked. cboDiasPontoActualizar then calls CarregaGrelha again in
				// mode 0. On that call the combo is already 1, so this branch does not repeat; the
				// outer call simply returns.
				ChkVisualizarExtraFaltas.Checked = true;
				cboDiasPonto.SelectedValue = "1";

				strAcrescentarfiltroFaltas = "Update OpcoesFiltrosLinhasValores Set OpcoesFiltrosLinhasValores.DiasPonto = " + Conversions.ToString(Conversion.Val(cboDiasPonto.SelectedValue)) + " Where OpcoesFiltrosLinhasValores.Filtro = " + Conversions.ToString(Conversion.Val(txtFiltro.Text)) + " And OpcoesFiltrosLinhasValores.NumeroEmpregado=" + System.Web.HttpContext.Current.Session["NumeroEmpregado"];
				numRows = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery(strAcrescentarfiltroFaltas);
				strAcrescentarfiltroFaltas = "Update OpcoesFiltrosLinhasValores Set OpcoesFiltrosLinhasValores.VisualizarExtraFaltas = " + (ChkVisualizarExtraFaltas.Checked ? -1 : 0) + " Where OpcoesFiltrosLinhasValores.Filtro = " + Conversions.ToString(Conversion.Val(txtFiltro.Text)) + " And OpcoesFiltrosLinhasValores.NumeroEmpregado=" + System.Web.HttpContext.Current.Session["NumeroEmpregado"];
				numRows = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecNonQuery(strAcrescentarfiltroFaltas);

				this.cboDiasPontoActualizar((int)System.Math.Round(Conversion.Val(cboDiasPonto.SelectedValue)));
				return;
			}

			// Início do período de pontos é definido no fecho de pontos
			strDataInicioFecho = Conversions.ToString(Operators.ConcatenateObject(LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecScalar("Select Top 1 MesesAberturaFecho.DataInicio From MesesAberturaFecho Where MesesAberturaFecho.Situacao=1 Order By MesesAberturaFecho.DataInicio"), ""));

			// Without a start date, the period starts at the earliest MesesAberturaFecho row with
			// Situacao 1. If there is none, the start stays at DateTime.MinValue.
			if (dtaDataInicio == DateTime.MinValue && strDataInicioFecho != "")
				dtaDataInicio = Conversions.ToDate(strDataInicioFecho);

			// nos filtros sem data, usa-se a data actual
			if (dtaDataFim == DateTime.MinValue)
				dtaDataFim = DateTime.Now;

			// These extra columns are selected only when the filter mentions them. The TabelaDPE
			// join below is added under the same tests, and the GROUP BY clauses further down must
			// list exactly these columns.
			if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0)
				strSqlPonto = strSqlPonto + ", " + TabelaDPE + ".RegistosDia";

			// Horario1 is tested first because "Horario" is also found inside "Horario1". The
			// alias "As Horario" lets later clauses refer to Horario in both cases.
			if (Strings.InStr(strSqlFiltroPublic, "Horario1") != 0)
			{
				strSqlPonto = strSqlPonto + ", " + TabelaDPE + ".Horario1 As Horario";
			}
			else if (Strings.InStr(strSqlFiltroPublic, "Horario") != 0)
			{
				strSqlPonto = strSqlPonto + ", " + TabelaDPE + ".Horario";
			}

			if (Strings.InStr(strSqlFiltroPublic, "DiadeSemana") != 0)
				strSqlPonto = strSqlPonto + ", " + TabelaDPE + ".DiadeSemana";

			// OrdemEntradaDia is needed when the outer query takes Max(OrdemEntradaDia), which
			// happens for Manual, Funcao or MaxOrdemEntradaDia filters.
			if (Strings.InStr(strSqlFiltroPublic, "Manual") != 0 | Strings.InStr(strSqlFiltroPublic, "Funcao") != 0 | strFiltroMaxOrdemEntradaDia != "")
				strSqlPonto = strSqlPonto + ", Ponto.OrdemEntradaDia";

			if (Strings.InStr(LordaVex.FuncoesWeb.LerWebConfig("ConnStr"), "sqloledb") != 0 && !string.IsNullOrEmpty(strSqlFiltroPublic))
			{
				strSqlFiltroPublic = LordaVex.FuncoesWeb.StrTran(strSqlFiltroPublic, "#", "'", 0, 0);
			}

			// With no employee, no saved filter and no clock filter, both filters default to
			// punches from today on, written with the delimiter chosen above.
			if (lngNumeroEmpregado == 0 & string.IsNullOrEmpty(strSqlFiltroPublic) & strFiltroRelogios == "")
			{
				strSqlFiltroPublic = " Ponto.Data >= " + strDelimitadorData + DateTime.Now.ToString("yyyy-MM-dd") + strDelimitadorData;
				strFiltroPicagens = " Ponto.Data >= " + strDelimitadorData + DateTime.Now.ToString("yyyy-MM-dd") + strDelimitadorData;
			}

			// Vêr as picagens de cada empregado para cada dia
			strSqlSelectPlusDPE = "";
			strCamposSelect = "";

			// Each non-zero mode replaces the saved filter with its own condition. In the extras
			// view the condition is written against qryPontoRefCruzada columns. In the
			// punches-only view it is written against Ponto and Pessoal.
			if (!blnOcultarExtrasFaltasWeb)
			{
				if (lngNumeroEmpregado >= 1)
					strSqlFiltroPublic = " qryPontoRefCruzada.NumeroEmpregado =" + lngNumeroEmpregado.ToString() + " And Data = " + strDelimitadorData + dtDatahora.ToString("yyyy-MM-dd") + strDelimitadorData;
				else if (lngNumeroEmpregado == -1)
				{
					if (Strings.InStr(LordaVex.FuncoesWeb.LerWebConfig("ConnStr"), "sqloledb") != 0)
						strSqlFiltroPublic = " qryPontoRefCruzada.NumeroEmpregado =0";
					else
						strSqlFiltroPublic = " Ponto.NumeroEmpregado =0";
				}
				else if (lngNumeroEmpregado == -2)
				{
					// [1] is the first pivoted punch column of the cross-tab, so this keeps only
					// "Definido" days that have at least one punch.
					strSqlFiltroPublic = " qryPontoRefCruzada.NumeroEmPregado In (Select Pessoal.NumeroEmpregado From Pessoal Where Pessoal.Nome Like '%Definido%') And Not qryPontoRefCruzada.[1] Is Null  And Data >= " + strDelimitadorData + dtDatahora.ToString("yyyy-MM-dd") + strDelimitadorData;
					if (dtDataFim != DateTime.MinValue)
						strSqlFiltroPublic = strSqlFiltroPublic + " And Data <= " + strDelimitadorData + dtDataFim.ToString("yyyy-MM-dd") + strDelimitadorData;
				}
			}
			else
			{
				if (lngNumeroEmpregado >= 1)
					strSqlFiltroPublic = " Pessoal.NumeroEmpregado =" + lngNumeroEmpregado.ToString() + " And Ponto.Data = " + strDelimitadorData + dtDatahora.ToString("yyyy-MM-dd") + strDelimitadorData;
				else if (lngNumeroEmpregado == -1)
				{
					strSqlFiltroPublic = " Pessoal.NumeroEmpregado = 0";
				}
				else if (lngNumeroEmpregado == -2)
				{
					// In the punches-only view, mode -2 keeps only non-cancelled punches that have
					// a DataHoraHorario.
					strSqlFiltroPublic = " Pessoal.Nome Like '%Definido%' And (Ponto.Anulado=0 And Not Ponto.DataHoraHorario Is Null)";
					if (dtDataFim != DateTime.MinValue)
						strSqlFiltroPublic = strSqlFiltroPublic + " And Ponto.Data >= " + strDelimitadorData + dtDatahora.ToString("yyyy-MM-dd") + strDelimitadorData;
					if (dtDataFim != DateTime.MinValue)
						strSqlFiltroPublic = strSqlFiltroPublic + " And Ponto.Data <= " + strDelimitadorData + dtDataFim.ToString("yyyy-MM-dd") + strDelimitadorData;
				}
			}

			// Ponto is narrowed to the period in a derived table that keeps the name Ponto. That
			// way every later clause written as Ponto.xxx still resolves.
			strSqlPonto = strSqlPonto + " FROM (Select * From Ponto Where Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "') As Ponto INNER JOIN Pessoal ON Ponto.NumeroEmpregado = Pessoal.NumeroEmpregado";
			// Joins TabelaDPE on employee and date under the same three tests that added its
			// columns above.
			if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0 | Strings.InStr(strSqlFiltroPublic, "Horario") != 0 | Strings.InStr(strSqlFiltroPublic, "DiadeSemana") != 0)
				strSqlPonto = strSqlPonto + " INNER JOIN " + TabelaDPE + " ON " + TabelaDPE + ".NumeroEmpregado=Ponto.NumeroEmpregado And " + TabelaDPE + "." + TabelaDPEData + "=Ponto.Data";

			//Filtros nas picagens
			if ((permissoes.utilizadorAdministrador() | permissoes.Pessoal | !blnACL | lngNumeroEmpregado >= 1) & !(lngNumeroEmpregado == -2))
			{
				// Unrestricted branch: administrator, Pessoal user, no ACL, or single employee,
				// never mode -2. In mode 0 the punches filter also keeps rows that are not
				// cancelled or have no DataHoraHorario. WHERE 1=1 lets every later part append "
				// AND ..." the same way.
				if (lngNumeroEmpregado == 0)
					strFiltroPicagens = " (Ponto.Anulado=0 Or DataHoraHorario Is Null) " + (strFiltroPicagens != "" ? " And " + strFiltroPicagens : "");

				strSqlPonto = strSqlPonto + " WHERE 1=1";
			}
			else if (lngNumeroEmpregado == 0 & blnACL & !(lngNumeroEmpregado == -2))
			{
				// para verificação de ACL
				strCentrosCusto = lblPessoalCentrosCusto.Text;
				// lblPessoalCentrosCusto.Text follows "In" directly, so it must carry its own
				// parentheses, for example ('A','B'). The user's own number is always allowed. The
				// page member strFiltroPessoalCentrosCusto is reused for the final queries in both
				// views.
				strFiltroPessoalCentrosCusto = " Ponto.NumeroEmpregado In (Select Pessoal.NumeroEmpregado From Pessoal Where Pessoal.CentroCusto In" + strCentrosCusto + " Or Pessoal.NumeroEmpregado=" + Conversions.ToString(login.NumeroEmpregado) + ")";

				strFiltroPicagens = " (Ponto.Anulado=0 Or DataHoraHorario Is Null) And " + strFiltroPessoalCentrosCusto + (strFiltroPicagens != "" ? " And " + strFiltroPicagens : "");

				strSqlPonto = strSqlPonto + " WHERE 1=1";
			}
			else if (lngNumeroEmpregado == -2)
			{
				// Mode -2: "Definido" names over the dtDatahora–dtDataFim range. The end date is
				// only added when dtDataFim was given.
				strFiltroPicagens = " Pessoal.Nome Like '%Definido%'  And Data >= " + strDelimitadorData + dtDatahora.ToString("yyyy-MM-dd") + strDelimitadorData;
				if (dtDataFim != DateTime.MinValue)
					strFiltroPicagens = strFiltroPicagens + " And Data <= " + strDelimitadorData + dtDataFim.ToString("yyyy-MM-dd") + strDelimitadorData;
				strSqlPonto = strSqlPonto + " WHERE 1=1";
			}

			if (lngNumeroEmpregado >= 1)
			{
				// A single employee and day is written into both strings. Since strFiltroPicagens
				// is appended again below, the final SQL carries this condition twice.
				strFiltroPicagens = " (Ponto.Anulado=0 Or DataHoraHorario Is Null) And Pessoal.NumeroEmpregado =" + lngNumeroEmpregado.ToString() + " And Ponto.Data = " + strDelimitadorData + dtDatahora.ToString("yyyy-MM-dd") + strDelimitadorData;
				strSqlPonto = strSqlPonto + " AND (Ponto.Anulado=0 Or DataHoraHorario Is Null) And Ponto.NumeroEmpregado =" + lngNumeroEmpregado.ToString() + " And Ponto.Data = " + strDelimitadorData + dtDatahora.ToString("yyyy-MM-dd") + strDelimitadorData;
			}
			else if (lngNumeroEmpregado == -1)
			{
				// Mode -1 asks for employee 0. The grid ends up empty but keeps the query shape.
				strFiltroPicagens = " Ponto.NumeroEmpregado=0 ";
				strSqlPonto = strSqlPonto + " AND Ponto.NumeroEmpregado=0";
			}

			// quando o estado de pesquisa é por omissão
			if (lngNumeroEmpregado == 0 && permissoes.Pessoal)
			{
				// A user with the Pessoal permission only sees his own number. It is added to the
				// punches filter, the outer query and strFiltroPessoal.
				strFiltroPicagens = " Ponto.NumeroEmpregado=" + Conversions.ToString(login.NumeroEmpregado) + " And " + strFiltroPicagens;
				strSqlPonto = strSqlPonto + " AND Ponto.NumeroEmpregado=" + Conversions.ToString(login.NumeroEmpregado);
				strFiltroPessoal = strFiltroPessoal + (strFiltroPessoal != "" ? " And " : "") + " Ponto.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado);
			}

			intFiltro = 1;

			// Skipped in mode -1, where maxPontosDia keeps whatever value the page member already
			// holds. The inner select is wrapped in a per-day aggregate. Manual and Funcao filters
			// use the highest OrdemEntradaDia, while the others count punch times.
			if (lngNumeroEmpregado != -1)
			{
				// se tem justificações que influenciam o ponto, tem que usar as picagens antes de tratar as linhas do ponto das faltas
				if (Strings.InStr(strSqlFiltroPublic, "Manual") != 0 | Strings.InStr(strSqlFiltroPublic, "Funcao") != 0)
					strSqlPonto = "Select NumeroEmpregado, Data, Max(OrdemEntradaDia) AS MaxPontos From (" + strSqlPonto;
				else if (strFiltroMaxOrdemEntradaDia != "")
					strSqlPonto = "Select NumeroEmpregado, Data, Count(DataHora) AS MaxPontos, Max(OrdemEntradaDia) As MaxOrdemEntradaDia From (" + strSqlPonto;
				else
					strSqlPonto = "Select NumeroEmpregado, Data, Count(DataHora) AS MaxPontos From (" + strSqlPonto;

				// The punches filter is appended after the inner WHERE built above.
				strSqlPonto = strSqlPonto + " AND " + strFiltroPicagens;

				// The inner GROUP BY includes DataHora, so each punch time is one row and the
				// outer Count(DataHora) counts punches per employee and day. The extra grouped
				// columns must match those added to the select.
				if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0)
				{
					// For "RegistosDia IN (0,1" filters, HorasEmpregado rows with TipoHora 1 and
					// no CodigoFalta are unioned in with a null DataHora. Such days then appear
					// even without punches, with a count of 0, because Count ignores nulls.
					if (Strings.InStr(strSqlFiltroPublic, "RegistosDia IN (0,1") != 0 && strFiltroPessoal != "")
						strFiltroFaltas = "Select HorasEmpregado.NumeroEmpregado, HorasEmpregado.Data, Null As DataHora, Null As RegistosDia From HorasEmpregado INNER JOIN Pessoal On HorasEmpregado.NumeroEmpregado=Pessoal.NumeroEmpregado Where TipoHora=1 And CodigoFalta Is Null" + (strFiltroPessoal == "" ? "" : " And " + strFiltroPessoal.Replace("Ponto.", "HorasEmpregado."));

					if (Strings.InStr(strSqlFiltroPublic, "Horario") != 0)
					{
						strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, " + TabelaDPE + ".RegistosDia, " + TabelaDPE + ".Horario ) As QPonto";
					}
					else if (strFiltroFaltas != "")
					{
						strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, " + TabelaDPE + ".RegistosDia";
						strSqlPonto = strSqlPonto + " Union " + strFiltroFaltas + ") As QPonto";
					}
					else
						strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, " + TabelaDPE + ".RegistosDia ) As QPonto";
				}
				// para agrupar pelo horario do pessoal
				else if (Strings.InStr(strSqlFiltroPublic, " Horario1 ") != 0)
				{
					// " Horario1 " is tested before " Horario " for the same substring reason as
					// above. The spaces match only the whole names.
					strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, " + TabelaDPE + ".Horario1 ) As QPonto";
				}
				else if (Strings.InStr(strSqlFiltroPublic, " Horario ") != 0)
				{
					strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, " + TabelaDPE + ".Horario ) As QPonto";
				}
				else if (Strings.InStr(strSqlFiltroPublic, "DiadeSemana") != 0)
				{
					strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, " + TabelaDPE + ".DiadeSemana ) As QPonto";
				}
				else if ((Strings.InStr(strSqlFiltroPublic, "Manual") != 0 | strFiltroMaxOrdemEntradaDia != "") & Strings.InStr(strSqlFiltroPublic, "DataHoraHorario") != 0)
					strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, Ponto.OrdemEntradaDia, Horario ) As QPonto";
				else if (Strings.InStr(strSqlFiltroPublic, "Funcao") != 0)
					strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, Ponto.OrdemEntradaDia ) As QPonto";
				else if (Strings.InStr(strSqlFiltroPublic, "Manual") != 0)
					strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, Ponto.OrdemEntradaDia ) As QPonto";
				else if (Strings.InStr(strSqlFiltroPublic, "DataHoraHorario") != 0)
					strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora, Horario ) As QPonto";
				else
					strSqlPonto = strSqlPonto + " GROUP BY Ponto.NumeroEmpregado, Ponto.Data, Ponto.DataHora ) As QPonto";

				// The outer aggregate groups by employee and day, giving one row per day with its
				// MaxPontos.
				strSqlPonto = strSqlPonto + " GROUP BY NumeroEmpregado, Data";

				// The MaxOrdemEntradaDia condition tests aggregated values, so it is applied in an
				// outer select (QPonto2) after grouping. In every form the results are sorted
				// descending, which puts the busiest day in row 0.
				if (strFiltroMaxOrdemEntradaDia != "")
				{
					strSqlPonto = "Select * From (" + strSqlPonto + ") As QPonto2 Where " + strFiltroMaxOrdemEntradaDia + " Order By  MaxPontos Desc";
				}
				else
					strSqlPonto = strSqlPonto + " Order By  MaxPontos Desc";

				intFiltro = 2;

				// Keeps the max-punches SQL visible on the page.
				lblSqlMaxPontos.Text = strSqlPonto;
				dtbMaxPontos = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecReader(strSqlPonto);

				// No punches: the grid is bound again without a new source and the message is
				// shown before returning. No further query is built.
				if (dtbMaxPontos.Rows.Count == 0)
				{
					grdDados.DataBind();
					lblMsg.ForeColor = System.Drawing.Color.Blue;
					lblMsg.Text = "Não existem picagens registadas.";
					lblMsg.Visible = true;
					return;
				}

				// Column 2 is MaxPontos in all three query forms, whose first columns are
				// NumeroEmpregado and Data. maxPontosDia is a page member read later by
				// lercamposSql and by the column loops.
				maxPontosDia = Conversions.ToInteger(dtbMaxPontos.Rows[0][2]);
				if (maxPontosDia > IndexFaltasExtrasConfirmacaoFalta)
					maxPontosDia = IndexFaltasExtrasConfirmacaoFalta;
			}

			intFiltro = 3;

			// acrescenta entradas caso seja um número ímpar
			maxPontosDia = maxPontosDia + maxPontosDia % 2;
			if (maxPontosDia > IndexFaltasExtrasConfirmacaoFalta)
				maxPontosDia = IndexFaltasExtrasConfirmacaoFalta;

			// Sort order saved with the filter. Val of an empty filter number gives 0.
			strOrdenacao = Conversions.ToString(Operators.ConcatenateObject(LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecScalar("Select OpcoesFiltros.Ordenacao from OpcoesFiltros Where OpcoesFiltros.Filtro=" + Conversions.ToString(Conversion.Val(txtFiltro.Text))), ""));

			// Para verificar totais diários - horas normais
			strqryHorasEmpregado = "SELECT HorasEmpregado.NumeroEmpregado, HorasEmpregado.Data, HorasEmpregado.DataInicio, HorasEmpregado.Horas, HorasEmpregado.Minutos, (Select sum(abs(DateDiff(minute ,'1899-12-30',MinimoHoras))) From HorariosPeriodos Where HorariosPeriodos.TipoPeriodo=1 And HorariosPeriodos.DiadeSemana = DiasProcEmpregado.DiaDeSemana And HorariosPeriodos.Horario In (DiasProcEmpregado.Horario, DiasProcEmpregado.Horario2, DiasProcEmpregado.Horario3)) As MinutosPrevistos, HorasEmpregado.JustificacaoExtra FROM HorasEmpregado INNER JOIN DiasProcEmpregado ON (HorasEmpregado.Data = DiasProcEmpregado.Inicio) AND (HorasEmpregado.NumeroEmpregado = DiasProcEmpregado.NumeroEmpregado) WHERE HorasEmpregado.TipoHora=0";
			// Normal-hours rows (TipoHora 0) with the day's expected minutes. MinimoHoras is a
			// time stored on the 1899-12-30 base date, so its minute difference from that date is
			// its length, and 08:00 gives 480. The total covers type-1 periods of the day's
			// weekday over Horario, Horario2 and Horario3.
			strqryHorasEmpregado = strqryHorasEmpregado + " And HorasEmpregado.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'";

			// Para verificar totais diários - saldos
			strqryHorasEmpregadoSaldos = "SELECT HorasEmpregado.NumeroEmpregado, HorasEmpregado.Data, HorasEmpregado.DataInicio, HorasEmpregado.Horas AS HorasS, HorasEmpregado.Sinal AS SinalS From HorasEmpregado Where HorasEmpregado.NumeroEmpregado>0 And HorasEmpregado.TipoHora=4";
			// Saldo rows (TipoHora 4), with columns renamed HorasS and SinalS so they do not clash
			// with the normal-hours columns in the later joins.
			strqryHorasEmpregadoSaldos = strqryHorasEmpregadoSaldos + " And HorasEmpregado.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'";

			// Stores the clock filter before lercamposSql may turn it into an Exists clause.
			lblSqlFiltroRelogios.Text = strFiltroRelogios;

			// Extras view. The three cross-tab helpers get the same period condition, and their
			// results are stored in page members. The joins below rely on their
			// NumeroEmpregadoF/DataF, NumeroEmpregadoE/DataE and NumeroEmpregadoS/DataS keys.
			if (!blnOcultarExtrasFaltasWeb)
			{
				// nestes campos cria o query para ser utilizado mais para a frente
				strQryPontoRefCruzadaFaltas = LordaVex.FuncoesWeb.qryPontoRefCruzadaFaltas("HorasEmpregado.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'");

				strQryPontoRefCruzadaExtras = LordaVex.FuncoesWeb.qryPontoRefCruzadaExtras("HorasEmpregado.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'");

				strQryPontoRefCruzadaSubsidios = LordaVex.FuncoesWeb.qryPontoRefCruzadaSubsidios("HorasEmpregado.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'");

				// copia filtros para pesquisar o filtro de relógios
				strFiltroRelogiosSub = strFiltroRelogios;

				// converter os filtros em objetos de consulta
				strSqlSelectPlusDPE = lercamposSql(strFiltroPessoal, ref strCamposSelect, ref strCamposGrelha, ref strCamposGrelhaExportar, ref strcamposgrelhatotais, ref strCamposSelectAux, blnACL, lngNumeroEmpregado, ref strFiltroRelogios, ref strCamposHeaderExportar, ref strSaldoAnterior);

				// re-criar o filtro das picagens colocando os campos da tabela correcta para ser usado no último select principal
				strSqlFiltroPublic = LordaVex.FuncoesWeb.StrTran(strSqlFiltroPublic, " Ponto.NumeroEmpregado ", " qryPontoRefCruzada.NumeroEmpregado ", 0, 0);
				// Order matters. Once " Ponto.Data " becomes " qryPontoRefCruzada.Data ", the bare
				// " Data " replacement no longer matches it. That replacement then only catches
				// the unqualified "Data" of the mode -1 and -2 filters. An empty filter becomes
				// employee 0, so the later "WHERE" is never left bare.
				strSqlFiltroPublic = LordaVex.FuncoesWeb.StrTran(strSqlFiltroPublic, " Ponto.Data ", " qryPontoRefCruzada.Data ", 0, 0);
				strSqlFiltroPublic = LordaVex.FuncoesWeb.StrTran(strSqlFiltroPublic, " Data ", " qryPontoRefCruzada.Data ", 0, 0);
				if (string.IsNullOrEmpty(strSqlFiltroPublic))
					strSqlFiltroPublic = " qryPontoRefCruzada.NumeroEmpregado = 0 ";

				// Source rows of the cross-tab: punches that are not cancelled or have no Manual
				// value, plus the Manual, person, positive-employee and period conditions. The
				// person conditions are rewritten onto Ponto by AlterarFiltroPessoal.
				strFiltroPessoalPonto = AlterarFiltroPessoal(strFiltroPessoal, strFiltro, strFiltroAuxiliar, "Ponto");
				strqryPontoRefCruzada = "SELECT * From Ponto Where (Ponto.Anulado = 0 Or Ponto.Manual Is Null)" + (strFiltroManual != "" ? " And " : "") + strFiltroManual;
				strqryPontoRefCruzada = strqryPontoRefCruzada + (!string.IsNullOrEmpty(strFiltroPessoalPonto) ? " And " + strFiltroPessoalPonto : "");
				strqryPontoRefCruzada = strqryPontoRefCruzada + " And Ponto.NumeroEmpregado >= 1 And Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'";

				// Each punch becomes its HH:MM text (first 5 characters of the time) with the
				// Manual value appended as text. Anulado is -1 only for a cancelled row without a
				// time, and 0 otherwise.
				strqryPontoPivot = "(SELECT * FROM (SELECT qryPontoRefCruzadaSubP.NumeroEmpregado, qryPontoRefCruzadaSubP.Data, Case When qryPontoRefCruzadaSubP.Anulado<>0 And qryPontoRefCruzadaSubP.DataHoraHorario Is Null Then -1 Else 0 End As Anulado,  substring(Cast(Cast(DataHoraHorario As Time) As Char),1,5) + Cast(Manual as char)  As DataHoraHorario, qryPontoRefCruzadaSubP.OrdemEntradaDia" + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? ", Null As IdObjecto" : ", qryPontoRefCruzadaSubP.IdObjecto");
				// strFiltroRelogiosSub still holds the plain clock filter; lercamposSql has turned
				// strFiltroRelogios into an Exists clause. The plain form is applied here, inside
				// the pivot source. PIVOT takes Min per OrdemEntradaDia into columns [1] to [20],
				// so at most 20 punches per day become columns.
				strqryPontoPivot = strqryPontoPivot + " From (" + strqryPontoRefCruzada + ") As qryPontoRefCruzadaSubP" + (strFiltroRelogiosSub != "" ? " Where " + strFiltroRelogiosSub.Replace("Ponto.", "qryPontoRefCruzadaSubP.") : "");
				strqryPontoPivot = strqryPontoPivot + " ) as P PIVOT ( Min(DataHoraHorario) FOR OrdemEntradaDia In ( [1],[2],[3],[4],[5],[6],[7],[8],[9],[10],[11],[12],[13],[14],[15],[16],[17],[18],[19],[20] ) ) AS p )";

				// Adds the day's lowest Situacao among non-manual punches, plus the normal hours,
				// saldo and justification of that employee and day, through left joins.
				strqryPontoRefCruzadaHorasEmpregado = "SELECT qryPontoRefCruzadaSub.*, (Select Min(Ponto.Situacao) From Ponto Where qryPontoRefCruzadaSub.NumeroEmpregado = Ponto.NumeroEmpregado And qryPontoRefCruzadaSub.Data = Ponto.Data And Ponto.Manual IS Null) As Situacao, ";
				strqryPontoRefCruzadaHorasEmpregado = strqryPontoRefCruzadaHorasEmpregado + " qryHorasEmpregadoNormais.Horas, qryPontoRefCruzadaSaldos.HorasS AS Saldo, qryPontoRefCruzadaSaldos.SinalS AS Sinal, qryHorasEmpregadoNormais.JustificacaoExtra";
				strqryPontoRefCruzadaHorasEmpregado = strqryPontoRefCruzadaHorasEmpregado + " FROM ((" + strqryPontoPivot + ") As qryPontoRefCruzadaSub LEFT JOIN (" + strqryHorasEmpregado + ") As qryHorasEmpregadoNormais ON (qryPontoRefCruzadaSub.Data = qryHorasEmpregadoNormais.Data) AND (qryPontoRefCruzadaSub.NumeroEmpregado = qryHorasEmpregadoNormais.NumeroEmpregado))";
				strqryPontoRefCruzadaHorasEmpregado = strqryPontoRefCruzadaHorasEmpregado + " LEFT JOIN (" + strqryHorasEmpregadoSaldos + ") As qryPontoRefCruzadaSaldos ON (qryPontoRefCruzadaSub.Data = qryPontoRefCruzadaSaldos.Data) AND (qryPontoRefCruzadaSub.NumeroEmpregado = qryPontoRefCruzadaSaldos.NumeroEmpregado) Where qryPontoRefCruzadaSub.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'";

				strqryHorasSaldos = "SELECT HorasEmpregado.NumeroEmpregado, HorasEmpregado.Data, HorasEmpregado.DataInicio, HorasEmpregado.Horas, HorasEmpregado.Minutos, HorasEmpregado.Sinal FROM HorasEmpregado WHERE HorasEmpregado.NumeroEmpregado>=1 And HorasEmpregado.TipoHora=4 And HorasEmpregado.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'";

				// Totals source, with one row per saldo row's employee, day and sign.
				// MinutosPrevistos is a scalar subquery, so it needs at most one normal-hours row
				// per employee and day. MinutosBaixaFerias sums TipoHora 1 minutes whose falta is
				// of type 3 or 14.
				strqryTotais = "SELECT qryHorasEmpregadoSaldos.NumeroEmpregado, qryHorasEmpregadoSaldos.Data, (Select qryHorasEmpregadoNormais.MinutosPrevistos From (" + strqryHorasEmpregado + ") As qryHorasEmpregadoNormais Where qryHorasEmpregadoNormais.NumeroEmpregado = qryHorasEmpregadoSaldos.NumeroEmpregado And (qryHorasEmpregadoNormais.Data = qryHorasEmpregadoSaldos.Data)) As MinutosPrevistos, ";
				strqryTotais = strqryTotais + " (Select sum(HorasEmpregado.Minutos) From HorasEmpregado Where HorasEmpregado.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And HorasEmpregado.TipoHora=1 And qryHorasEmpregadoSaldos.NumeroEmpregado = HorasEmpregado.NumeroEmpregado And qryHorasEmpregadoSaldos.Data = HorasEmpregado.Data And HorasEmpregado.CodigoFalta In (Select Faltas.CodigoFalta From Faltas Where TipoFalta In(3,14))) As MinutosBaixaFerias, ";
				strqryTotais = strqryTotais + " (Select Sum(qryHorasEmpregadoNormais.Minutos) From (" + strqryHorasEmpregado + ") As qryHorasEmpregadoNormais Where qryHorasEmpregadoNormais.NumeroEmpregado = qryHorasEmpregadoSaldos.NumeroEmpregado And (qryHorasEmpregadoNormais.Data = qryHorasEmpregadoSaldos.Data)) As MinutosDia, ";
				strqryTotais = strqryTotais + " Sum(qryHorasEmpregadoSaldos.Minutos) As MinutosSaldoDia, qryHorasEmpregadoSaldos.Sinal AS Sinal FROM (" + strqryHorasSaldos + ") As qryHorasEmpregadoSaldos Group By qryHorasEmpregadoSaldos.NumeroEmpregado, qryHorasEmpregadoSaldos.Data, qryHorasEmpregadoSaldos.Sinal";

				// Saldo anterior rows exist only when FixaTiposHora.Meses was read as 1. They take
				// TipoHora 6 rows and are dated at the period start, so with Tipo 0 they sort
				// before that employee's day rows.
				if (i == 1)
				{
					strSaldoAnteriorHoras = "SELECT HorasEmpregado.NumeroEmpregado, Cast('" + dtaDataInicio.ToString("yyyy-MM-dd") + "' As Date) As Data";
					strSaldoAnteriorHoras = strSaldoAnteriorHoras + ", HorasEmpregado.Horas, HorasEmpregado.Minutos As MinutosDia";
					strSaldoAnteriorHoras = strSaldoAnteriorHoras + ", HorasEmpregado.Sinal";
					strSaldoAnteriorHoras = strSaldoAnteriorHoras + " FROM HorasEmpregado INNER JOIN DiasProcEmpregado ON (HorasEmpregado.Data = DiasProcEmpregado.Inicio) AND (HorasEmpregado.NumeroEmpregado = DiasProcEmpregado.NumeroEmpregado)";
					strSaldoAnteriorHoras = strSaldoAnteriorHoras + " Where HorasEmpregado.TipoHora=6";
					strSaldoAnteriorHoras = strSaldoAnteriorHoras + " And HorasEmpregado.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'";
				}

				// The subsidies join is added only when the select list contains "[S_". Whether it
				// does depends on the names FuncoesWeb.ColunasSubsidios returns.
				if (Strings.InStr(strSqlSelectPlusDPE, "[S_") > 0)
				{
					strConsulta = "SELECT " + strSqlSelectPlusDPE + " FROM " + TabelaDPE + " INNER JOIN ((((" + strqryPontoRefCruzadaHorasEmpregado + ") As qryPontoRefCruzada LEFT JOIN (" + strQryPontoRefCruzadaSubsidios + ") As QryPontoRefCruzadaSubsidios ON (qryPontoRefCruzada.NumeroEmpregado = QryPontoRefCruzadaSubsidios.NumeroEmpregadoS) AND (qryPontoRefCruzada.Data = QryPontoRefCruzadaSubsidios.DataS)) LEFT JOIN (" + strQryPontoRefCruzadaExtras + ") As qryPontoRefCruzadaExtras ON (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaExtras.NumeroEmpregadoE) AND (qryPontoRefCruzada.Data = qryPontoRefCruzadaExtras.DataE)) LEFT JOIN (" + strQryPontoRefCruzadaFaltas + ") As qryPontoRefCruzadaFaltas ON (qryPontoRefCruzada.Data = qryPontoRefCruzadaFaltas.DataF) AND (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaFaltas.NumeroEmpregadoF)) ON (" + TabelaDPE + "." + TabelaDPEData + " = qryPontoRefCruzada.Data) AND (" + TabelaDPE + ".NumeroEmpregado = qryPontoRefCruzada.NumeroEmpregado)";
				}
				else
				{
					strConsulta = "SELECT " + strSqlSelectPlusDPE + " FROM " + TabelaDPE + " INNER JOIN (((" + strqryPontoRefCruzadaHorasEmpregado + ") As qryPontoRefCruzada LEFT JOIN (" + strQryPontoRefCruzadaExtras + ") As qryPontoRefCruzadaExtras ON (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaExtras.NumeroEmpregadoE) AND (qryPontoRefCruzada.Data = qryPontoRefCruzadaExtras.DataE)) LEFT JOIN (" + strQryPontoRefCruzadaFaltas + ") As qryPontoRefCruzadaFaltas ON (qryPontoRefCruzada.Data = qryPontoRefCruzadaFaltas.DataF) AND (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaFaltas.NumeroEmpregadoF)) ON (" + TabelaDPE + "." + TabelaDPEData + " = qryPontoRefCruzada.Data) AND (" + TabelaDPE + ".NumeroEmpregado = qryPontoRefCruzada.NumeroEmpregado)";
				}

				// Person conditions are moved onto qryPontoRefCruzada. The totals filter is the
				// same text with the qryTotaisRefCruzada prefix.
				strSqlFiltroPublic = AlterarFiltroPessoal(strSqlFiltroPublic, strFiltro, strFiltroAuxiliar, "qryPontoRefCruzada");
				strFiltroTotais = strSqlFiltroPublic.Replace("qryPontoRefCruzada.", "qryTotaisRefCruzada.");

				// TabelaDPE is joined only when the filter uses its fields, the same three tests
				// used for the punches query.
				strSqlTotais = "SELECT " + strcamposgrelhatotais + " FROM (" + strqryTotais + ") As qryTotaisRefCruzada";
				if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0 | Strings.InStr(strSqlFiltroPublic, "Horario") != 0 | Strings.InStr(strSqlFiltroPublic, "DiadeSemana") != 0)
					strSqlTotais = strSqlTotais + " INNER JOIN " + TabelaDPE + " ON " + TabelaDPE + ".NumeroEmpregado=qryTotaisRefCruzada.NumeroEmpregado And " + TabelaDPE + "." + TabelaDPEData + "=qryTotaisRefCruzada.Data";

				// The export totals refer to qryTotaisRefCruzada by name as a database object,
				// rather than embedding strqryTotais as the grid totals do.
				strSqlTotaisExportar = "SELECT " + strCamposSelectAux + " FROM qryTotaisRefCruzada";
				if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0 | Strings.InStr(strSqlFiltroPublic, "Horario") != 0 | Strings.InStr(strSqlFiltroPublic, "DiadeSemana") != 0)
					strSqlTotaisExportar = strSqlTotaisExportar + " INNER JOIN " + TabelaDPE + " ON " + TabelaDPE + ".NumeroEmpregado=qryTotaisRefCruzada.NumeroEmpregado And " + TabelaDPE + "." + TabelaDPEData + "=qryTotaisRefCruzada.Data";

				if (strSaldoAnteriorHoras != "")
					strSqlSaldoAnterior = "SELECT " + strSaldoAnterior + " FROM (" + strSaldoAnteriorHoras + ") As qrySaldoAnterior ";

				// WHERE clauses depend on the permissions. A clock filter replaces the main filter
				// instead of being combined with it. With no matching case the method shows a
				// message and returns.
				if (permissoes.Pessoal)
				{
					// pelo filtro que veio do ponto
					if (strFiltroRelogios != "")
						strConsulta = strConsulta + " Where qryPontoRefCruzada.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + " And " + strFiltroRelogios;
					else
						strConsulta = strConsulta + " Where qryPontoRefCruzada.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + " And " + strSqlFiltroPublic;

					// para o pessoal nao há acl
					strSqlTotais = strSqlTotais + " Where qryTotaisRefCruzada.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + " And " + strFiltroTotais;
					strSqlTotaisExportar = strSqlTotaisExportar + " Where qryTotaisRefCruzada.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + " And " + strFiltroTotais;
					if (strSaldoAnteriorHoras != "")
						strSqlSaldoAnterior = strSqlSaldoAnterior + " Where qrySaldoAnterior.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + " And " + strFiltroTotais.Replace("qryTotaisRefCruzada.", "qrySaldoAnterior.");
				}
				else if (permissoes.utilizadorAdministrador() | !blnACL | lngNumeroEmpregado == -2)
				{
					if (strFiltroRelogios != "")
						strConsulta = strConsulta + " WHERE " + strFiltroRelogios;
					else
						strConsulta = strConsulta + " WHERE " + strSqlFiltroPublic;

					// The -2 condition tests pivot column [1], which the totals source does not
					// have. So that clause is removed from the grid totals, but only as this exact
					// text.
					strSqlTotais = strSqlTotais + " WHERE " + strFiltroTotais.Replace("And Not qryTotaisRefCruzada.[1] Is Null ", "");
					strSqlTotaisExportar = strSqlTotaisExportar + " WHERE " + strFiltroTotais;
					if (strSaldoAnteriorHoras != "")
						strSqlSaldoAnterior = strSqlSaldoAnterior + " Where " + strFiltroTotais.Replace("qryTotaisRefCruzada.", "qrySaldoAnterior.");
				}
				else if (blnACL & !(lngNumeroEmpregado == -2))
				{
					// para verificação de ACL
					strFiltroPessoalCentrosCusto = strFiltroPessoalCentrosCusto.Replace("Ponto.", "qryPontoRefCruzada.");

					// The ACL filter was written against Ponto and is moved to qryPontoRefCruzada
					// here. For the totals and saldo queries the prefix is dropped, leaving a bare
					// NumeroEmpregado.
					if (strFiltroRelogios != "")
						strConsulta = strConsulta + " WHERE " + strFiltroPessoalCentrosCusto + " And " + strFiltroRelogios;
					else
						strConsulta = strConsulta + " WHERE " + strFiltroPessoalCentrosCusto + " And " + strSqlFiltroPublic;

					strSqlTotais = strSqlTotais + " WHERE " + strFiltroPessoalCentrosCusto.Replace("qryPontoRefCruzada.", "") + " And " + strFiltroTotais;
					strSqlTotaisExportar = strSqlTotaisExportar + " WHERE " + strFiltroPessoalCentrosCusto.Replace("qryPontoRefCruzada.", "") + " And " + strFiltroTotais;
					if (strSaldoAnteriorHoras != "")
						strSqlSaldoAnterior = strSqlSaldoAnterior + " WHERE " + strFiltroPessoalCentrosCusto.Replace("qryPontoRefCruzada.", "") + " And " + strFiltroTotais.Replace("qryTotaisRefCruzada.", "qrySaldoAnterior.");
				}
				else
				{
					lblMsg.ForeColor = System.Drawing.Color.Blue;
					lblMsg.Text = "Não existem registos para o filtro indicado";
					lblMsg.Visible = true;
					return;
				}

				// Parte respeitante ao valor selecionado no cboDiasPonto (0 = Todos, 1 = Completos, 2 = Incompletos)
				if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0 | Conversions.ToDouble(cboDiasPonto.SelectedValue) != 2)
				{
					// This block is entered unless the combo is 2 and there is no RegistosDia
					// filter. Every clause is also added to strSqlFiltroPublic, which is handed to
					// Relatorios and reused for the exports below. The exact clause texts are
					// removed again later when the banco de horas start date is computed.
					if (Conversions.ToDouble(cboDiasPonto.SelectedValue) == 0)
					{
						strConsulta = strConsulta + " And qryPontoRefCruzada.Anulado=0 ";
						// para aparecerem as variaveis do ponto pessoal todas
						strSqlFiltroPublic = strSqlFiltroPublic + " And qryPontoRefCruzada.Anulado=0 ";
					}
					else if (Conversions.ToDouble(cboDiasPonto.SelectedValue) == 1)
					{
						strConsulta = strConsulta + " And (qryPontoRefCruzada.Anulado=0 Or qryPontoRefCruzada.Situacao=2)";
						// para aparecerem as variaveis do ponto pessoal todas
						strSqlFiltroPublic = strSqlFiltroPublic + " And (qryPontoRefCruzada.Anulado=0 Or qryPontoRefCruzada.Situacao=2)";

						if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0)
						{
							// With "RegistosDia IN (0,1", days with RegistosDia 2 on a non-working
							// schedule and days that have faltas are also excluded.
							if (Strings.InStr(strSqlFiltroPublic, "RegistosDia IN (0,1") != 0)
							{
								strConsulta = strConsulta + " And Not (RegistosDia IN (2) And DiasProcEmpregado.HorarioDiaTrabalho=0) And qryPontoRefCruzadaFaltas.NumeroEmpregadoF Is Null";
								strSqlFiltroPublic = strSqlFiltroPublic + " And Not (RegistosDia IN (2) And DiasProcEmpregado.HorarioDiaTrabalho=0) And qryPontoRefCruzadaFaltas.NumeroEmpregadoF Is Null";
							}
						}
						else
						{
							strConsulta = strConsulta + " And (qryPontoRefCruzada.Anulado=0 Or qryPontoRefCruzada.Situacao=2)";
							strSqlFiltroPublic = strSqlFiltroPublic + " And (qryPontoRefCruzada.Anulado=0 Or qryPontoRefCruzada.Situacao=2)";
						}
					}
				}

				// Totals are grouped by employee only, so each employee gets one Tipo 2 row.
				strSqlTotais = strSqlTotais + " Group By qryTotaisRefCruzada.NumeroEmpregado";
				strSqlTotaisExportar = strSqlTotaisExportar + " Group By qryTotaisRefCruzada.NumeroEmpregado";

				// Rows sort by NumeroEmpregado2, Data2 and Tipo. Saldo anterior (Tipo 0) is dated
				// at the period start. Day rows are Tipo 1. Totals (Tipo 2) carry GetDate(), so
				// they fall after the day rows whenever those are not in the future. Without saldo
				// anterior, the totals are always unioned here, and the checkbox is applied when
				// the grid SQL is chosen.
				if (strSqlSaldoAnterior != "")
				{
					if (ChkVisualizarTotais.Checked)
						strSqlGrelha = strSqlSaldoAnterior + " Union " + strConsulta + " Union " + strSqlTotais + " Order By NumeroEmpregado2, Data2, Tipo";
					else
						strSqlGrelha = strSqlSaldoAnterior + " Union " + strConsulta + " Order By NumeroEmpregado2, Data2, Tipo";
				}
				else
				{
					strSqlGrelha = strConsulta + " Union " + strSqlTotais + " Order By NumeroEmpregado2, Data2, Tipo";
				}

				// The saved order is moved onto qryPontoRefCruzada, except Nome, which has no
				// table prefix in the select.
				strOrdenacao = strOrdenacao.Replace("Pessoal.", "qryPontoRefCruzada.").Replace("Ponto.", "qryPontoRefCruzada.").Replace("qryPontoRefCruzada.Nome", "Nome");

				// lercamposSql selects "Null As Nome". When the order uses Nome, that exact text
				// is replaced by a name lookup and the query is wrapped, so that Order By can use
				// the alias without a prefix.
				if (Strings.InStr(strOrdenacao, "Nome") > 0)
				{
					// só se a ordenação tiver o nome
					strConsulta = strConsulta.Replace("Null As Nome", "(Select Pessoal.Nome From Pessoal Where Pessoal.NumeroEmpregado=qryPontoRefCruzada.NumeroEmpregado) As Nome");
					strConsulta = "Select * From (" + strConsulta + ") As qryPonto";
					strConsulta = strConsulta + " Order By " + strOrdenacao.Replace("qryPontoRefCruzada.", "");
				}
				else
					strConsulta = strConsulta + " Order By " + (strOrdenacao != "" ? strOrdenacao : "qryPontoRefCruzada.NumeroEmpregado, qryPontoRefCruzada.Data");

				// Export header from lercamposSql: column names separated by ';', in select order.
				strSQLExportarHeader = strCamposGrelhaExportar;

				// The export queries join qryPontoRefCruzadaExtras and qryPontoRefCruzadaFaltas by
				// name, rather than the embedded subqueries used by the grid query.
				if (Strings.InStr(strSqlSelectPlusDPE, "[S_") > 0)
				{
					strSQLExportar = "SELECT " + strCamposSelect + " FROM (" + strQryPontoRefCruzadaSubsidios + ") As qryPontoRefCruzadaSubsidios RIGHT JOIN (" + TabelaDPE + " INNER JOIN (((" + strqryPontoRefCruzadaHorasEmpregado + ") As qryPontoRefCruzada LEFT JOIN qryPontoRefCruzadaExtras ON (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaExtras.NumeroEmpregadoE) AND (qryPontoRefCruzada.Data = qryPontoRefCruzadaExtras.DataE)) LEFT JOIN qryPontoRefCruzadaFaltas ON (qryPontoRefCruzada.Data = qryPontoRefCruzadaFaltas.DataF) AND (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaFaltas.NumeroEmpregadoF)) ON (" + TabelaDPE + "." + TabelaDPEData + " = qryPontoRefCruzada.Data) AND (" + TabelaDPE + ".NumeroEmpregado = qryPontoRefCruzada.NumeroEmpregado)) ON (qryPontoRefCruzadaSubsidios.NumeroEmpregadoS = qryPontoRefCruzada.NumeroEmpregado) AND (qryPontoRefCruzadaSubsidios.DataS = qryPontoRefCruzada.Data)";
					strSQLExportarWord = "SELECT " + strCamposGrelha + " FROM (" + strQryPontoRefCruzadaSubsidios + ") As qryPontoRefCruzadaSubsidios RIGHT JOIN (" + TabelaDPE + " INNER JOIN (((" + strqryPontoRefCruzadaHorasEmpregado + ") As qryPontoRefCruzada LEFT JOIN qryPontoRefCruzadaExtras ON (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaExtras.NumeroEmpregadoE) AND (qryPontoRefCruzada.Data = qryPontoRefCruzadaExtras.DataE)) LEFT JOIN qryPontoRefCruzadaFaltas ON (qryPontoRefCruzada.Data = qryPontoRefCruzadaFaltas.DataF) AND (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaFaltas.NumeroEmpregadoF)) ON (" + TabelaDPE + "." + TabelaDPEData + " = qryPontoRefCruzada.Data) AND (" + TabelaDPE + ".NumeroEmpregado = qryPontoRefCruzada.NumeroEmpregado)) ON (qryPontoRefCruzadaSubsidios.NumeroEmpregadoS = qryPontoRefCruzada.NumeroEmpregado) AND (qryPontoRefCruzadaSubsidios.DataS = qryPontoRefCruzada.Data)";
				}
				else
				{
					strSQLExportar = "SELECT " + strCamposSelect + " FROM " + TabelaDPE + " INNER JOIN (((" + strqryPontoRefCruzadaHorasEmpregado + ") As qryPontoRefCruzada LEFT JOIN qryPontoRefCruzadaExtras ON (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaExtras.NumeroEmpregadoE) AND (qryPontoRefCruzada.Data = qryPontoRefCruzadaExtras.DataE)) LEFT JOIN qryPontoRefCruzadaFaltas ON (qryPontoRefCruzada.Data = qryPontoRefCruzadaFaltas.DataF) AND (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaFaltas.NumeroEmpregadoF)) ON (" + TabelaDPE + "." + TabelaDPEData + " = qryPontoRefCruzada.Data) AND (" + TabelaDPE + ".NumeroEmpregado = qryPontoRefCruzada.NumeroEmpregado)";
					strSQLExportarWord = "SELECT " + strCamposGrelha + " FROM " + TabelaDPE + " INNER JOIN (((" + strqryPontoRefCruzadaHorasEmpregado + ") As qryPontoRefCruzada LEFT JOIN qryPontoRefCruzadaExtras ON (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaExtras.NumeroEmpregadoE) AND (qryPontoRefCruzada.Data = qryPontoRefCruzadaExtras.DataE)) LEFT JOIN qryPontoRefCruzadaFaltas ON (qryPontoRefCruzada.Data = qryPontoRefCruzadaFaltas.DataF) AND (qryPontoRefCruzada.NumeroEmpregado = qryPontoRefCruzadaFaltas.NumeroEmpregadoF)) ON (" + TabelaDPE + "." + TabelaDPEData + " = qryPontoRefCruzada.Data) AND (" + TabelaDPE + ".NumeroEmpregado = qryPontoRefCruzada.NumeroEmpregado)";
				}

				// acl do pessoal
				if (permissoes.Pessoal)
				{
					// No final else is needed here, because a user matching none of these cases
					// has already returned above.
					strSQLExportar = strSQLExportar + " Where qryPontoRefCruzada.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + " And " + strSqlFiltroPublic;
				}
				else if (permissoes.utilizadorAdministrador() | !blnACL | lngNumeroEmpregado == -2)
				{
					// sem acl
					strSQLExportar = strSQLExportar + " WHERE " + strSqlFiltroPublic;
				}
				else if (blnACL & !(lngNumeroEmpregado == -2))
				{
					// com acl
					strSQLExportar = strSQLExportar + " WHERE " + strFiltroPessoalCentrosCusto + " And " + strSqlFiltroPublic;
				}

				// Same day-status rules as the grid, with the falta exclusion also added to
				// strSqlFiltroPublic.
				if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0 | Conversions.ToDouble(cboDiasPonto.SelectedValue) != 2)
				{
					if (Conversions.ToDouble(cboDiasPonto.SelectedValue) == 0)
					{
						strSQLExportar = strSQLExportar + " And qryPontoRefCruzada.Anulado=0 ";
					}
					else if (Conversions.ToDouble(cboDiasPonto.SelectedValue) == 1)
					{
						strSQLExportar = strSQLExportar + " And (qryPontoRefCruzada.Anulado=0 Or qryPontoRefCruzada.Situacao=2)";
						if (Strings.InStr(strSqlFiltroPublic, "RegistosDia IN (0,1") != 0)
						{
							strSQLExportar = strSQLExportar + " And qryPontoRefCruzadaFaltas.NumeroEmpregadoF Is Null";
							// para aparecerem as variaveis do ponto pessoal todas
							strSqlFiltroPublic = strSqlFiltroPublic + " And qryPontoRefCruzadaFaltas.NumeroEmpregadoF Is Null";
						}
					}
				}

				// The export versions with totals use the same union order as the grid, while the
				// plain exports only sort by employee and date.
				strSQLExportacaoTotais = strSQLExportar + " Union " + strSqlTotaisExportar + " Order By NumeroEmpregado2, Data2, Tipo";
				strSQLExportacaoWordTotais = strSQLExportarWord + " Union " + strSqlTotaisExportar + " Order By NumeroEmpregado2, Data2, Tipo";
				strSQLExportar = strSQLExportar + " Order By qryPontoRefCruzada.NumeroEmpregado, qryPontoRefCruzada.Data";
				strSQLExportarWord = strSQLExportarWord + " Order By qryPontoRefCruzada.NumeroEmpregado, qryPontoRefCruzada.Data";
			}
			else // Querys com picagens apenas
			{
				strCamposSelect = "";
				// Builds, for columns 1 to maxPontosDia, the pivot list [01], [02] and so on, plus
				// the export names. Odd positions are entries and even ones exits, numbered
				// (intC+1)/2: 1 gives Entrada1, 2 gives Saída1 and 3 gives Entrada2. In the totals
				// list, only the last column carries 'Totais'.
				for (intC = 1; intC <= maxPontosDia; intC++)
				{
					// A column must be null when its number does not appear in the
					// MaxOrdemEntradaDia condition. The test is a plain text search, so for intC 1
					// a condition containing "12" counts as containing "1".
					if (strFiltroMaxOrdemEntradaDia != "" && Strings.InStr(strFiltroMaxOrdemEntradaDia, intC.ToString()) == 0)
						strFiltroPontosNulos = strFiltroPontosNulos + (strFiltroPontosNulos != "" ? " And " : "") + "[" + intC.ToString("00") + "] Is Null";

					strCamposPivot = strCamposPivot + (strCamposPivot == "" ? "" : ",") + "[" + intC.ToString("00") + "]";
					strCamposGrelhaExportar = strCamposGrelhaExportar + (strCamposGrelhaExportar == "" ? "" : ";") + "[" + (intC % 2 == 0 ? "Saída" : "Entrada") + ((intC + 1) / 2) + "] ";
					strCamposSelect = strCamposSelect + (strCamposSelect == "" ? "" : ",") + "[" + intC.ToString("00") + "] As [" + (intC % 2 == 0 ? "Saída" : "Entrada") + ((intC + 1) / 2) + "] ";
					strCamposGrelha = strCamposGrelha + (strCamposGrelha == "" ? "" : ",") + "[" + intC.ToString("00") + "] As [" + (intC % 2 == 0 ? "Saída" : "Entrada") + ((intC + 1) / 2) + "] ";
					strCamposPivotTotais = strCamposPivotTotais + (strCamposPivotTotais == "" ? "" : ",") + (intC == maxPontosDia ? "'Totais'" : "Null") + " As [" + intC.ToString("00") + "]";
				}

				// "code-description" text. With no Else, the Case yields null when the cost centre
				// or office is null, and concatenating with null keeps the whole value null.
				strcentrocusto1 = ", Pessoal.CentroCusto + Case When Not Pessoal.CentroCusto Is Null Then '-' + (Select Descricao From CentroCusto Where CentroCusto= Pessoal.CentroCusto ) End As [Centro Custo]";
				strOficina = ", Pessoal.Oficina + Case When Not Pessoal.Oficina Is Null Then '-' + (Select Descricao From Oficinas Where Oficina= Pessoal.Oficina ) End As [Oficina/Secção]";
				if (LordaVex.FuncoesWeb.TemCampo("DiasProcEmpregado", "Horario1"))
				{
					// dbo.HorarioIniRefFim is called in the database. It is given Horario1 when
					// that column exists, and the result is replaced by '' when null.
					strHorario = ", isnull(dbo.HorarioIniRefFim(DiasProcEmpregado.Horario1, DiasProcEmpregado.DiaDeSemana, '-'),'') As [Horário]";
				}
				else
				{
					strHorario = ", isnull(dbo.HorarioIniRefFim(DiasProcEmpregado.Horario, DiasProcEmpregado.DiaDeSemana, '-'),'') As [Horário]";
				}
				if (blnOcultarHorario)
					strHorario = ", Null As [Horário]";
				// localizacao
				if (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao)
					strLocalizacao = ", Null As [Localização]";
				else
					strLocalizacao = ", Ponto.IdObjecto As [Localização]";

				// The outer select reads from pivot result p. Its punch columns are exactly those
				// of strCamposPivot, so both must come from the same loop.
				strConsulta = "SELECT [Núm], Nome, [Centro Custo], [Oficina/Secção], [Horário], [Localização], Dia, Data" + (strCamposPivot == "" ? "" : ", ") + strCamposPivot + ", Total, Saldo";

				if (Strings.InStr(strSqlFiltroPublic, "Manual") != 0 & ChkVisualizarTotais.Checked)
				{
					// Counts the day's punches with Manual -1 or -6 that have a time. This exact
					// text is replaced again when the grid union is built.
					strConsulta = strConsulta + ", (Select Count(Ponto.DataHoraHorario) From Ponto Where Ponto.Manual In(-1,-6) And Not Ponto.DataHoraHorario Is Null And Ponto.NumeroEmpregado=P.NumeroEmpregado2 And Ponto.Data=P.Data) As [Nº Picagens]";
				}

				strConsulta = strConsulta + ", Null As Km";

				// Times are padded to two digits: 7:05 gives right('0'+'7',2) = "07" and "05", so
				// "07:05". The saldo gets '-' or a non-breaking space in front, which keeps the
				// column width the same.
				strConsulta = strConsulta + ", Notas, JustificacaoExtra, DiadeSemana, NumeroEmpregado2, Data2, Tipo FROM (SELECT Ponto.NumeroEmpregado As [Núm], Pessoal.Nome" + strcentrocusto1 + strOficina + strHorario + strLocalizacao + ", Cast(Ponto.Data As Date) as Dia, Cast(Ponto.Data As Date) as Data, right('0' + ltrim(str(Datepart(Hour, DataHoraHorario))),2) + ':' + right('0' + ltrim(str(Datepart(Minute, DataHoraHorario))),2) + cast(Manual as char)  As DataHoraHorario, right('0' + ltrim(str(Datepart(Hour, qryHorasEmpregadoNormais.Horas))),2) + ':' + right('0' + ltrim(str(Datepart(Minute, qryHorasEmpregadoNormais.Horas))),2) AS Total, Case When qryHorasEmpregadoSaldos.Sinal=-1 Then '-' Else '\u00A0' End + right('0' + ltrim(str(Datepart(Hour, qryHorasEmpregadoSaldos.Horas))),2) + ':' + right('0' + ltrim(str(Datepart(Minute, qryHorasEmpregadoSaldos.Horas))),2)  AS Saldo,";

				strConsulta = strConsulta + " Null As Km,";

				if (blnOcultarNotas)
					strConsulta = strConsulta + " Null As Notas,";
				else
					strConsulta = strConsulta + " Case When qryHorasEmpregadoNormais.JustificacaoExtra Is Null Then Null Else (Select JustificacaoExtras.Descricao From JustificacaoExtras Where JustificacaoExtras.JustificacaoExtra=qryHorasEmpregadoNormais.JustificacaoExtra) End As Notas,";
				strConsulta = strConsulta + " qryHorasEmpregadoNormais.JustificacaoExtra,";
				// OrdemEntradaDia becomes two-digit text (3 gives "03"), so its values match the
				// pivot column names [01] to [NN].
				strConsulta = strConsulta + " Right('0' + RTrim(Cast(Ponto.OrdemEntradaDia as Char)), 2) As OrdemEntradaDia, " + TabelaDPE + ".DiadeSemana,";
				strConsulta = strConsulta + " Ponto.NumeroEmpregado As NumeroEmpregado2, Ponto.Data As Data2, 1 As Tipo" + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? ", Null As IdObjecto" : ", Ponto.IdObjecto");

				// Saldo query for the punches-only join. Unlike the cross-tab version, it has no
				// positive-employee condition.
				strqryHorasSaldos = "SELECT HorasEmpregado.NumeroEmpregado, HorasEmpregado.Data, HorasEmpregado.DataInicio, HorasEmpregado.Horas, HorasEmpregado.Minutos, HorasEmpregado.Sinal";
				strqryHorasSaldos = strqryHorasSaldos + " FROM HorasEmpregado";
				strqryHorasSaldos = strqryHorasSaldos + " WHERE HorasEmpregado.TipoHora=4";
				strqryHorasSaldos = strqryHorasSaldos + " And HorasEmpregado.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "'";

				// Here Ponto is the whole table, not the period-limited derived table, so every ON
				// repeats the period condition.
				strConsulta = strConsulta + " From (CentroCusto RIGHT JOIN " + TabelaDPE + " ON CentroCusto.CentroCusto = " + TabelaDPE + ".CentroCusto) INNER JOIN";
				strConsulta = strConsulta + " (Pessoal INNER JOIN ((Ponto LEFT JOIN (" + strqryHorasEmpregado + ") As qryHorasEmpregadoNormais ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And (Ponto.NumeroEmpregado = qryHorasEmpregadoNormais.NumeroEmpregado) AND (Ponto.Data = qryHorasEmpregadoNormais.Data))";
				strConsulta = strConsulta + " LEFT JOIN (" + strqryHorasSaldos + ") As qryHorasEmpregadoSaldos ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And (Ponto.NumeroEmpregado = qryHorasEmpregadoSaldos.NumeroEmpregado) AND (Ponto.Data = qryHorasEmpregadoSaldos.Data))";
				strConsulta = strConsulta + " ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And Pessoal.NumeroEmpregado = Ponto.NumeroEmpregado)";
				strConsulta = strConsulta + " ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And (" + TabelaDPE + "." + TabelaDPEData + " = Ponto.Data) AND (" + TabelaDPE + ".NumeroEmpregado = Ponto.NumeroEmpregado)";

				//Total
				strSqlTotais = "SELECT Null As [Núm], Null As Nome, Null As[Centro Custo], Null As [Oficina/Secção], Null As [Horário], Null As [Localização]";
				strSqlTotais = strSqlTotais + ", Null As Dia, Null As Data, " + strCamposPivotTotais;
				// Hours come from integer division and minutes from the remainder. 545 minutes
				// gives 9 and 5, so "9:05", padded up to 4 characters with non-breaking spaces.
				// For the saldo, the signed sum of -125 gives -2 hours and Abs(-125)%60 = 5, so
				// "-2:05".
				strSqlTotais = strSqlTotais + ", right('\u00A0' + ltrim(str(Sum(qryTotaisRefCruzada.MinutosDia)/60)),4) + ':' + right('0' + ltrim(str(Sum(qryTotaisRefCruzada.MinutosDia)%60)),2) AS Total";
				strSqlTotais = strSqlTotais + ", right('\u00A0' + ltrim(str(Cast(Sum(Cast(qryTotaisRefCruzada.MinutosSaldoDia As Real)*qryTotaisRefCruzada.Sinal) As Int)/60)),4) + ':' + right('0' + ltrim(str(Abs(Cast(Sum(Cast(qryTotaisRefCruzada.MinutosSaldoDia As Real)*qryTotaisRefCruzada.Sinal) As Int))%60)),2) AS Saldo";
				strSqlTotais = strSqlTotais + ", Null As Km, Null As Notas, Null As JustificacaoExtra, Null As DiadeSemana";
				// Totals key: the employee, today's date and Tipo 2, for the union order.
				strSqlTotais = strSqlTotais + ", qryTotaisRefCruzada.NumeroEmpregado As NumeroEmpregado2, GetDate() As Data2, 2 As Tipo";
				// Like the export totals of the extras view, this refers to qryTotaisRefCruzada by
				// name.
				strSqlTotais = strSqlTotais + " FROM " + TabelaDPE + " INNER JOIN (qryTotaisRefCruzada INNER JOIN Pessoal ON qryTotaisRefCruzada.NumeroEmpregado = Pessoal.NumeroEmpregado)";
				strSqlTotais = strSqlTotais + " ON (" + TabelaDPE + "." + TabelaDPEData + " = qryTotaisRefCruzada.Data)";
				strSqlTotais = strSqlTotais + " AND (" + TabelaDPE + ".NumeroEmpregado = qryTotaisRefCruzada.NumeroEmpregado)";

				// Each hidden column is left out under the same flags as in the export select.
				// This keeps the column counts equal, as the Union requires.
				strSqlTotaisExportar = "SELECT Null As [Núm], Null As Nome" + (blnOcultarCentroCusto ? "" : ", Null As [Centro Custo]") + (blnOcultarOficina ? "" : ", Null As [Oficina/Secção]");
				strSqlTotaisExportar = strSqlTotaisExportar + (blnOcultarHorario ? "" : ", Null As [Horário]") + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? "" : ", Null As [Localização]") + ", Null As Dia, Null As Data, " + strCamposPivotTotais;
				strSqlTotaisExportar = strSqlTotaisExportar + ", right('\u00A0' + ltrim(str(Sum(qryTotaisRefCruzada.MinutosDia)/60)),4) + ':' + right('0' + ltrim(str(Sum(qryTotaisRefCruzada.MinutosDia)%60)),2) AS Total";
				strSqlTotaisExportar = strSqlTotaisExportar + ", '\u00A0' + right('\u00A0' + ltrim(str(Cast(Sum(Cast(qryTotaisRefCruzada.MinutosSaldoDia As Real)*qryTotaisRefCruzada.Sinal) As Int)/60)),4) + ':' + right('0' + ltrim(str(Abs(Cast(Sum(Cast(qryTotaisRefCruzada.MinutosSaldoDia As Real)*qryTotaisRefCruzada.Sinal) As Int))%60)),2) AS Saldo";
				strSqlTotaisExportar = strSqlTotaisExportar + (blnOcultarNotas ? "" : ", Null As Notas") + ", Null As DiadeSemana, qryTotaisRefCruzada.NumeroEmpregado As NumeroEmpregado2, GetDate() As Data2, 2 As Tipo, Null As IdObjecto";
				strSqlTotaisExportar = strSqlTotaisExportar + " FROM " + TabelaDPE + " INNER JOIN (qryTotaisRefCruzada INNER JOIN Pessoal ON qryTotaisRefCruzada.NumeroEmpregado = Pessoal.NumeroEmpregado)";
				strSqlTotaisExportar = strSqlTotaisExportar + " ON (" + TabelaDPE + "." + TabelaDPEData + " = qryTotaisRefCruzada.Data)";
				strSqlTotaisExportar = strSqlTotaisExportar + " AND (" + TabelaDPE + ".NumeroEmpregado = qryTotaisRefCruzada.NumeroEmpregado)";

				// Header names separated by ';' for the export, built from the same hide flags as
				// the export select.
				strSQLExportarHeader = "[Núm]; Nome" + (blnOcultarCentroCusto ? "" : "; [Centro Custo]") + (blnOcultarOficina ? "" : "; [Oficina/Secção]") + (blnOcultarHorario ? "" : "; [Horário]") + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? "" : "; IdObjecto") + "; Dia; Data" + (strCamposGrelhaExportar == "" ? "" : ";") + strCamposGrelhaExportar + "; Total" + (blnOcultarSaldo ? "" : "; Saldo");
				if (!blnOcultarNotas)
					strSQLExportarHeader = strSQLExportarHeader + "; Notas";

				strSQLExportar = "SELECT [Núm], Nome" + (blnOcultarCentroCusto ? "" : ", [Centro Custo]") + (blnOcultarOficina ? "" : ", [Oficina/Secção]") + (blnOcultarHorario ? "" : ", [Horário]") + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? "" : ", [Localização]") + ", Dia, Data " + (strCamposSelect == "" ? "" : ",") + strCamposSelect + ", Total, Saldo";
				strSQLExportar = strSQLExportar + (!blnOcultarNotas ? ", Notas" : "") + ",DiadeSemana, NumeroEmpregado2, Data2, Tipo, idObjecto";
				strSQLExportar = strSQLExportar + " FROM (SELECT Ponto.NumeroEmpregado As [Núm], Pessoal.Nome";
				strSQLExportar = strSQLExportar + (blnOcultarCentroCusto ? "" : strcentrocusto1) + (blnOcultarOficina ? "" : strOficina) + (blnOcultarHorario ? "" : strHorario) + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? "" : strLocalizacao);
				// Dia comes from dbo.DiaSemana over datePart(dw). That number depends on the
				// session's DATEFIRST setting.
				strSQLExportar = strSQLExportar + ", dbo.DiaSemana(datePart(dw,Ponto.Data)) as Dia, Cast(Ponto.Data As Date) as Data, right('0' + ltrim(str(Datepart(Hour, DataHoraHorario))),2) + ':' + right('0' + ltrim(str(Datepart(Minute, DataHoraHorario))),2) As DataHoraHorario";
				strSQLExportar = strSQLExportar + ", right('0' + ltrim(str(Datepart(Hour, qryHorasEmpregadoNormais.Horas))),2) + ':' + right('0' + ltrim(str(Datepart(Minute, qryHorasEmpregadoNormais.Horas))),2) AS Total";
				// The exported saldo uses '.' between hours and minutes, while the grid uses ':'.
				strSQLExportar = strSQLExportar + ", Case When qryHorasEmpregadoSaldos.Sinal=-1 Then '-' Else '\u00A0' End + right('0' + ltrim(str(Datepart(Hour, qryHorasEmpregadoSaldos.Horas))),2) + '.' + right('0' + ltrim(str(Datepart(Minute, qryHorasEmpregadoSaldos.Horas))),2)  AS Saldo";
				if (!blnOcultarNotas)
					strSQLExportar = strSQLExportar + ", Case When qryHorasEmpregadoNormais.JustificacaoExtra Is Null Then Null Else (Select JustificacaoExtras.Descricao From JustificacaoExtras Where JustificacaoExtras.JustificacaoExtra=qryHorasEmpregadoNormais.JustificacaoExtra) End As Notas";
				strSQLExportar = strSQLExportar + ", " + TabelaDPE + ".DiadeSemana, Ponto.NumeroEmpregado As NumeroEmpregado2, Ponto.Data As Data2, 1 As Tipo" + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? ", Null As IdObjecto" : ", Ponto.IdObjecto");
				strSQLExportar = strSQLExportar + ", Right('0' + RTrim(Cast(Ponto.OrdemEntradaDia as Char)), 2) As OrdemEntradaDia";
				strSQLExportar = strSQLExportar + " From (CentroCusto RIGHT JOIN " + TabelaDPE + " ON CentroCusto.CentroCusto = " + TabelaDPE + ".CentroCusto) INNER JOIN (Pessoal INNER JOIN ((Ponto LEFT JOIN (" + strqryHorasEmpregado + ") As qryHorasEmpregadoNormais ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And (Ponto.NumeroEmpregado = qryHorasEmpregadoNormais.NumeroEmpregado) AND (Ponto.Data = qryHorasEmpregadoNormais.Data)) LEFT JOIN qryHorasEmpregadoSaldos ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And (Ponto.NumeroEmpregado = qryHorasEmpregadoSaldos.NumeroEmpregado) AND (Ponto.Data = qryHorasEmpregadoSaldos.Data)) ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And Pessoal.NumeroEmpregado = Ponto.NumeroEmpregado) ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And (" + TabelaDPE + "." + TabelaDPEData + " = Ponto.Data) AND (" + TabelaDPE + ".NumeroEmpregado = Ponto.NumeroEmpregado)";

				strSQLExportarWord = "SELECT [Núm], Nome" + (blnOcultarCentroCusto ? "" : ", [Centro Custo]") + (blnOcultarOficina ? "" : ", [Oficina/Secção]") + (blnOcultarHorario ? "" : ", [Horário]") + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? "" : ", [Localização]") + ", Dia, Data " + (strCamposGrelha == "" ? "" : ",") + strCamposGrelha + ", Total, Saldo";
				strSQLExportarWord = strSQLExportarWord + (!blnOcultarNotas ? ", Notas" : "") + ",DiadeSemana, NumeroEmpregado2, Data2, Tipo, idObjecto";
				strSQLExportarWord = strSQLExportarWord + " FROM (SELECT Ponto.NumeroEmpregado As [Núm], Pessoal.Nome";
				strSQLExportarWord = strSQLExportarWord + (blnOcultarCentroCusto ? "" : strcentrocusto1) + (blnOcultarOficina ? "" : strOficina) + (blnOcultarHorario ? "" : strHorario) + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? "" : strLocalizacao);
				strSQLExportarWord = strSQLExportarWord + ", dbo.DiaSemana(datePart(dw,Ponto.Data)) as Dia, Cast(Ponto.Data As Date) as Data, right('0' + ltrim(str(Datepart(Hour, DataHoraHorario))),2) + ':' + right('0' + ltrim(str(Datepart(Minute, DataHoraHorario))),2) As DataHoraHorario";
				strSQLExportarWord = strSQLExportarWord + ", right('0' + ltrim(str(Datepart(Hour, qryHorasEmpregadoNormais.Horas))),2) + ':' + right('0' + ltrim(str(Datepart(Minute, qryHorasEmpregadoNormais.Horas))),2) AS Total";
				strSQLExportarWord = strSQLExportarWord + ", Case When qryHorasEmpregadoSaldos.Sinal=-1 Then '-' Else '\u00A0' End + right('0' + ltrim(str(Datepart(Hour, qryHorasEmpregadoSaldos.Horas))),2) + '.' + right('0' + ltrim(str(Datepart(Minute, qryHorasEmpregadoSaldos.Horas))),2)  AS Saldo";
				if (!blnOcultarNotas)
					strSQLExportarWord = strSQLExportarWord + ", Case When qryHorasEmpregadoNormais.JustificacaoExtra Is Null Then Null Else (Select JustificacaoExtras.Descricao From JustificacaoExtras Where JustificacaoExtras.JustificacaoExtra=qryHorasEmpregadoNormais.JustificacaoExtra) End As Notas";
				strSQLExportarWord = strSQLExportarWord + ", " + TabelaDPE + ".DiadeSemana, Ponto.NumeroEmpregado As NumeroEmpregado2, Ponto.Data As Data2, 1 As Tipo" + (blnOcultarLocalizacao & blnOcultarLocalizacaoDescricao ? ", Null As IdObjecto" : ", Ponto.IdObjecto");
				strSQLExportarWord = strSQLExportarWord + ", Right('0' + RTrim(Cast(Ponto.OrdemEntradaDia as Char)), 2) As OrdemEntradaDia";
				strSQLExportarWord = strSQLExportarWord + " From (CentroCusto RIGHT JOIN " + TabelaDPE + " ON CentroCusto.CentroCusto = " + TabelaDPE + ".CentroCusto) INNER JOIN (Pessoal INNER JOIN ((Ponto LEFT JOIN (" + strqryHorasEmpregado + ") As qryHorasEmpregadoNormais ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And (Ponto.NumeroEmpregado = qryHorasEmpregadoNormais.NumeroEmpregado) AND (Ponto.Data = qryHorasEmpregadoNormais.Data)) LEFT JOIN qryHorasEmpregadoSaldos ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And (Ponto.NumeroEmpregado = qryHorasEmpregadoSaldos.NumeroEmpregado) AND (Ponto.Data = qryHorasEmpregadoSaldos.Data)) ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And Pessoal.NumeroEmpregado = Ponto.NumeroEmpregado) ON  Ponto.Data Between '" + dtaDataInicio.ToString("yyyy-MM-dd") + "' And '" + dtaDataFim.ToString("yyyy-MM-dd") + "' And (" + TabelaDPE + "." + TabelaDPEData + " = Ponto.Data) AND (" + TabelaDPE + ".NumeroEmpregado = Ponto.NumeroEmpregado)";

				// A bare " Categoria " is qualified as Pessoal.Categoria, so it resolves against
				// Pessoal in the joined query.
				strSqlFiltroPublic = strSqlFiltroPublic.Replace(" Categoria ", " Pessoal.Categoria ");

				// Final conditions by mode and permission, written to the grid, both exports and
				// both totals queries. For the totals, Ponto. is renamed to qryTotaisRefCruzada.
				// With no matching case the method shows a message and returns.
				if (lngNumeroEmpregado >= 1)
				{
					strConsulta = strConsulta + " WHERE (Ponto.Anulado=0 Or Ponto.DataHoraHorario Is Null) And Ponto.NumeroEmpregado = " + lngNumeroEmpregado.ToString() + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic;
					strSQLExportar = strSQLExportar + " WHERE (Ponto.Anulado=0 Or Ponto.DataHoraHorario Is Null) And Ponto.NumeroEmpregado = " + lngNumeroEmpregado.ToString() + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic;
					strSQLExportarWord = strSQLExportarWord + " WHERE (Ponto.Anulado=0 Or Ponto.DataHoraHorario Is Null) And Ponto.NumeroEmpregado = " + lngNumeroEmpregado.ToString() + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic;
					strSqlTotais = strSqlTotais + " WHERE qryTotaisRefCruzada.NumeroEmpregado = " + lngNumeroEmpregado.ToString() + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic.Replace("Ponto.", "qryTotaisRefCruzada.");
					strSqlTotaisExportar = strSqlTotaisExportar + " WHERE qryTotaisRefCruzada.NumeroEmpregado = " + lngNumeroEmpregado.ToString() + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic.Replace("Ponto.", "qryTotaisRefCruzada.");
				}
				else if (permissoes.Pessoal)
				{
					strConsulta = strConsulta + " And (Ponto.Anulado=0 Or DataHoraHorario Is Null) And Ponto.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic + (strFiltroRelogios != "" ? " And " : "") + strFiltroRelogios;
					strSQLExportar = strSQLExportar + " And (Ponto.Anulado=0 Or DataHoraHorario Is Null) And Ponto.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic + (strFiltroRelogios != "" ? " And " : "") + strFiltroRelogios;
					strSQLExportarWord = strSQLExportarWord + " And (Ponto.Anulado=0 Or DataHoraHorario Is Null) And Ponto.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic + (strFiltroRelogios != "" ? " And " : "") + strFiltroRelogios;
					strSqlTotais = strSqlTotais + " And qryTotaisRefCruzada.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic.Replace("Ponto.", "qryTotaisRefCruzada.");
					strSqlTotaisExportar = strSqlTotaisExportar + " And qryTotaisRefCruzada.NumeroEmpregado =" + Conversions.ToString(login.NumeroEmpregado) + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic.Replace("Ponto.", "qryTotaisRefCruzada.");
				}
				else if (permissoes.utilizadorAdministrador() | permissoes.Pessoal | !blnACL)
				{
					// Outside single-employee mode, employee numbers of 0 and below are left out.
					strConsulta = strConsulta + " WHERE (Ponto.Anulado=0 Or DataHoraHorario Is Null) And Ponto.NumeroEmpregado > 0 " + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic + (strFiltroRelogios != "" ? " And " : "") + strFiltroRelogios;
					strSQLExportar = strSQLExportar + " WHERE (Ponto.Anulado=0 Or DataHoraHorario Is Null) And Ponto.NumeroEmpregado > 0 " + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic + (strFiltroRelogios != "" ? " And " : "") + strFiltroRelogios;
					strSQLExportarWord = strSQLExportarWord + " WHERE (Ponto.Anulado=0 Or DataHoraHorario Is Null) And Ponto.NumeroEmpregado > 0 " + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic + (strFiltroRelogios != "" ? " And " : "") + strFiltroRelogios;
					strSqlTotais = strSqlTotais + (strSqlFiltroPublic != "" ? " WHERE " : "") + strSqlFiltroPublic.Replace("Ponto.", "qryTotaisRefCruzada.");
					strSqlTotaisExportar = strSqlTotaisExportar + (strSqlFiltroPublic != "" ? " WHERE " : "") + strSqlFiltroPublic.Replace("Ponto.", "qryTotaisRefCruzada.");
				}
				else if (blnACL)
				{
					strConsulta = strConsulta + " WHERE (Ponto.Anulado=0 Or DataHoraHorario Is Null) And " + strFiltroPessoalCentrosCusto + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic + (strFiltroRelogios != "" ? " And " : "") + strFiltroRelogios;
					strSQLExportar = strSQLExportar + " WHERE (Ponto.Anulado=0 Or DataHoraHorario Is Null) And " + strFiltroPessoalCentrosCusto + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic + (strFiltroRelogios != "" ? " And " : "") + strFiltroRelogios;
					strSQLExportarWord = strSQLExportarWord + " WHERE (Ponto.Anulado=0 Or DataHoraHorario Is Null) And " + strFiltroPessoalCentrosCusto + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic + (strFiltroRelogios != "" ? " And " : "") + strFiltroRelogios;
					strSqlTotais = strSqlTotais + " WHERE " + Strings.Replace(strFiltroPessoalCentrosCusto, "Ponto.", "qryTotaisRefCruzada.") + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic.Replace("Ponto.", "qryTotaisRefCruzada.");
					strSqlTotaisExportar = strSqlTotaisExportar + " WHERE " + Strings.Replace(strFiltroPessoalCentrosCusto, "Ponto.", "qryTotaisRefCruzada.") + (strSqlFiltroPublic != "" ? " And " : "") + strSqlFiltroPublic.Replace("Ponto.", "qryTotaisRefCruzada.");
				}
				else
				{
					lblMsg.ForeColor = System.Drawing.Color.Blue;
					lblMsg.Text = "Não existem registos para o filtro indicado";
					lblMsg.Visible = true;
					return;
				}

				// Parte respeitante ao ponto e ao valor selecionado no cboDiasPonto (0 = Todos, 1 = Completos, 2 = Incompletos)
				if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0 | Conversions.ToDouble(cboDiasPonto.SelectedValue) != 2)
				{
					// A RegistosDia filter always keeps only non-cancelled punches, whatever the
					// combo value.
					if (Conversions.ToDouble(cboDiasPonto.SelectedValue) == 0 | Strings.InStr(strSqlFiltroPublic, "RegistosDia") != 0)
					{
						strConsulta = strConsulta + " And Ponto.Anulado=0 ";
						strSQLExportar = strSQLExportar + " And Ponto.Anulado=0 ";
						strSQLExportarWord = strSQLExportarWord + " And Ponto.Anulado=0 ";

						// inseridas as faltas
						if (strFiltroPessoal != "" & Strings.InStr(strSqlFiltroPublic, "RegistosDia IN (0,1") != 0)
						{
							// Days with a TipoHora 1 row and no CodigoFalta are also accepted.
							// Such rows are matched to the employee and the person filter through
							// the HorasEmpregado columns.
							strConsulta = strConsulta + " Or Ponto.Data In  (Select HorasEmpregado.Data From HorasEmpregado Where TipoHora=1 And CodigoFalta Is Null And Ponto.NumeroEmpregado=HorasEmpregado.NumeroEmpregado And " + strFiltroPessoal.Replace("Ponto.", "HorasEmpregado.") + ")";
							strSQLExportar = strSQLExportar + " Or Ponto.Data In  (Select HorasEmpregado.Data From HorasEmpregado Where TipoHora=1 And CodigoFalta Is Null And Ponto.NumeroEmpregado=HorasEmpregado.NumeroEmpregado And " + strFiltroPessoal.Replace("Ponto.", "HorasEmpregado.") + ")";
							strSQLExportarWord = strSQLExportarWord + " Or Ponto.Data In  (Select HorasEmpregado.Data From HorasEmpregado Where TipoHora=1 And CodigoFalta Is Null And Ponto.NumeroEmpregado=HorasEmpregado.NumeroEmpregado And " + strFiltroPessoal.Replace("Ponto.", "HorasEmpregado.") + ")";
						}
					}
					else if (Conversions.ToDouble(cboDiasPonto.SelectedValue) == 1 & Strings.InStr(strSqlFiltroPublic, "RegistosDia") == 0)
					{
						strConsulta = strConsulta + " And (Ponto.Anulado=0 Or Ponto.Situacao=2)";
						strSQLExportar = strSQLExportar + " And (Ponto.Anulado=0 Or Ponto.Situacao=2)";
						strSQLExportarWord = strSQLExportarWord + " And (Ponto.Anulado=0 Or Ponto.Situacao=2)";
					}
				}

				// atribuir colunas
				if (strFiltroPontosNulos != "")
				{
					// Closes the inner select and pivots Min(DataHoraHorario) into the listed
					// columns. With no columns (maxPontosDia 0), [01] and [02] are used. The
					// null-position filter is applied after the pivot, where those columns exist.
					strConsulta = strConsulta + " ) as s PIVOT ( Min(DataHoraHorario)  FOR OrdemEntradaDia In (" + (strCamposPivot == "" ? "[01],[02]" : strCamposPivot) + ") ) AS p " + " Where " + strFiltroPontosNulos;
				}
				else
				{
					strConsulta = strConsulta + " ) as s PIVOT ( Min(DataHoraHorario)  FOR OrdemEntradaDia In (" + (strCamposPivot == "" ? "[01],[02]" : strCamposPivot) + ") ) AS p ";
				}

				// agrupar colunas para os totais
				strSqlTotais = strSqlTotais + " Group By qryTotaisRefCruzada.NumeroEmpregado";

				// união com os totais
				if (ChkVisualizarTotais.Checked & Strings.InStr(strSqlTotais, "Manual") != 0)
				{
					// When Manual is in the totals and totals are shown, the day rows lose the
					// punch count. A summary row per employee, which sums [Nº Picagens] over the
					// unchanged query, is unioned in. The replaced text must match the subquery
					// added above exactly.
					strSqlGrelha = strConsulta.Replace("(Select Count(Ponto.DataHoraHorario) From Ponto Where Ponto.Manual In(-1,-6) And Not Ponto.DataHoraHorario Is Null And Ponto.NumeroEmpregado=P.NumeroEmpregado2 And Ponto.Data=P.Data)", "Null");
					strSqlGrelha = strSqlGrelha + " Union ";
					strSqlGrelha = strSqlGrelha + "SELECT Null As [Núm], Null As Nome, Null As[Centro Custo], Null As [Oficina/Secção], Null As [Horário], Null As [Localização], Null As Dia, Null As Data";
					strSqlGrelha = strSqlGrelha + ", " + strCamposPivotTotais;
					strSqlGrelha = strSqlGrelha + ", Null AS Total, Null AS Saldo, Sum([Nº Picagens]) As [Nº Picagens], Null As Km, Null As Notas, Null As JustificacaoExtra, Null As DiadeSemana, pp.NumeroEmpregado2, GetDate() As Data2, 2 As Tipo From (" + strConsulta + ") As PP Group By PP.NumeroEmpregado2";
					strSqlGrelha = strSqlGrelha + " Order By NumeroEmpregado2, Data2, Tipo";
				}
				else
				{
					strSqlGrelha = strConsulta + " Union " + strSqlTotais + " Order By NumeroEmpregado2, Data2, Tipo";
				}

				// The saved order is moved to the output aliases, with NumeroEmpregado written as
				// [Núm].
				strOrdenacao = strOrdenacao.Replace("Pessoal.", "").Replace("Ponto.", "").Replace("NumeroEmpregado", "[Núm]");
				strConsulta = strConsulta + " Order By " + (strOrdenacao != "" ? strOrdenacao : "[Núm], Data");

				strSQLExportar = strSQLExportar + " ) as s PIVOT ( Min(DataHoraHorario) ";
				strSQLExportar = strSQLExportar + " FOR OrdemEntradaDia In (" + (strCamposPivot == "" ? "[01],[02]" : strCamposPivot) + ") ) AS p ";

				strSQLExportarWord = strSQLExportarWord + " ) as s PIVOT ( Min(DataHoraHorario) ";
				strSQLExportarWord = strSQLExportarWord + " FOR OrdemEntradaDia In (" + (strCamposPivot == "" ? "[01],[02]" : strCamposPivot) + ") ) AS p ";

				strSqlTotaisExportar = strSqlTotaisExportar + " Group By qryTotaisRefCruzada.NumeroEmpregado";

				strSQLExportacaoTotais = strSQLExportar + " Union " + strSqlTotaisExportar + " Order By NumeroEmpregado2, Data2, Tipo";
				strSQLExportacaoWordTotais = strSQLExportarWord + " Union " + strSqlTotaisExportar + " Order By NumeroEmpregado2, Data2, Tipo";

				strSQLExportar = strSQLExportar + " Order By [Núm], Data";
				strSQLExportarWord = strSQLExportarWord + " Order By [Núm], Data";

				// Option 3 shows the export query re-sorted by office and schedule in the grid.
				if (Conversions.ToDouble(cboDiasPonto.SelectedValue) == 3)
				{
					strConsulta = ExportarPontoOficinaHorarioExcel(strSQLExportar);
				}
			}

			// Mode -1 publishes a query for employee 0. This same text is what the grid is filled
			// from below.
			if (lngNumeroEmpregado == -1)
			{
				strcamposhtml = "Select * From Ponto Where NumeroEmpregado=0";
				LordaVex.Relatorios.DefinirSQL(strcamposhtml);
			}
			else
			{
				// os totais estão juntos com as picagens
				if (ChkVisualizarTotais.Checked & strSqlGrelha != "" & Strings.InStr(strSqlTotais, "Manual") == 0)
				{
					// With totals shown and no Manual in them, the grid, Variaveis and both
					// exports switch to the versions with totals rows. Otherwise the grid uses the
					// union only when saldo anterior rows exist, and the bare day query when they
					// do not.
					strcamposhtml = strSqlGrelha;
					LordaVex.Variaveis.DefinirSQL(strcamposhtml);

					strSQLExportar = strSQLExportacaoTotais;
					strSQLExportarWord = strSQLExportacaoWordTotais;
				}
				else
				{
					if (strSqlSaldoAnterior != "")
					{
						strcamposhtml = strSqlGrelha;
					}
					else
					{
						strcamposhtml = strConsulta;
					}
				}

				LordaVex.Relatorios.DefinirSQL(strcamposhtml);
				LordaVex.Relatorios.DefinirSqlFiltro(strSqlFiltroPublic);
			}

			intFiltro = 4;

			// In mode 0 with the extras view and the banco de horas shown, the start date for
			// carrying the saldo forward is computed, and so is the list of compensation falta
			// codes.
			if (lngNumeroEmpregado == 0 & !blnOcultarExtrasFaltasWeb & !blnOcultarAcumuladoBH)
			{
				// para efeitos de compensação de banco de horas: data a partir da qual se considera o saldo anterior
				dtDataInicioProcessamento = new DateTime();
				// Runs only when the filter does not use RegistosDia, Horario or DiadeSemana,
				// because these queries have no TabelaDPE join for them. It also requires the
				// cross-tab query to exist and, unless there is a clock filter, no Ponto.Manual
				// condition.
				if (Strings.InStr(strSqlFiltroPublic, "RegistosDia") == 0 & Strings.InStr(strSqlFiltroPublic, "Horario") == 0 & Strings.InStr(strSqlFiltroPublic, "DiadeSemana") == 0 & strqryPontoRefCruzadaHorasEmpregado != "" & (Strings.InStr(strSqlFiltroPublic, "Ponto.Manual") == 0 | strFiltroRelogios != ""))
				{
					// The earliest day in the cross-tab for the period becomes the first candidate
					// for the start date.
					strConsulta = "SELECT  Min(qryPontoRefCruzada.Data) As Data FROM (" + strqryPontoRefCruzadaHorasEmpregado + ") As qryPontoRefCruzada ";

					intFiltro = 6;

					dtbMaxPontos = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecReader(strConsulta);

					if (dtbMaxPontos.Rows.Count > 0 && !Convert.IsDBNull(dtbMaxPontos.Rows[0][0]))
					{
						dtDataInicioProcessamento = Conversions.ToDate(dtbMaxPontos.Rows[0][0]);
					}
					dtbMaxPontos.Clear();

					// The day-status clauses added earlier are removed as exact text before the
					// filter is moved onto qryControloExtrasAnteriores. Any change to those
					// clauses must be mirrored here.
					strFiltroControloExtras = strSqlFiltroPublic.Replace("And qryPontoRefCruzada.Anulado=0", "");
					strFiltroControloExtras = strFiltroControloExtras.Replace("And (qryPontoRefCruzada.Anulado=0 Or qryPontoRefCruzada.Situacao=2)", "");
					strFiltroControloExtras = strFiltroControloExtras.Replace("And qryPontoRefCruzadaFaltas.NumeroEmpregadoF Is Null", "");
					strFiltroControloExtras = strFiltroControloExtras.Replace("qryPontoRefCruzada.", "qryControloExtrasAnteriores.");

					strConsulta = "SELECT  Min(qryControloExtrasAnteriores.Data) As Data FROM qryControloExtrasAnteriores WHERE " + strFiltroControloExtras;
					intFiltro = 6;
					dtbMaxPontos = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecReader(strConsulta);

					// The second date wins only if it is earlier. If the first query found
					// nothing, dtDataInicioProcessamento is still the default date, which is never
					// greater, so it stays unchanged.
					if (dtbMaxPontos.Rows.Count > 0 && !Convert.IsDBNull(dtbMaxPontos.Rows[0]["Data"]) && Operators.ConditionalCompareObjectGreater(dtDataInicioProcessamento, dtbMaxPontos.Rows[0]["Data"], false))
					{
						dtDataInicioProcessamento = Conversions.ToDate(dtbMaxPontos.Rows[0]["Data"]);
					}
					dtbMaxPontos.Clear();
				}

				// códigos de falta de compensação
				strConsulta = "Select CodigoFalta From Faltas Where Faltas.TipoFalta=4";
				// Compensation falta codes (TipoFalta 4) are joined into an In list: codes 5 and 7
				// give "(5,7)". With none, the text stays "".
				intFiltro = 7;
				dtbMaxPontos = LordaVex.DAL.OLEDB.LigacaoFastOLEDB.FastExecReader(strConsulta);

				for (intC = 0; intC <= dtbMaxPontos.Rows.Count - 1; intC++)
				{
					strCodigosFaltaCompensacao = strCodigosFaltaCompensacao + (strCodigosFaltaCompensacao == "" ? "(" : ",") + dtbMaxPontos.Rows[intC][0];
				}

				if (strCodigosFaltaCompensacao != "")
					strCodigosFaltaCompensacao = strCodigosFaltaCompensacao + ")";

				dtbMaxPontos.Clear();
			}

			// These values are passed on even when not computed: the default date and "".
			intFiltro = 8;
			// utilizado para calcular os saldos e os horários
			LordaVex.Variaveis.DefinirDataInicioProcessamento(dtDataInicioProcessamento);

			intFiltro = 9;
			LordaVex.Variaveis.DefinirCodigosFaltaCompensacao(strCodigosFaltaCompensacao);

			intFiltro = 10;
			// The final grid SQL goes through the DataAdapter rather than the FastExec helpers.
			cligacao.DataAdapter.SelectCommand.CommandText = strcamposhtml;

			intFiltro = 11;
			cligacao.DataAdapter.Fill(dtbPonto);

			intFiltro = 12;
			this.grdDados.DataSource = dtbPonto;

			intFiltro = 13;
			this.grdDados.DataBind();

			// The column is added after DataBind, so it changes NumColunas but not the grid that
			// was already bound.
			if (blnOcultarExtrasFaltasWeb && maxPontosDia % 2 == 1)
				dtbPonto.Columns.Add(Strings.Right("0" + Conversion.Str(maxPontosDia + 1), 2));

			// NumColunas is a page member holding the column count of the bound table.
			NumColunas = dtbPonto.Columns.Count;

			intFiltro = 14;
			// maxPontosDia and the filter number are published for use outside this method. Val of
			// an empty filter number gives 0.
			LordaVex.Variaveis.DefinirmaxPontosDia(maxPontosDia);
			LordaVex.Variaveis.DefinirintFiltro((int)System.Math.Round(Conversion.Val(txtFiltro.Text)));

			intFiltro = 15;
			LordaVex.Variaveis.DefinirOcultarExtrasFaltasWeb(blnOcultarExtrasFaltasWeb);

			LordaVex.Relatorios.DefinirTitulo("Ponto pessoal");
			// Both export variants get the same header.
			LordaVex.Relatorios.DefinirSQLExportacaoHeader(strSQLExportarHeader);
			LordaVex.Relatorios.DefinirSQLExportacao(strSQLExportar);

			// usado para exportar todos
			LordaVex.Relatorios.DefinirSQLExportacaoHeader(strSQLExportarHeader);
			LordaVex.Relatorios.DefinirSQLExportacaoWord(strSQLExportarWord);

			intFiltro = 16;
			// In mode -1 an empty grid is what was asked for, so no message is shown.
			if (dtbPonto.Rows.Count == 0 & !(lngNumeroEmpregado == -1))
			{
				lblMsg.ForeColor = System.Drawing.Color.Blue;
				lblMsg.Text = "Não existem registos para o filtro indicado";
				lblMsg.Visible = true;
			}
		}
		catch (Exception ex)
		{
			// Messages containing "Transaction" are not shown. After any error the grid is cleared
			// by calling again in mode -1. That call's own failures do not recurse, because of the
			// -1 test.
			if (Strings.InStr(ex.Message, "Transaction") == 0)
			{
				this.lblMsg.ForeColor = System.Drawing.Color.Red;
				lblMsg.Text = "Erro: 0" + intFiltro.ToString() + " " + ex.Message;
				lblMsg.Visible = true;
			}

			// limpar a grelha
			if (lngNumeroEmpregado != -1)
				this.CarregaGrelha(-1, DateTime.MinValue, DateTime.MinValue, false, false);
		}
	}

	// Erros da importação de picagens
	void CarregaGrelhaErrosProcessamento()
	{
		// Lists every import or export error row, ordered by record number.
		grdErrosProcessamento.DataSource = LigacaoFastOLEDB.FastExecReader("Select * From ErrosImportacaoExportacao Order By ErrosImportacaoExportacao.NumeroRegisto");
		grdErrosProcessamento.DataBind();
	}

	// Escolhe o valor de cboDiasPonto e volta a carregar a grelha
	void cboDiasPontoActualizar(int intDiasPonto)
	{
		// Reloads in saved-filter mode after changing the combo. Called from the forced-falta
		// branch of CarregaGrelha, which returns straight after.
		cboDiasPonto.SelectedValue = intDiasPonto.ToString();
		CarregaGrelha(0, DateTime.Now, DateTime.MinValue, true, false);
	}

	// O filtro com os campos de Pessoal na tabela strTabela: pelo número de empregado onde a tabela não tem o campo.
	// strFiltro já traz os valores escritos (strValores); strFiltroAuxiliar, se houver, junta-se ao filtro.
	string AlterarFiltroPessoal(string strFiltro, string[,] strValores, string strFiltroAuxiliar, string strTabela)
	{
		// The result holds the conditions joined by " And ". Empty or null input gives an empty
		// result, because the single empty part is skipped.
		string strResultado = "";
		string strCondicao = "";
		// Splits on " And " without regard to case. The auxiliary filter, when present, is added
		// as one more part.
		string[] strPartes = System.Text.RegularExpressions.Regex.Split((strFiltro ?? "") + (string.IsNullOrEmpty(strFiltroAuxiliar) ? "" : " And " + strFiltroAuxiliar), " And ", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
		for (int intC = 0; intC < strPartes.Length; intC++)
		{
			// A Between is split across two parts. With "Pessoal.Categoria Between 1 And 3", the
			// first part "Pessoal.Categoria Between 1" has no " And " yet, so the loop continues
			// and rejoins it with "3" before processing.
			strCondicao = strCondicao + (strCondicao == "" ? "" : " And ") + strPartes[intC];
			// "Between x And y" continua na parte seguinte
			if (Strings.InStr(strCondicao, " Between ", CompareMethod.Text) != 0 && System.Text.RegularExpressions.Regex.Matches(strCondicao, " And ", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Count == 0 && intC + 1 < strPartes.Length)
				continue;
			if (strCondicao.Trim() != "")
			{
				// A condition on Pessoal.NumeroEmpregado is moved onto the target table's own
				// column. For example, "Pessoal.NumeroEmpregado = 5" becomes
				// "Ponto.NumeroEmpregado = 5". Any other Pessoal condition becomes a
				// NumeroEmpregado In (select from Pessoal) test on the target table. Conditions
				// with no Pessoal reference are kept as written.
				if (Strings.InStr(strCondicao, "Pessoal.NumeroEmpregado ") != 0)
					strCondicao = strCondicao.Replace("Pessoal.NumeroEmpregado ", strTabela + ".NumeroEmpregado ");
				else if (Strings.InStr(strCondicao, "Pessoal.") != 0)
					strCondicao = " " + strTabela + ".NumeroEmpregado In (Select Pessoal.NumeroEmpregado From Pessoal Where" + strCondicao + ") ";
				strResultado = strResultado + (strResultado == "" ? "" : " And ") + strCondicao;
			}
			// Reset so the next part starts a new condition, unless a pending Between kept it
			// open.
			strCondicao = "";
		}
		return strResultado;
	}

	// Opção 3 de cboDiasPonto: as linhas de strSql por oficina e horário
	string ExportarPontoOficinaHorarioExcel(string strSql)
	{
		// The last " Order By " is cut off before wrapping, since SQL Server rejects an ORDER BY
		// in a derived table without TOP. Office and schedule are sorted only when shown, because
		// hidden columns are not in the export select.
		int intOrdem = strSql.LastIndexOf(" Order By ", StringComparison.OrdinalIgnoreCase);
		return "Select * From (" + (intOrdem >= 0 ? strSql.Substring(0, intOrdem) : strSql) + ") As qryPontoOficinaHorario Order By " + (blnOcultarOficina ? "" : "[Oficina/Secção], ") + (blnOcultarHorario ? "" : "[Horário], ") + "[Núm], Data";
	}

	/// <summary>
	/// Returns SQL text formatting a minute count as hours:minutes, in the form traced in
	/// CarregaGrelha's totals (-125 gives "-2:05"). The expression text appears twice, so it is
	/// evaluated twice.
	/// </summary>
	static string FormatarMinutos(string strMinutos)
	{
		return "right('\u00A0' + ltrim(str(" + strMinutos + "/60)),4) + ':' + right('0' + ltrim(str(Abs(" + strMinutos + ")%60)),2)";
	}

	// Vista com extras e faltas: a lista de campos da grelha e, nas referências, as das exportações, dos totais e do saldo anterior.
	// Todas acabam em NumeroEmpregado2, Data2, Tipo, com as mesmas colunas, para as uniões e a ordenação de CarregaGrelha.
	string lercamposSql(string strFiltroPessoal, ref string strCamposSelect, ref string strCamposGrelha, ref string strCamposGrelhaExportar, ref string strcamposgrelhatotais, ref string strCamposSelectAux, bool blnACL, long lngNumeroEmpregado, ref string strFiltroRelogios, ref string strCamposHeaderExportar, ref string strSaldoAnterior)
	{
		// Each list gets the same number of punch and subsidy columns, and the same closing key
		// columns. The unions with the day, totals and saldo rows depend on those counts matching.
		string strPontos = "", strPontosExportar = "", strPontosTotais = "", strPontosSaldo = "", strCabecalho = "", strCabecalhoSubsidios = "", strSubsidios = "", strSubsidiosNulos = "";
		for (int intC = 1; intC <= maxPontosDia; intC++)
		{
			// The name alternates between entry and exit, numbered per pair: 4 gives [Saída2].
			string strNome = "[" + (intC % 2 == 0 ? "Saída" : "Entrada") + ((intC + 1) / 2) + "]";
			// The cross-tab columns are named [1] to [20] without padding. Here they are renamed
			// [01] and so on, so both grid views share column names.
			strPontos = strPontos + ", qryPontoRefCruzada.[" + intC + "] As [" + intC.ToString("00") + "]";
			strPontosExportar = strPontosExportar + ", qryPontoRefCruzada.[" + intC + "] As " + strNome;
			// Only the last punch column of the totals row carries the 'Totais' label, and only
			// the first column of the saldo row carries 'Saldo anterior'.
			strPontosTotais = strPontosTotais + ", " + (intC == maxPontosDia ? "'Totais'" : "Null") + " As [" + intC.ToString("00") + "]";
			strPontosSaldo = strPontosSaldo + ", " + (intC == 1 ? "'Saldo anterior'" : "Null") + " As [" + intC.ToString("00") + "]";
			strCabecalho = strCabecalho + "; " + strNome;
		}
		// The subsidy columns are read in the grid rows and set to null in the totals and saldo
		// rows, to keep the union column counts equal.
		foreach (string strSubsidio in LordaVex.FuncoesWeb.ColunasSubsidios())
		{
			strSubsidios = strSubsidios + ", QryPontoRefCruzadaSubsidios." + strSubsidio + " As " + strSubsidio;
			strSubsidiosNulos = strSubsidiosNulos + ", Null As " + strSubsidio;
			strCabecalhoSubsidios = strCabecalhoSubsidios + "; " + strSubsidio;
		}

		// "Null As Nome" is the exact text CarregaGrelha replaces with a name lookup when the
		// saved order uses Nome.
		string strInicio = "qryPontoRefCruzada.NumeroEmpregado As [Núm], Null As Nome, Cast(qryPontoRefCruzada.Data As Date) As Data, " + TabelaDPE + ".DiadeSemana";
		string strFim = ", right('0' + ltrim(str(Datepart(Hour, qryPontoRefCruzada.Horas))),2) + ':' + right('0' + ltrim(str(Datepart(Minute, qryPontoRefCruzada.Horas))),2) As Total";
		strFim = strFim + ", Case When qryPontoRefCruzada.Sinal=-1 Then '-' Else '\u00A0' End + right('0' + ltrim(str(Datepart(Hour, qryPontoRefCruzada.Saldo))),2) + ':' + right('0' + ltrim(str(Datepart(Minute, qryPontoRefCruzada.Saldo))),2) As Saldo";
		strFim = strFim + ", qryPontoRefCruzadaExtras.MinutosE As Extras, qryPontoRefCruzadaFaltas.MinutosF As Faltas";
		// Key columns for the union order; day rows are Tipo 1.
		string strChave = ", qryPontoRefCruzada.NumeroEmpregado As NumeroEmpregado2, qryPontoRefCruzada.Data As Data2, 1 As Tipo";

		// The exports use the Entrada/Saída names, and strCamposGrelha, used for the Word export,
		// takes the same list.
		strCamposSelect = strInicio + strPontosExportar + strFim + strSubsidios.Replace("QryPontoRefCruzadaSubsidios.", "qryPontoRefCruzadaSubsidios.") + strChave;
		strCamposGrelha = strCamposSelect;
		// Header for the export, separated by ';', in the same order as strCamposSelect.
		strCamposGrelhaExportar = "[Núm]; Nome; Data; DiadeSemana" + strCabecalho + "; Total; Saldo; Extras; Faltas" + strCabecalhoSubsidios;
		strCamposHeaderExportar = strCamposGrelhaExportar;

		strcamposgrelhatotais = "Null As [Núm], Null As Nome, Null As Data, Null As DiadeSemana" + strPontosTotais;
		// Day minutes and signed saldo minutes are summed per employee and formatted with
		// FormatarMinutos. The sign comes from Sinal, multiplied in as Real and cast back to Int.
		strcamposgrelhatotais = strcamposgrelhatotais + ", " + FormatarMinutos("Sum(qryTotaisRefCruzada.MinutosDia)") + " As Total";
		strcamposgrelhatotais = strcamposgrelhatotais + ", " + FormatarMinutos("Cast(Sum(Cast(qryTotaisRefCruzada.MinutosSaldoDia As Real)*qryTotaisRefCruzada.Sinal) As Int)") + " As Saldo";
		strcamposgrelhatotais = strcamposgrelhatotais + ", Null As Extras, Null As Faltas" + strSubsidiosNulos + ", qryTotaisRefCruzada.NumeroEmpregado As NumeroEmpregado2, GetDate() As Data2, 2 As Tipo";
		// The export totals use the same column list as the grid totals.
		strCamposSelectAux = strcamposgrelhatotais;

		// The saldo anterior row: Tipo 0, dated with its own Data, which CarregaGrelha sets to the
		// period start. Its saldo is MinutosDia times Sinal.
		strSaldoAnterior = "qrySaldoAnterior.NumeroEmpregado As [Núm], Null As Nome, qrySaldoAnterior.Data As Data, Null As DiadeSemana" + strPontosSaldo + ", Null As Total";
		strSaldoAnterior = strSaldoAnterior + ", " + FormatarMinutos("qrySaldoAnterior.MinutosDia*qrySaldoAnterior.Sinal") + " As Saldo";
		strSaldoAnterior = strSaldoAnterior + ", Null As Extras, Null As Faltas" + strSubsidiosNulos + ", qrySaldoAnterior.NumeroEmpregado As NumeroEmpregado2, qrySaldoAnterior.Data As Data2, 0 As Tipo";

		// o filtro dos relógios passa a ser sobre as picagens de cada linha da grelha
		if (strFiltroRelogios != "")
			strFiltroRelogios = " Exists (Select Ponto.NumeroEmpregado From Ponto Where Ponto.NumeroEmpregado=qryPontoRefCruzada.NumeroEmpregado And Ponto.Data=qryPontoRefCruzada.Data And " + strFiltroRelogios + ") ";

		// The grid list differs from strCamposSelect in two ways: the punch columns are aliased
		// [01] and so on, and the subsidy columns keep the QryPontoRefCruzadaSubsidios prefix used
		// in the grid joins.
		return strInicio + strPontos + strFim + strSubsidios + strChave;
	}
}
