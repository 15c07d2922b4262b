<%-- Stand-in for the program's sign-in, which is not part of this code: it keeps the employee number typed in Session["NumeroEmpregado"]. --%>
<%@ Page Language="C#" MasterPageFile="~/MasterPageLogin.master" Title="Entrar" %>
<script runat="server">
    protected void btnEntrar_Click(object sender, EventArgs e)
    {
        if (txtNumeroEmpregado.Text.Trim() == "") { lblMsg.Text = "Indique o número de empregado."; return; }
        Session["NumeroEmpregado"] = txtNumeroEmpregado.Text.Trim();
        Response.Redirect("~/pontopessoal.aspx");
    }
</script>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    Número de empregado: <asp:TextBox ID="txtNumeroEmpregado" runat="server" />
    <asp:Button ID="btnEntrar" runat="server" Text="Entrar" OnClick="btnEntrar_Click" />
    <asp:Label ID="lblMsg" runat="server" ForeColor="Red" />
</asp:Content>
