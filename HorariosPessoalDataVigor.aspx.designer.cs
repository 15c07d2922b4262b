// Controls of HorariosPessoalDataVigor.aspx, declared for its code-behind.
public partial class HorariosPessoalDataVigor
{
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni1;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni2;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni3;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni4;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni5;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni6;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni7;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni8;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni9;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni10;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni11;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni12;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni13;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni14;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni15;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni16;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni17;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni18;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni19;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni20;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni21;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni22;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni23;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni24;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni25;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni26;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni27;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni28;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni29;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni30;
    protected global::System.Web.UI.WebControls.CheckBox ChkDiaIni31;
}
