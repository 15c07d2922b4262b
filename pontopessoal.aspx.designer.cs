// Controls of pontopessoal.aspx that its code-behind uses and does not declare.
public partial class pontopessoal
{
    protected global::System.Web.UI.WebControls.Label lblMsg;
    protected global::System.Web.UI.WebControls.Label lblDataInicio;
    protected global::System.Web.UI.WebControls.Label lblDataFim;
    protected global::System.Web.UI.WebControls.Label lblSqlFiltro;
    protected global::System.Web.UI.WebControls.Label lblSqlMaxPontos;
    protected global::System.Web.UI.WebControls.Label lblSqlFiltroRelogios;
    protected global::System.Web.UI.WebControls.Label lblPessoalCentrosCusto;
    protected global::System.Web.UI.WebControls.Label lblPeriodicidadeCompensacao;
    protected global::System.Web.UI.WebControls.Label lblOcultarExtrasFaltasWeb;
    protected global::System.Web.UI.WebControls.DropDownList cboDiasPonto;
    protected global::System.Web.UI.WebControls.TextBox txtFiltro;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroValor1;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroValor2;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroValor3;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroValor4;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroValor5;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroValor6;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroData1;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroData2;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroData3;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroData4;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroData5;
    protected global::System.Web.UI.WebControls.TextBox txtFiltroData6;
    protected global::System.Web.UI.WebControls.TextBox txtDataDia4;
    protected global::System.Web.UI.WebControls.TextBox txtHoraDia4;
    protected global::System.Web.UI.WebControls.CheckBox ChkVisualizarTotais;
    protected global::System.Web.UI.WebControls.CheckBox ChkVisualizarExtraFaltas;
    protected global::System.Web.UI.WebControls.GridView grdDados;
    protected global::System.Web.UI.WebControls.Panel pnlErrosProcessamento;
    protected global::System.Web.UI.WebControls.GridView grdErrosProcessamento;
}
