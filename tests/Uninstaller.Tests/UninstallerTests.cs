/*
 * Runs part.exe under mono with a chosen PATH and checks what it prints. With the stubs/msiexec
 * directory first on PATH, the printed text must contain a product removal request. Without that
 * directory, it must be exactly the start-failure message. In both cases the exit code must be 0.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

public class UninstallerTests
{
    static string Run(string path)
    {
        var psi = new ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "part.exe"))
        {
            UseShellExecute = false,
            RedirectStandardOutput = true,
        };
        // PATH alone decides whether the program finds an installer executable to start.
        psi.EnvironmentVariables["PATH"] = path;
        using (var p = Process.Start(psi))
        {
            string output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            // Each run must exit with code 0, even when the installer cannot be started.
            Assert.Equal(0, p.ExitCode);
            return output;
        }
    }

    [Fact]
    public void TheUninstallRequestReachesWindowsInstaller()
    {
        string dir = AppDomain.CurrentDomain.BaseDirectory;
        while (!Directory.Exists(Path.Combine(dir, "stubs", "msiexec"))) dir = Path.GetDirectoryName(dir);
        string output = Run(Path.Combine(dir, "stubs", "msiexec") + ":/usr/bin:/bin");
        Assert.Contains("remove product {A34FAC7D-7362-4E4E-B3F4-1A077FF6D69D}", output);
    }

    [Fact]
    public void WithoutWindowsInstallerTheStartFailureIsPrinted()
    {
        Assert.Equal("Cannot find the specified file", Run("/usr/bin:/bin"));
    }
}
