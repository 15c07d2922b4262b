''' <summary>The master page through its example, the sign-in stand-in, on the running site (SITE_URL).</summary>
Public Class MasterPageLoginTests

    Private ReadOnly cookies As New CookieContainer()
    Private html As String
    Private endereco As Uri

    Private Function Enviar(pedido As HttpWebRequest, corpo As String) As String
        pedido.CookieContainer = cookies
        If corpo IsNot Nothing Then
            pedido.Method = "POST"
            pedido.ContentType = "application/x-www-form-urlencoded"
            Dim bytes = Encoding.UTF8.GetBytes(corpo)
            Using s = pedido.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Using resposta = CType(pedido.GetResponse(), HttpWebResponse), leitor As New StreamReader(resposta.GetResponseStream(), Encoding.UTF8)
            endereco = resposta.ResponseUri
            html = WebUtility.HtmlDecode(leitor.ReadToEnd())
        End Using
        Return html
    End Function

    Private Sub Abrir()
        Dim url = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8089/")
        Enviar(CType(WebRequest.Create(url & "stubs/Login.aspx"), HttpWebRequest), Nothing)
    End Sub

    Private Sub Entrar(numero As String)
        Dim campos As New StringBuilder()
        For Each m As Match In Regex.Matches(html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            campos.Append(Uri.EscapeDataString(m.Groups(1).Value) & "=" & Uri.EscapeDataString(m.Groups(2).Value) & "&")
        Next
        campos.Append("ctl00$ContentPlaceHolder1$txtNumeroEmpregado=" & Uri.EscapeDataString(numero) & "&ctl00$ContentPlaceHolder1$btnEntrar=Entrar")
        Enviar(CType(WebRequest.Create(endereco), HttpWebRequest), campos.ToString())
    End Sub

    <Fact>
    Public Sub TheMastersFormHoldsThePagesContent()
        Abrir()
        Assert.Matches("<form [^>]*id=""ctl00_form1""[^>]*>(.|\n)*ctl00_ContentPlaceHolder1_txtNumeroEmpregado(.|\n)*</form>", html)
    End Sub

    <Fact>
    Public Sub ANumberLeadsOnToPontopessoal_AnEmptyOneShowsTheMessage()
        Abrir()
        Entrar("")
        Assert.Contains("Indique o número de empregado.", html)
        Entrar("7")
        Assert.EndsWith("/003_part/src/pontopessoal.aspx", endereco.AbsolutePath)
    End Sub

End Class
