using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

/// <summary>A user of the running site (SITE_URL): GETs a page and posts its form back with its hidden fields.</summary>
public class Site
{
    public static readonly string Url = Environment.GetEnvironmentVariable("SITE_URL") ?? "http://127.0.0.1:8089/";
    public static readonly string Root = Environment.GetEnvironmentVariable("SITE_ROOT") ?? "../../..";
    readonly CookieContainer cookies = new CookieContainer();
    public string Html;
    public Uri Address;

    string Send(HttpWebRequest request, string body)
    {
        request.CookieContainer = cookies;
        if (body != null)
        {
            request.Method = "POST";
            request.ContentType = "application/x-www-form-urlencoded";
            byte[] bytes = Encoding.UTF8.GetBytes(body);
            using (Stream s = request.GetRequestStream()) s.Write(bytes, 0, bytes.Length);
        }
        using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
        using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
        {
            Address = response.ResponseUri;
            return Html = WebUtility.HtmlDecode(reader.ReadToEnd());
        }
    }

    public string Get(string path) { return Send((HttpWebRequest)WebRequest.Create(Url + path), null); }

    /// <summary>Posts the form back as a browser does (hidden and text fields, ticked boxes), with the fields given; a null value leaves a field out.</summary>
    public string Post(params string[] fields)
    {
        Dictionary<string, string> form = new Dictionary<string, string>();
        foreach (Match input in Regex.Matches(Html, "<input ([^>]*)>"))
        {
            Dictionary<string, string> a = Regex.Matches(input.Groups[1].Value, "([\\w]+)=\"([^\"]*)\"").Cast<Match>().ToDictionary(m => m.Groups[1].Value, m => m.Groups[2].Value);
            string type;
            if (!a.ContainsKey("name") || !a.TryGetValue("type", out type)) continue;
            if (type == "hidden" || type == "text") form[a["name"]] = a.ContainsKey("value") ? a["value"] : "";
            if (type == "checkbox" && a.ContainsKey("checked")) form[a["name"]] = "on";
        }
        for (int i = 0; i + 1 < fields.Length; i += 2)
            if (fields[i + 1] == null) form.Remove(fields[i]); else form[fields[i]] = fields[i + 1];
        return Send((HttpWebRequest)WebRequest.Create(Address), string.Join("&", form.Select(f => Uri.EscapeDataString(f.Key) + "=" + Uri.EscapeDataString(f.Value))));
    }

    /// <summary>Clicks an image button.</summary>
    public string Click(string id, params string[] fields)
    {
        return Post(fields.Concat(new[] { id + ".x", "1", id + ".y", "1" }).ToArray());
    }

    /// <summary>Signs in through the sign-in stand-in, which leads on to pontopessoal.</summary>
    public void SignIn(string number)
    {
        Get("stubs/Login.aspx");
        Post("ctl00$ContentPlaceHolder1$txtNumeroEmpregado", number, "ctl00$ContentPlaceHolder1$btnEntrar", "Entrar");
    }

    /// <summary>The value of a text box on the page.</summary>
    public string Text(string id)
    {
        Match m = Regex.Match(Html, "<input [^>]*id=\"" + id + "\"[^>]*>");
        Match v = Regex.Match(m.Value, "value=\"([^\"]*)\"");
        return v.Success ? v.Groups[1].Value : "";
    }

    static string AppData(string name) { return Path.Combine(Root, "App_Data", name); }

    /// <summary>The statements that the site sent to the database stand-in since mark.</summary>
    public static string Log(int mark = 0) { return File.Exists(AppData("sql.log")) ? File.ReadAllText(AppData("sql.log")).Substring(mark) : ""; }

    public static int LogMark() { return Log().Length; }

    /// <summary>Gives the stand-in tables to answer with: "-- fragment", a header line, rows.</summary>
    public static void Answers(params string[] blocks) { File.WriteAllText(AppData("respostas.txt"), string.Join("\n\n", blocks)); }

    /// <summary>The IDs of the check boxes shown in red.</summary>
    public string[] Red()
    {
        return Regex.Matches(Html, "<span style=\"color:Red;\"><input id=\"(\\w+)\"").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
    }
}
