<%@ Page Language="C#" Inherits="HorariosPessoalDataVigor" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Horários - data de vigor</title></head>
<body>
    <form id="form1" runat="server">
    <div id="inicio">Início:
        <asp:CheckBox ID="ChkDiaIni1" runat="server" Text="1" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni2" runat="server" Text="2" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni3" runat="server" Text="3" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni4" runat="server" Text="4" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni5" runat="server" Text="5" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni6" runat="server" Text="6" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni7" runat="server" Text="7" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni8" runat="server" Text="8" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni9" runat="server" Text="9" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni10" runat="server" Text="10" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni11" runat="server" Text="11" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni12" runat="server" Text="12" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni13" runat="server" Text="13" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni14" runat="server" Text="14" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni15" runat="server" Text="15" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni16" runat="server" Text="16" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni17" runat="server" Text="17" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni18" runat="server" Text="18" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni19" runat="server" Text="19" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni20" runat="server" Text="20" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni21" runat="server" Text="21" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni22" runat="server" Text="22" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni23" runat="server" Text="23" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni24" runat="server" Text="24" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni25" runat="server" Text="25" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni26" runat="server" Text="26" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni27" runat="server" Text="27" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni28" runat="server" Text="28" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni29" runat="server" Text="29" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni30" runat="server" Text="30" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
        <asp:CheckBox ID="ChkDiaIni31" runat="server" Text="31" AutoPostBack="true" OnCheckedChanged="ChkDiaIni_CheckedChanged" />
    </div>
    </form>
</body>
</html>
