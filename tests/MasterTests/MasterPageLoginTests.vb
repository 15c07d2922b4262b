''' <summary>The master page through its example, the sign-in stand-in, on the running site (SITE_URL).</summary>
Public Class MasterPageLoginTests

    ''' <summary>
    ''' Filled by Abrir; each test calls it before reading html.
    ''' </summary>
    Private html As String

    Private Sub Abrir()
        ' Without SITE_URL the local address is used; the base must end with a slash.
        Dim url = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8089/")
        Using resposta = WebRequest.Create(url & "stubs/Login.aspx").GetResponse(), leitor As New StreamReader(resposta.GetResponseStream(), Encoding.UTF8)
            html = WebUtility.HtmlDecode(leitor.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub TheMastersFormHoldsThePagesContent()
        Abrir()
        ' (.|\n) crosses line breaks, so the field id may sit anywhere inside the form.
        Assert.Matches("<form [^>]*id=""ctl00_form1""[^>]*>(.|\n)*ctl00_ContentPlaceHolder1_txtNumeroEmpregado(.|\n)*</form>", html)
    End Sub

End Class
