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

    /// <summary>Posts the form back: its hidden fields, the fields given, and nothing else (an unticked box is left out).</summary>
    public string Post(params string[] fields)
    {
        Dictionary<string, string> form = Regex.Matches(Html, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\"")
            .Cast<Match>().ToDictionary(m => m.Groups[1].Value, m => m.Groups[2].Value);
        for (int i = 0; i + 1 < fields.Length; i += 2) form[fields[i]] = fields[i + 1];
        return Send((HttpWebRequest)WebRequest.Create(Address), string.Join("&", form.Select(f => Uri.EscapeDataString(f.Key) + "=" + Uri.EscapeDataString(f.Value))));
    }

    /// <summary>The IDs of the check boxes shown in red.</summary>
    public string[] Red()
    {
        return Regex.Matches(Html, "<span style=\"color:Red;\"><input id=\"(\\w+)\"").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
    }
}
