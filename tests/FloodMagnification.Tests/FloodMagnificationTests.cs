/*
 * Tests the flood magnification of a typical hydrograph in two ways. Magnify is called directly on
 * small hourly series with hand-checked factors. The frFloodMagnification window and its
 * frParameters companion are driven in-process. DialogDriver answers modal dialogs on a Windows
 * Forms timer: it accepts any dialog that holds a TreeView and an OK button, and otherwise records
 * the dialog's title and string fields before closing it. The whole-run test writes a 401-hour
 * flood file, applies the parameters, edits one point, saves to a folder and reads the saved
 * parameters back in.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using FloodMagnification;
using HydroLib;
using HydroLib.Data;
using Xunit;

public class FloodMagnificationTests
{
    /// <summary>
    /// Start of every generated series; point i lies i hours after it.
    /// </summary>
    static readonly DateTime T0 = new DateTime(1998, 7, 10);

    static Flood Hourly(params double[] q)
    {
        var f = new Flood { Name = "typical" };
        for (int i = 0; i < q.Length; i++) f.DischargeHydrograph.Add(new DischargePoint(T0.AddHours(i), q[i]));
        return f;
    }

    static T Field<T>(object o, string name)
    {
        return (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);
    }

    [Fact]
    public void MagnifyScalesEachControlPeriodAndSetsThePeak()
    {
        Flood typical = Hourly(100, 200, 400, 300, 100, 100, 100, 100);
        var one = new MagnificationParameters { Intervals = 1, K1 = 2, TypicalQm = 400, DesignQm = 1000 };
        // With a single interval, each value is doubled by K1 (100 to 200, 300 to 600), and the
        // 400 peak becomes DesignQm 1000 instead of 800.
        Assert.Equal(new double[] { 200, 400, 1000, 600, 200, 200, 200, 200 }, FloodMagnification.FloodMagnification.Magnify(typical, one).DischargeHydrograph.Select(p => p.Discharge));

        // The largest 2-hour window runs from 1:15 to 3:15, so 2:00 and 3:00 take K1.
        var two = new MagnificationParameters { Intervals = 2, W1Interval = 2, K1 = 2, K2 = 0.5, TypicalQm = 999 };
        // K1 gives 400*2=800 and 300*2=600; every other hour takes K2=0.5, so 200 becomes 100 and
        // 100 becomes 50.
        Assert.Equal(new double[] { 50, 100, 800, 600, 50, 50, 50, 50 }, FloodMagnification.FloodMagnification.Magnify(typical, two).DischargeHydrograph.Select(p => p.Discharge));

        // The largest 4-hour window is 0:00 to 4:00: K2 outside the W1 window, K3 after it.
        var three = new MagnificationParameters { Intervals = 3, W1Interval = 2, W2Interval = 4, K1 = 2, K2 = 3, K3 = 0.5, TypicalQm = 999 };
        Flood design = FloodMagnification.FloodMagnification.Magnify(typical, three);
        // 0:00, 1:00 and 4:00 take K2=3 (100 to 300, 200 to 600), and hours 5 to 7 take K3=0.5
        // (100 to 50).
        Assert.Equal(new double[] { 300, 600, 800, 600, 300, 50, 50, 50 }, design.DischargeHydrograph.Select(p => p.Discharge));
        Assert.Equal("设计洪水过程", design.Name);
    }

    /// <summary>Accepts the folder dialog as it is set, and records and closes message boxes.</summary>
    sealed class DialogDriver : IDisposable
    {
        public readonly List<string> Shown = new List<string>();
        /// <summary>
        /// Forms open when the driver is built are never touched.
        /// </summary>
        readonly HashSet<Form> known = new HashSet<Form>(Application.OpenForms.Cast<Form>());
        readonly Timer timer = new Timer { Interval = 100 };

        public DialogDriver()
        {
            timer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal && !known.Contains(f)).ToList())
                {
                    Button ok = f.AcceptButton as Button ?? All(f).OfType<Button>().FirstOrDefault(b => b.Text == "OK");
                    // A dialog with a TreeView and an OK or accept button is taken as the folder
                    // browser and accepted with its current path.
                    if (All(f).OfType<TreeView>().Any() && ok != null) { ok.PerformClick(); continue; }
                    // Every other dialog is recorded as its title plus its private string fields,
                    // so the message text can be matched.
                    Shown.Add(f.Text + ": " + string.Join(" ", f.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic)
                        .Where(x => x.FieldType == typeof(string)).Select(x => (string)x.GetValue(f))));
                    f.Close();
                }
            };
            timer.Start();
        }

        /// <summary>
        /// Yields every control nested anywhere under c, depth first.
        /// </summary>
        static IEnumerable<Control> All(Control c) { return c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x))); }

        public void Dispose() { timer.Dispose(); }
    }

    [Fact]
    public void AWholeRunMagnifiesSmoothsSavesAndReloadsTheParameters()
    {
        string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(folder);
        var sb = new StringBuilder("典型洪水\n时间\t流量\n");
        for (int h = 0; h <= 400; h++)
            sb.AppendFormat("{0:yyyy-MM-dd HH:mm}\t{1:0.0}\n", T0.AddHours(h), 3000 + 16900 * Math.Exp(-Math.Pow((h - 200) / 40.0, 2)));
        string floodFile = Path.Combine(folder, "typical.txt");
        // Written in the system default encoding, the same one used later to read the result
        // table.
        File.WriteAllText(floodFile, sb.ToString(), Encoding.Default);

        var main = new frFloodMagnification();
        main.Show();
        var parameters = Field<frParameters>(main, "frparameters");
        Assert.True(parameters.Visible);

        using (var driver = new DialogDriver())
        {
            Field<Button>(parameters, "btApply").PerformClick();
            // Applying with no data file shows exactly one message, asking for the typical flood
            // file.
            Assert.Contains("请选择典型洪水过程文件！", driver.Shown.Single());
        }
        Field<TextBox>(parameters, "tBDataFile").Text = floodFile;
        Field<Button>(parameters, "btApply").PerformClick();

        Assert.Equal("1.68", Field<TextBox>(parameters, "tBW1K").Text);
        var grid = Field<DataGridView>(main, "dGVFlood");
        // Column 3 of row 200 holds the design flow at the peak hour, formatted with three
        // decimals.
        Assert.Equal("32800.000", grid.Rows[200].Cells[3].Value);
        double w1 = double.Parse(Field<TextBox>(parameters, "tBModifiedDesignFloodW1").Text);
        double w3 = double.Parse(Field<TextBox>(parameters, "tBModifiedDesignFloodW3").Text);
        Assert.True(w1 > 0 && w3 > w1);
        var chart = Field<dotnetCHARTING.WinForms.Chart>(main, "chart");
        Assert.Equal(new[] { "典型洪水过程", "设计洪水过程", "数据点选择线", "72h起始线", "72h终止线", "168h起始线", "168h终止线", "360h起始线", "360h终止线" },
            chart.SeriesCollection.Select(s => s.Name));

        // Hand-smoothing: the spinner's up arrow raises the selected point by the 10 m3/s step.
        var spinner = Field<NumericUpDown>(main, "numericUpDownModify");
        double before = double.Parse((string)grid.Rows[200].Cells[3].Value);
        // UpButton changes the spinner, and the form applies the step to row 200 in both the grid
        // and the chart's design series.
        spinner.UpButton();
        Assert.Equal(before + 10, double.Parse((string)grid.Rows[200].Cells[3].Value), 3);
        Assert.Equal(before + 10, chart.SeriesCollection.Single(s => s.Name == "设计洪水过程").Elements[200].YValue, 3);

        string output = Path.Combine(folder, "out");
        Directory.CreateDirectory(output);
        // The folder dialog starts at this path, and DialogDriver accepts it unchanged.
        Field<FolderBrowserDialog>(main, "fBDSave").SelectedPath = output;
        using (var driver = new DialogDriver())
        {
            Field<ToolStripMenuItem>(main, "保存SToolStripMenuItem").PerformClick();
            Assert.Contains("保存完毕！", driver.Shown.Single());
        }
        // An ordinal sort fixes the order in which the three file names are compared.
        Assert.Equal(new[] { "参数.txt", "成果表.csv", "洪水过程图.bmp" }, Directory.GetFiles(output).Select(Path.GetFileName).OrderBy(n => n, StringComparer.Ordinal));
        // The header, 401 rows and the grid's empty row for new entries.
        Assert.Equal(403, File.ReadAllLines(Path.Combine(output, "成果表.csv"), Encoding.Default).Length);

        // These values are changed first so the reload below must be seen restoring them.
        Field<RadioButton>(parameters, "radioButtonOne").Checked = true;
        Field<TextBox>(parameters, "tBW3Interval").Text = "1";
        // Reading the first row of the tab-separated parameter file sets three intervals, 360
        // hours, the saved W3 volume and volume unit index 2.
        parameters.ReadParametersFromTextTable(TextFileReader.Read(Path.Combine(output, "参数.txt"), '\t')[0]);
        Assert.True(Field<RadioButton>(parameters, "radioButtonThree").Checked);
        Assert.Equal("360", Field<TextBox>(parameters, "tBW3Interval").Text);
        Assert.Equal("282.98", Field<TextBox>(parameters, "tBDesignFloodW3").Text);
        Assert.Equal(2, Field<ComboBox>(parameters, "cBVolumnUnit").SelectedIndex);
        main.Close();
    }

    [Fact]
    public void ClosingTheParametersWindowHidesItAndSetParametersShowsItAgain()
    {
        var main = new frFloodMagnification();
        main.Show();
        var parameters = Field<frParameters>(main, "frparameters");
        Field<TextBox>(parameters, "tBDataFile").Text = "typical.txt";
        // Closing the parameters window only hides it; it is not disposed and keeps its text.
        parameters.Close();
        Assert.False(parameters.Visible);
        Assert.False(parameters.IsDisposed);
        Field<ToolStripMenuItem>(main, "设置参数SToolStripMenuItem").PerformClick();
        Assert.True(parameters.Visible);
        Assert.Equal("typical.txt", Field<TextBox>(parameters, "tBDataFile").Text);
        main.Close();
    }
    [Fact]
    public void MovingTheDataPointScrollbarBeforeAnyRunDoesNothing()
    {
        var main = new frFloodMagnification();
        main.Show();
        var bar = Field<HScrollBar>(main, "hScrollBarSelectDataPoint");
        // OnScroll is protected, so it is called by reflection. The test passes if moving the bar
        // before any run throws nothing.
        typeof(ScrollBar).GetMethod("OnScroll", BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(bar, new object[] { new ScrollEventArgs(ScrollEventType.SmallIncrement, 1) });
        main.Close();
    }
}
