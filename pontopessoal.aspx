<%@ Page Language="C#" Inherits="pontopessoal" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Ponto pessoal</title></head>
<body>
    <form id="form1" runat="server">
        <div>Filtro: <asp:TextBox ID="txtFiltro" runat="server" /> <asp:Button ID="btnPesquisar" runat="server" Text="Pesquisar" /></div>
        <div>1: <asp:TextBox ID="txtFiltroValor1" runat="server" /> <asp:TextBox ID="txtFiltroData1" runat="server" /></div>
        <div>2: <asp:TextBox ID="txtFiltroValor2" runat="server" /> <asp:TextBox ID="txtFiltroData2" runat="server" /></div>
        <div>3: <asp:TextBox ID="txtFiltroValor3" runat="server" /> <asp:TextBox ID="txtFiltroData3" runat="server" /></div>
        <div>4: <asp:TextBox ID="txtFiltroValor4" runat="server" /> <asp:TextBox ID="txtFiltroData4" runat="server" /></div>
        <div>5: <asp:TextBox ID="txtFiltroValor5" runat="server" /> <asp:TextBox ID="txtFiltroData5" runat="server" /></div>
        <div>6: <asp:TextBox ID="txtFiltroValor6" runat="server" /> <asp:TextBox ID="txtFiltroData6" runat="server" /></div>
        <div>
            <asp:DropDownList ID="cboDiasPonto" runat="server" AutoPostBack="true">
                <asp:ListItem Value="0" Text="Todos" />
                <asp:ListItem Value="1" Text="Completos" />
                <asp:ListItem Value="2" Text="Incompletos" />
                <asp:ListItem Value="3" Text="Por oficina e horário" />
            </asp:DropDownList>
            <asp:CheckBox ID="ChkVisualizarTotais" runat="server" Text="Totais" AutoPostBack="true" />
            <asp:CheckBox ID="ChkVisualizarExtraFaltas" runat="server" Text="Extras e faltas" AutoPostBack="true" />
        </div>
        <asp:Label ID="lblMsg" runat="server" EnableViewState="false" />
        <asp:GridView ID="grdDados" runat="server" />
        <asp:Panel ID="pnlErrosProcessamento" runat="server" Visible="false">
            Erros de importação:
            <asp:GridView ID="grdErrosProcessamento" runat="server" />
        </asp:Panel>
        <div><asp:TextBox ID="txtDataDia4" runat="server" /> <asp:TextBox ID="txtHoraDia4" runat="server" /> <asp:ImageButton ID="btnAnularAlteracaoDia4" runat="server" AlternateText="Anular alteração" /> <asp:Label ID="lblDataHoraDiaOriginal4" runat="server" /> <asp:Label ID="lblAlinhar4" runat="server" /> <asp:Label ID="lblAlinhar4_2" runat="server" /></div>
        <asp:Panel ID="pnlEditDiaSub1" runat="server">
        <div><asp:ImageButton ID="btnDiaMenosDia5" runat="server" AlternateText="Dia anterior" /> <asp:TextBox ID="txtDataProcDia5" runat="server" /> <asp:ImageButton ID="btnDiaMaisDia5" runat="server" AlternateText="Dia seguinte" /> <asp:TextBox ID="txtDataDia5" runat="server" /> <asp:TextBox ID="txtHoraDia5" runat="server" /> <asp:ImageButton ID="btnAlterarRegistoDia5" runat="server" AlternateText="Alterar" /> <asp:ImageButton ID="btnGravarDia5" runat="server" AlternateText="Gravar" /> <asp:ImageButton ID="btnEliminarDia5" runat="server" AlternateText="Eliminar" /> <asp:ImageButton ID="btnAnularAlteracaoDia5" runat="server" AlternateText="Anular alteração" /> <asp:Label ID="lblDataHoraDiaOriginal5" runat="server" /> <asp:Label ID="lblAlinhar5" runat="server" /> <asp:Label ID="lblAlinhar5_2" runat="server" /></div>
        <div><asp:ImageButton ID="btnDiaMenosDia6" runat="server" AlternateText="Dia anterior" /> <asp:TextBox ID="txtDataProcDia6" runat="server" /> <asp:ImageButton ID="btnDiaMaisDia6" runat="server" AlternateText="Dia seguinte" /> <asp:TextBox ID="txtDataDia6" runat="server" /> <asp:TextBox ID="txtHoraDia6" runat="server" /> <asp:ImageButton ID="btnAlterarRegistoDia6" runat="server" AlternateText="Alterar" /> <asp:ImageButton ID="btnGravarDia6" runat="server" AlternateText="Gravar" /> <asp:ImageButton ID="btnEliminarDia6" runat="server" AlternateText="Eliminar" /> <asp:ImageButton ID="btnAnularAlteracaoDia6" runat="server" AlternateText="Anular alteração" /> <asp:Label ID="lblDataHoraDiaOriginal6" runat="server" /> <asp:Label ID="lblAlinhar6" runat="server" /> <asp:Label ID="lblAlinhar6_2" runat="server" /></div>
        <div><asp:ImageButton ID="btnDiaMenosDia7" runat="server" AlternateText="Dia anterior" /> <asp:TextBox ID="txtDataProcDia7" runat="server" /> <asp:ImageButton ID="btnDiaMaisDia7" runat="server" AlternateText="Dia seguinte" /> <asp:TextBox ID="txtDataDia7" runat="server" /> <asp:TextBox ID="txtHoraDia7" runat="server" /> <asp:ImageButton ID="btnAlterarRegistoDia7" runat="server" AlternateText="Alterar" /> <asp:ImageButton ID="btnGravarDia7" runat="server" AlternateText="Gravar" /> <asp:ImageButton ID="btnEliminarDia7" runat="server" AlternateText="Eliminar" /> <asp:ImageButton ID="btnAnularAlteracaoDia7" runat="server" AlternateText="Anular alteração" /> <asp:Label ID="lblDataHoraDiaOriginal7" runat="server" /> <asp:Label ID="lblAlinhar7" runat="server" /> <asp:Label ID="lblAlinhar7_2" runat="server" /></div>
        <div><asp:ImageButton ID="btnDiaMenosDia8" runat="server" AlternateText="Dia anterior" /> <asp:TextBox ID="txtDataProcDia8" runat="server" /> <asp:ImageButton ID="btnDiaMaisDia8" runat="server" AlternateText="Dia seguinte" /> <asp:TextBox ID="txtDataDia8" runat="server" /> <asp:TextBox ID="txtHoraDia8" runat="server" /> <asp:ImageButton ID="btnAlterarRegistoDia8" runat="server" AlternateText="Alterar" /> <asp:ImageButton ID="btnGravarDia8" runat="server" AlternateText="Gravar" /> <asp:ImageButton ID="btnEliminarDia8" runat="server" AlternateText="Eliminar" /> <asp:ImageButton ID="btnAnularAlteracaoDia8" runat="server" AlternateText="Anular alteração" /> <asp:Label ID="lblDataHoraDiaOriginal8" runat="server" /> <asp:Label ID="lblAlinhar8" runat="server" /> <asp:Label ID="lblAlinhar8_2" runat="server" /></div>
        </asp:Panel>
        <asp:Panel ID="pnlEditDiaSub2" runat="server">
        <div><asp:ImageButton ID="btnDiaMenosDia9" runat="server" AlternateText="Dia anterior" /> <asp:TextBox ID="txtDataProcDia9" runat="server" /></div>
        </asp:Panel>
        <asp:Panel runat="server" Visible="false">
            <asp:Label ID="lblDataInicio" runat="server" /> <asp:Label ID="lblDataFim" runat="server" />
            <asp:Label ID="lblSqlFiltro" runat="server" /> <asp:Label ID="lblSqlMaxPontos" runat="server" />
            <asp:Label ID="lblSqlFiltroRelogios" runat="server" /> <asp:Label ID="lblPessoalCentrosCusto" runat="server" />
            <asp:Label ID="lblPeriodicidadeCompensacao" runat="server" /> <asp:Label ID="lblOcultarExtrasFaltasWeb" runat="server" />
        </asp:Panel>
    </form>
</body>
</html>
