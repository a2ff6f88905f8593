/*
 * Tests of the wireless plug-in against an SNMP switch process that StandInSwitch runs on a
 * private copy of its data file. The tests cover OID building, client get, walk and set, the
 * monitor views, and the tool views that write transfer settings. Every test in the "switch"
 * collection shares one StandInSwitch, created once and disposed after the last test. Tests that
 * stop the switch or edit its data file restore it in finally blocks, so later tests still find it
 * running on the original data.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Snmp;
using WirelessPlugIn.Common;
using WirelessPlugIn.Monitor;
using Xunit;

/// <summary>
/// The stand-in switch of stubs/SnmpSwitch, started on the address and port the program's settings name,
/// on a copy of its data file. One collection, so the tests never share it at once.
/// </summary>
public sealed class StandInSwitch : IDisposable
{
    /// <summary>
    /// A fresh file name for each fixture, so runs never write to the shipped switch.data.
    /// </summary>
    public readonly string DataFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".data");
    private Process process;

    public StandInSwitch()
    {
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "switch.data"), DataFile);
        Start();
    }

    public void Start()
    {
        // Single throws unless the settings name exactly one switch. The switch listens on that
        // switch's port.
        Device device = Device.Switches().Single();
        process = Process.Start(new ProcessStartInfo("mono", string.Format("\"{0}\" {1} \"{2}\"",
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SnmpSwitch.exe"), device.Port, DataFile)) { UseShellExecute = false, RedirectStandardOutput = true });
        // Blocks until the switch prints its first line, so no test sends a request before that
        // line is written.
        process.StandardOutput.ReadLine();
    }

    public void Stop()
    {
        // Kill then WaitForExit, so the port is released before Start runs again.
        process.Kill();
        process.WaitForExit();
    }

    /// <summary>
    /// The default community is the one allowed to write. Tests pass "public" to read.
    /// </summary>
    public SnmpClient Client(string community = "private")
    {
        Device device = Device.Switches().Single();
        return new SnmpClient(device.Host, device.Port, community);
    }

    public void Dispose()
    {
        Stop();
        File.Delete(DataFile);
    }
}

[CollectionDefinition("switch")]
public class SwitchCollection : ICollectionFixture<StandInSwitch> { }

[Collection("switch")]
public class WirelessTests
{
    const string Arc = "1.3.6.1.3.4026";
    private readonly StandInSwitch standIn;

    public WirelessTests(StandInSwitch standIn) { this.standIn = standIn; }

    /// <summary>
    /// Views bind their grid to a DataTable, so its rows can be read directly.
    /// </summary>
    static DataTable Table(DeviceView view) { return (DataTable)view.Grid.DataSource; }

    static string[] Column(DeviceView view, string column) { return Table(view).Rows.Cast<DataRow>().Select(r => (string)r[column]).ToArray(); }

    [Fact]
    public void GetOidBuildsItsKeysFromTheModel()
    {
        var oids = new GetOid();
        Assert.Equal("1.3.6.1.2.1.1.5.0", oids.GetSwitchEntity("DWS-4026").SysName);
        Assert.Equal(Arc + ".2.2.0", oids.GetSwitchEntityStatics("DWS-4026").TotalAccessPoints);
        Assert.Equal(Arc + ".3.1.15", oids.GetApStatusEntity("DWS-4026").Radiooid);
        Assert.Equal(Arc + ".3.1.14", oids.GetApEntity("DWL-8600AP").Type);
        // A model without OIDs in GetOid gets empty or null keys instead of an exception.
        Assert.Equal("", oids.GetSwitchEntity("DWS-3026").SysName);
        Assert.Null(oids.GetSwitchEntityGlobal("DWS-3026").AssociatedClientTxDataRateOid);
    }

    [Fact]
    public void TheClientGetsWalksSetsAndTimesOut()
    {
        SnmpClient snmp = standIn.Client("public");
        Assert.Equal("DWS-4026-Lab", snmp.Get("1.3.6.1.2.1.1.5.0"));
        // An OID the switch does not hold reads as an empty string.
        Assert.Equal("", snmp.Get(Arc + ".9.9.0"));
        Assert.Equal(new[] { "00:05:5d:00:00:01", "00:05:5d:00:00:02" }, snmp.Walk(Arc + ".3.1.1").Select(r => r.Value));
        // Walk returns full OIDs as keys, in order, so the last key ends with index .2.
        Assert.Equal(Arc + ".3.1.1.2", snmp.Walk(Arc + ".3.1.1").Last().Key);

        standIn.Client().Set(Arc + ".5.3.0", "/firmware");
        Assert.Equal("/firmware", snmp.Get(Arc + ".5.3.0"));
        // Setting an OID the switch lacks throws InvalidOperationException rather than being
        // ignored.
        Assert.Throws<InvalidOperationException>(() => standIn.Client().Set(Arc + ".9.9.0", 1));
        // A read community may not write: the switch does not answer.
        Assert.Throws<TimeoutException>(() => new SnmpClient("127.0.0.1", Device.Switches().Single().Port, "public") { Timeout = 300 }.Set(Arc + ".5.3.0", "/x"));
    }

    [Fact]
    public void SwitchViewsShowWhatTheSwitchHolds()
    {
        var global = new GlobalOne(null);
        DataTable totals = Table(global);
        Assert.Equal("6", totals.Rows.Cast<DataRow>().Single(r => (string)r[0] == "Total Access Points")[1].ToString());
        Assert.Equal("3", totals.Rows.Cast<DataRow>().Single(r => (string)r[0] == "Total Clients")[1].ToString());
        Assert.Equal("12", totals.Rows.Cast<DataRow>().Single(r => (string)r[0] == "WLAN Utilization (%)")[1].ToString());

        var status = new SwitchStatusOne();
        Assert.Equal(new[] { "DWS-4026-Lab" }, Column(status, "Name"));
        Assert.Equal(new[] { "4.1.0.8" }, Column(status, "Firmware"));
        Assert.Equal(new[] { "192.0.2.10" }, Column(status, "IP Address"));
        Assert.Single(Column(new SwitchStatusTree("DWS-4026"), "Name"));
        // Filtering by a model no configured switch has leaves the view empty. With no model,
        // every switch is listed.
        Assert.Empty(Column(new SwitchStatusTree("DWS-3026"), "Name"));
        Assert.Single(Column(new SwitchStatusTree(), "Name"));
    }

    [Fact]
    public void GlobalAddsUpTheCountsAndAveragesTheUtilizationOverTheSwitches()
    {
        // The program's settings with the stand-in listed twice: two switches at 12 %, read in a domain of their own.
        string settings = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
        string one = System.Configuration.ConfigurationManager.AppSettings["Switches"];
        string two = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".config");
        // Lists the one configured switch twice, joined by ';', in a copy of the settings file.
        File.WriteAllText(two, File.ReadAllText(settings).Replace("\"" + one + "\"", "\"" + one + ";" + one + "\""));
        // A new domain reads its own configuration file, so ConfigurationManager there sees two
        // switches without changing this domain.
        AppDomain domain = AppDomain.CreateDomain("two switches", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = two });
        try
        {
            domain.DoCallBack(ReadGlobal);
            // Access points 6 + 6 are added up to 12, while utilization 12 and 12 are averaged to
            // 12.
            Assert.Equal(new[] { "12", "12" }, (string[])domain.GetData("global"));
        }
        finally
        {
            AppDomain.Unload(domain);
            File.Delete(two);
        }
    }

    /// <summary>
    /// Static, so the delegate passed to DoCallBack needs no test instance in the other domain.
    /// Results return as a string array through SetData.
    /// </summary>
    static void ReadGlobal()
    {
        DataRow[] rows = Table(new GlobalOne(null)).Rows.Cast<DataRow>().ToArray();
        AppDomain.CurrentDomain.SetData("global", new[] { "Total Access Points", "WLAN Utilization (%)" }
            .Select(name => rows.Single(r => (string)r[0] == name)[1].ToString()).ToArray());
    }

    [Fact]
    public void AViewSaysWhenTheSwitchDoesNotAnswer()
    {
        // With the switch stopped, the view shows a message and no grid. The finally block
        // restarts the switch for the rest of the collection.
        standIn.Stop();
        try
        {
            var view = new SwitchStatusOne();
            Assert.Null(view.Grid);
            Assert.Contains("does not answer", view.Message.Text);
        }
        finally
        {
            standIn.Start();
        }
    }

    [Fact]
    public void AccessPointAndClientViews()
    {
        Assert.Equal(new[] { "Managed", "Discovered", "Connection Failed", "Rogue", "Standalone" }, new APCountPieChart().Chart.Slices.Select(s => s.Key));
        Assert.Equal(new double[] { 2, 1, 1, 1, 1 }, new APCountPieChart().Chart.Slices.Select(s => s.Value));
        Assert.Equal(new KeyValuePair<string, double>("DWS-4026", 3), new ClientBySwitchPieChart().Chart.Slices.Single());

        Assert.Equal(new[] { "00:05:5d:00:00:01", "00:05:5d:00:00:02" }, Column(new AllAPStatus(), "MAC Address"));
        Assert.Equal(new[] { "DWL-8600AP", "DWL-3600AP" }, Column(new AllAPStatus(), "Type"));
        var one = new AllAPStatus("DWL-8600AP");
        Assert.Equal(new[] { "00:05:5d:00:00:01" }, Column(one, "MAC Address"));
        Assert.Equal(new[] { "Lobby" }, Column(one, "Location"));

        var managed = new ManagedAPStatus();
        Assert.Equal(new[] { "802.11bgn", "802.11a/n" }, Column(managed, "Radio"));
        Assert.Equal(new[] { "6", "11" }, Column(managed, "Channel"));
        Assert.Equal(new[] { "DWL-8600AP", "DWL-3600AP" }, Column(managed, "Hardware Type"));

        var clients = new AssociatedClientStatus();
        Assert.Equal(new[] { "00:1b:77:00:00:01", "00:1b:77:00:00:02", "00:1b:77:00:00:03" }, Column(clients, "Client MAC Address"));
        Assert.Equal(new[] { "130", "54", "150" }, Column(clients, "Tx Data Rate (Mbps)"));
        Assert.Equal(new[] { "WPA2", "None", "WPA2" }, Column(clients, "Encryption"));
    }

    [Fact]
    public void AChangeInTheDataFileShowsWhenAViewOpensAgain()
    {
        string original = File.ReadAllText(standIn.DataFile);
        try
        {
            File.WriteAllText(standIn.DataFile, original.Replace("STRING DWS-4026-Lab", "STRING Renamed-Switch"));
            // Moves the write time forward, so the file reads as changed even if the write lands
            // within the same timestamp tick.
            File.SetLastWriteTimeUtc(standIn.DataFile, DateTime.UtcNow.AddSeconds(5));
            Assert.Equal(new[] { "Renamed-Switch" }, Column(new SwitchStatusOne(), "Name"));
        }
        finally
        {
            File.WriteAllText(standIn.DataFile, original);
            // Plus 10 s, so the restored file again differs from the plus 5 s edit.
            File.SetLastWriteTimeUtc(standIn.DataFile, DateTime.UtcNow.AddSeconds(10));
        }
    }

    /// <summary>A click on the check box of the first column's header, as the grid receives it.</summary>
    static void ClickHeader(WirelessPlugIn.Tool.ToolView view)
    {
        // Calls the grid's protected handler through reflection. Row -1 with column 0 is the
        // header of the check-box column.
        typeof(DataGridView).GetMethod("OnColumnHeaderMouseClick", BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(view.Grid, new object[] { new DataGridViewCellMouseEventArgs(0, -1, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)) });
    }

    [Fact]
    public void TheCheckAllHeaderChecksAndUnchecksEveryRow()
    {
        var view = new WirelessPlugIn.Tool.APList(null);
        ClickHeader(view);
        Assert.All(view.Grid.Rows.Cast<DataGridViewRow>(), r => Assert.Equal(true, r.Cells[0].Value));
        ClickHeader(view);
        Assert.All(view.Grid.Rows.Cast<DataGridViewRow>(), r => Assert.Equal(false, r.Cells[0].Value));
    }

    [Fact]
    public void DownloadingAFileToASwitchSetsItsTransferAndReadsTheStatus()
    {
        var view = new WirelessPlugIn.Tool.Switch();
        view.ServerAddress.Text = "192.0.2.50";
        view.FileName.Text = "runtime.stk";
        view.Path.Text = "/images";
        view.User.Text = "admin";
        view.Start.PerformClick();
        // The first Start ran with no row checked, so no file name reached the switch.
        SnmpClient snmp = standIn.Client("public");
        Assert.Equal("", snmp.Get(Arc + ".5.4.0"));

        // Checks every row, so the second Start writes the server, path, file, user and start
        // flag, then puts the status text in column 4.
        ClickHeader(view);
        view.Start.PerformClick();
        Assert.Equal("192.0.2.50", snmp.Get(Arc + ".5.2.0"));
        Assert.Equal("192.0.2.50", snmp.Get(Arc + ".5.9.0"));
        Assert.Equal("/images", snmp.Get(Arc + ".5.3.0"));
        Assert.Equal("runtime.stk", snmp.Get(Arc + ".5.4.0"));
        Assert.Equal("admin", snmp.Get(Arc + ".5.11.0"));
        Assert.Equal("1", snmp.Get(Arc + ".5.6.0"));
        Assert.Equal("File transfer operation completed successfully", view.Grid.Rows[0].Cells[4].Value);
    }

    [Fact]
    public void AFieldThatIsNotTakenIsShownAndNothingIsSent()
    {
        var view = new WirelessPlugIn.Tool.Switch();
        view.FileName.Text = "not-sent.stk";
        ClickHeader(view);
        view.Start.PerformClick();
        // The form stays open with a message, and the file name is never written.
        Assert.False(view.IsDisposed);
        Assert.NotEmpty(view.Message.Text);
        Assert.NotEqual("not-sent.stk", standIn.Client("public").Get(Arc + ".5.4.0"));
    }

    [Fact]
    public void DownloadingSoftwareToAnAccessPointAndSavingChanges()
    {
        var aps = new WirelessPlugIn.Tool.APList(null);
        aps.ServerAddress.Text = "192.0.2.51";
        aps.FileName.Text = "dwl8600.tar";
        aps.GroupSize.Text = "4";
        // Only the second access point is checked. Its MAC is sent, and the unchecked first row's
        // result stays empty.
        aps.Grid.Rows[1].Cells[0].Value = true;
        aps.Start.PerformClick();
        SnmpClient snmp = standIn.Client("public");
        Assert.Equal("00:05:5d:00:00:02", snmp.Get(Arc + ".6.3.0"));
        Assert.Equal("dwl8600.tar", snmp.Get(Arc + ".6.2.0"));
        Assert.Equal("4", snmp.Get(Arc + ".6.4.0"));
        Assert.Equal("Success", aps.Grid.Rows[1].Cells[5].Value);
        Assert.Equal("", aps.Grid.Rows[0].Cells[5].Value);

        var save = new WirelessPlugIn.Tool.SaveChanges();
        // Checks the first row of the save list. Start then sets the save flag and shows Complete.
        save.Grid.Rows[0].Cells[0].Value = true;
        save.Start.PerformClick();
        Assert.Equal("1", snmp.Get(Arc + ".7.1.0"));
        Assert.Equal("Complete", save.Grid.Rows[0].Cells[4].Value);
    }
}
