using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Http;
using Xunit;

/// <summary>
/// The site on its real host (nginx and fastcgi-mono-server4 in front of MariaDB), started by the
/// part's host/start.sh; each test class gets the database loaded afresh from the part's scripts.
/// </summary>
public sealed class Site
{
    public static readonly string Root = FindRoot();
    public readonly HttpClient Http = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() }) { BaseAddress = new Uri("http://127.0.0.1:8090/") };

    static string FindRoot()
    {
        string dir = AppDomain.CurrentDomain.BaseDirectory;
        while (!Directory.Exists(Path.Combine(dir, "012_BRAVONIA"))) dir = Path.GetDirectoryName(dir);
        return Path.Combine(dir, "012_BRAVONIA");
    }

    static void Run(string script, string args = "")
    {
        var p = Process.Start(new ProcessStartInfo("bash", Path.Combine(Root, "host", script) + " " + args) { UseShellExecute = false, RedirectStandardOutput = true });
        p.StandardOutput.ReadToEnd();
        p.WaitForExit();
        Assert.Equal(0, p.ExitCode);
    }

    public Site()
    {
        Run("start.sh");
        Run("load.sh", "bravonia");
        SignIn("admin", "admin");
    }

    /// <summary>Signs in; the pages then take the user and what the user may see from the session.</summary>
    public void SignIn(string user, string password)
    {
        Assert.StartsWith("{result :\"1\"", Get("application/login.aspx?action=login&username=" + user + "&password=" + password));
    }

    public string Get(string path)
    {
        return Http.GetStringAsync(path).Result;
    }

    public string Query(string sql)
    {
        var p = Process.Start(new ProcessStartInfo("mariadb", "--socket=/tmp/bravonia-mariadb/mysqld.sock -N -B bravonia") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
        p.StandardInput.Write(sql);
        p.StandardInput.Close();
        string output = p.StandardOutput.ReadToEnd().Trim();
        p.WaitForExit();
        return output;
    }
}

[CollectionDefinition("site")]
public class SiteCollection : ICollectionFixture<Site> { }
