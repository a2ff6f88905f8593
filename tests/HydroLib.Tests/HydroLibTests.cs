/*
 * Tests of the hydrology library: reading and writing text tables, interpolation, rounding,
 * calendars, flood hydrographs, reservoir curves, routing, cross-section hydraulics, frequency
 * curves and daily regulation. Each test builds its inputs in code or in a temporary file, then
 * checks results that the comments near each assertion work out by hand. Only the hydrographs
 * share one helper and a fixed start time, so the tests depend on no order and share no state.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using HydroLib;
using HydroLib.Data;
using HydroLib.HFA;
using HydroLib.Hydropower;
using HydroLib.Utilities;
using Xunit;

public class HydroLibTests
{
    /// <summary>
    /// Fixed start of every hydrograph that Hourly builds, so expected times are simple offsets
    /// from it.
    /// </summary>
    static readonly DateTime T0 = new DateTime(2020, 7, 1);

    /// <summary>A hydrograph with one point an hour.</summary>
    static Flood Hourly(params double[] q)
    {
        // Point i falls at T0 plus i hours, so Hourly(100, 200) has 100 at 00:00 and 200 at 01:00.
        var f = new Flood { Name = "f" };
        for (int i = 0; i < q.Length; i++) f.DischargeHydrograph.Add(new DischargePoint(T0.AddHours(i), q[i]));
        return f;
    }

    [Fact]
    public void TextFilesAreReadInBlocksAndTablesWrittenBack()
    {
        string file = Path.GetTempFileName();
        // Two blocks are separated by a blank line. The first names its columns on its second
        // line. The second goes straight to numbers, so it gets generated column names.
        File.WriteAllText(file, "Flood A\nTime\tQ\n2020-07-01 00:00\t100\n2020-07-01 01:00\t300\n\nNumbers\n1\t2\n3\t4\n");
        List<TextTable> tables = TextFileReader.Read(file, '\t');
        Assert.Equal(new[] { "Flood A", "Numbers" }, tables.Select(t => t.Name));
        Assert.Equal(new[] { "Time", "Q" }, tables[0].Columns.Select(c => c.Name));
        Assert.Equal(new[] { "列1", "列2" }, tables[1].Columns.Select(c => c.Name));
        Assert.Equal(2, tables[1].Rows.Count);
        // The expected text is written with CRLF and converted to the platform's newline, because
        // ToString ends each line with Environment.NewLine.
        Assert.Equal("Numbers\r\n列1\t列2\r\n1\t2\r\n3\t4\r\n".Replace("\r\n", Environment.NewLine), tables[1].ToString());
        // ToString1 takes the field separator, so the same table can be written with commas
        // instead of tabs.
        Assert.StartsWith("Flood A" + Environment.NewLine + "Time,Q" + Environment.NewLine + "2020-07-01 00:00,100", tables[0].ToString1(","));

        // The flood takes its name from the table name, and its points from the rows.
        Flood flood = ObjectFactory.GetFlood(tables[0]);
        Assert.Equal("Flood A", flood.Name);
        Assert.Equal(300, flood.DischargeHydrograph[1].Discharge);

        // A table without columns, as ToString writes it, is followed by a blank line and the next table.
        File.WriteAllText(file, new TextTable("Empty").ToString() + Environment.NewLine + tables[1].ToString());
        List<TextTable> again = TextFileReader.Read(file, '\t');
        Assert.Equal(new[] { "Empty", "Numbers" }, again.Select(t => t.Name));
        Assert.Empty(again[0].Columns);
        Assert.Equal(2, again[1].Rows.Count);
        // A row must have one field for each column; the first table has two.
        Assert.ThrowsAny<Exception>(() => tables[0].AddRow("only one field"));
    }

    [Fact]
    public void InterpolationIsLinearBetweenPointsAndRefusesPointsOutside()
    {
        double[,] xy = { { 0, 0 }, { 10, 100 }, { 20, 0 } };
        // The point 2.5 lies a quarter of the way from (0,0) to (10,100), which gives 25.
        Assert.Equal(25, Interpolation.LinearInterpolate(xy, 2.5), 9);
        // The point 15 lies halfway down the falling segment from 100 to 0, which gives 50.
        Assert.Equal(50, Interpolation.DichotomyLinearInterpolate(xy, 15), 9);
        Assert.Throws<ArgumentOutOfRangeException>(() => Interpolation.DichotomyLinearInterpolate(xy, 21));
        // A table with a single point has no segment to interpolate on.
        Assert.Throws<ArgumentException>(() => Interpolation.LinearInterpolate(new double[,] { { 0, 1 } }, 0));
        // A cubic spline through points of a straight line is that line.
        double[,] line = { { 0, 1 }, { 1, 3 }, { 2, 5 }, { 3, 7 } };
        // On y = 2x + 1, x = 1.5 gives 4.
        Assert.Equal(4, Interpolation.CubicSplineInterpolate(line, 1.5, 10), 2);
        // A last chord far shorter than the others still samples each segment a few times.
        double[,] shortEnd = { { 0, 1 }, { 100, 201 }, { 200, 401 }, { 200.001, 401.002 } };
        // On the line y = 2x + 1, x = 50 gives 101. The last two points are only 0.001 apart.
        Assert.Equal(101, Interpolation.CubicSplineInterpolate(shortEnd, 50, 10), 2);
    }

    [Fact]
    public void RoundingValidationAndCalendar()
    {
        // Round keeps the given number of significant digits: 12345.678 keeps 1, 2 and 3, giving
        // 12300.
        Assert.Equal(12300, DataFormatter.Round(12345.678, 3), 6);
        Assert.Equal(32800, DataFormatter.Round(32835, 3), 6);
        Assert.Equal(1.24, DataFormatter.Round(1.235, 3), 9);
        // Zero has no leading digit to count from and must come back as 0.
        Assert.Equal(0, DataFormatter.Round(0, 3));
        Assert.Equal(-1.23, DataFormatter.Round(-1.234, 3), 9);
        Assert.Equal(0.00000123, DataFormatter.Round(0.000001234, 3), 12);

        Assert.True(Validation.IsPositiveInteger("+42"));
        // A leading zero is refused, while a leading plus sign is allowed.
        Assert.False(Validation.IsPositiveInteger("042"));
        Assert.True(Validation.IsNumeral("-3.5"));
        Assert.False(Validation.IsNumeral("3."));

        Assert.True(DateAnalyzer.IsLeapYear(2000));
        Assert.False(DateAnalyzer.IsLeapYear(1900));
        Assert.Equal(29, DateAnalyzer.DaysInAMonth(2024, 2));
        Assert.Equal(366, DateAnalyzer.GetDays(2024));
        // 31 days of January and 29 of February in 2024 put 1 March at day 61.
        Assert.Equal(61, DateAnalyzer.GetSequenceNumberAccordingToDate(new DateTime(2024, 3, 1)));
        // 2023 is not a leap year, so day 60 is 31 + 28 + 1, which is 1 March.
        Assert.Equal(new DateTime(2023, 3, 1), DateAnalyzer.GetDateAccordingToSequenceNumber(2023, 60));
    }

    [Fact]
    public void FloodPeakLevelsVolumesAndResampling()
    {
        Flood f = Hourly(100, 200, 400, 300, 100, 100);
        Assert.Equal(400, f.FindPeekFlow().Discharge);
        Assert.Equal(T0.AddHours(2), f.FindPeekFlow().Time);
        // 02:30 is halfway between 400 at 02:00 and 300 at 03:00.
        Assert.Equal(350, f.LinearInterpolateOfDH(T0.AddMinutes(150)), 9);

        f.WaterLevelHydrograph.Add(new WaterLevelPoint { Time = T0, WaterLevel = 50 });
        f.WaterLevelHydrograph.Add(new WaterLevelPoint { Time = T0.AddHours(2), WaterLevel = 54 });
        Assert.Equal(54, f.FindMaxWaterLevel().WaterLevel);

        // The largest two-hour volume starts where Q(t) = Q(t + 2 h), at 1:15 (250 m3/s):
        // 0.75 h·(250+400)/2 + 1 h·(400+300)/2 + 0.25 h·(300+250)/2 = 662.5 m3/s·h.
        DateTime start = DateTime.MinValue;
        // The volume comes back in m3, so the worked 662.5 m3/s·h is multiplied by 3600 s.
        Assert.Equal(662.5 * 3600, f.GetMaxFloodVolume(120, ref start), 3);
        Assert.Equal(T0.AddMinutes(75), start);
        // Any window ending after the record is refused.
        DateTime none = DateTime.MinValue;
        Assert.ThrowsAny<Exception>(() => Hourly(1, 2, 3).GetMaxFloodVolume(24 * 60, ref none));

        // Six hourly points span 5 h. At 30-minute steps that is 10 intervals, or 11 points. Point
        // 3 falls at 01:30, halfway between 200 and 400.
        f.fractionizeDH(30);
        Assert.Equal(11, f.DischargeHydrograph.Count);
        Assert.Equal(300, f.DischargeHydrograph[3].Discharge, 9);

        var backwards = Hourly(1, 2);
        backwards.DischargeHydrograph.Reverse();
        // The points are reversed, so time decreases. GetXYOfDH must throw with this message.
        Assert.Contains("数据系列的x值应递增！", Assert.ThrowsAny<Exception>(() => backwards.GetXYOfDH()).Message);
    }

    [Fact]
    public void TrapezoidIntegralInterpolatesItsEnds()
    {
        double[,] xy = { { 0, 0 }, { 10, 10 }, { 20, 10 } };
        // From 0 to 10 the area is (0+10)/2·10 = 50, and from 10 to 20 it is 10·10 = 100.
        Assert.Equal(50 + 100, Intergration.TrapezoidIntegral(xy, 0, 20), 9);
        int index = 0;
        // The lower end 5 is interpolated to y = 5, so (5+10)/2·5 = 37.5, and 10 to 15 adds 50.
        // The index is the segment of the lower limit, 0 here.
        Assert.Equal(37.5 + 50, Intergration.TrapezoidIntegral(xy, 5, 15, ref index), 9);
        Assert.Equal(0, index);
        // Both limits lie in segment 1, where y = 10, so the area is 10·5 = 50. The index is left
        // at 1.
        Assert.Equal(50, Intergration.TrapezoidIntegral(xy, 12, 17, ref index), 9);
        Assert.Equal(1, index);
        // The upper limit 25 lies past the last x, 20.
        Assert.Throws<ArgumentOutOfRangeException>(() => Intergration.TrapezoidIntegral(xy, 5, 25));
    }

    [Fact]
    public void ReservoirCurvesAndTheStorageEquation()
    {
        var sc = new StorageCurve(new double[,] { { 100, 0 }, { 110, 100 } }, StorageUnit.MillionStere);
        // Storage rises linearly from 0 at level 100 to 100 at level 110 (MillionStere), so level
        // 105 holds 50.
        Assert.Equal(50, sc.GetStorage(105), 9);
        Assert.Equal(102, sc.GetWaterLevel(20), 9);
        var dcc = new DischargeCapacityCurve(new double[,] { { 100, 0 }, { 110, 1000 } });
        // Level 102.5 is a quarter of the way up, so 1000/4 = 250.
        Assert.Equal(250, dcc.GetDischarge(102.5), 9);

        // The combined curve goes through level: storage 50 gives level 105, which gives 500 m3/s.
        // Discharge 200 gives level 102, which gives storage 20.
        var sdcc = new StorageDischargeCapacityCurve(sc, dcc);
        Assert.Equal(500, sdcc.GetDischarge(50), 6);
        Assert.Equal(20, sdcc.GetStorage(200), 6);
        // VQ is a table of 1001 storage–discharge rows built from the two curves.
        Assert.Equal(1001, sdcc.VQ.GetLength(0));
        Assert.Equal(1000, sdcc.GetDischarge(100), 6);

        // Storage 0, inflow 1000 m3/s through an hour: (0 + 1000 - 0) - 2V/3600 = q(V) = 10 V / 1e6
        // gives V = 1000 / (10/1e6 + 2/3600) = 1.7682e6 m3 and q = 17.68 m3/s.
        double vEnd = 0;
        // vEnd comes back through ref in the curve's unit, million m3, so 1.7682e6 m3 reads as
        // 1.7682.
        double q = new FloodRouting().GetqEnd(sdcc.VQ, 3600, StorageUnit.MillionStere, 0, 0, ref vEnd, 0, 1000);
        Assert.Equal(17.68, q, 1);
        Assert.Equal(1.7682, vEnd, 3);
    }

    [Fact]
    public void MuskingumRoutesWithItsThreeCoefficients()
    {
        // Outflow starts at the first inflow, 100. Next, 0.2·200 + 0.5·100 + 0.3·100 = 120, then
        // 0.2·100 + 0.5·200 + 0.3·120 = 156.
        Flood routed = MuskingunMethod.Calculate(Hourly(100, 200, 100), new MuskingunParameters { C0 = 0.2, C1 = 0.5, C2 = 0.3 });
        Assert.Equal(new double[] { 100, 120, 156 }, routed.DischargeHydrograph.Select(p => Math.Round(p.Discharge, 6)));
        // A single point gives no interval to route.
        Assert.Throws<InvalidOperationException>(() => MuskingunMethod.Calculate(Hourly(1), new MuskingunParameters()));
    }

    [Fact]
    public void CrossSectionGeometryAndTheUpstreamLevelTrial()
    {
        // A V-shaped section: bed from (0, 10) down to (10, 0) and up to (20, 10).
        var section = new RiverCrossSection(new List<ElevationPoint> {
            new ElevationPoint { X = 0, Y = 10 }, new ElevationPoint { X = 10, Y = 0 }, new ElevationPoint { X = 20, Y = 10 } }) { Name = "up" };
        // At level 5 the water runs from x = 5 to x = 15, so the width is 10 and the area is
        // ½·10·5 = 25. Each wetted side is √(5² + 5²).
        Assert.Equal(25, section.GetArea(5), 9);
        Assert.Equal(10, section.GetWidth(5), 9);
        Assert.Equal(2 * Math.Sqrt(50), section.GetWaterPerimeter(5), 9);
        Assert.Equal(25 / (2 * Math.Sqrt(50)), section.GetR(25, 2 * Math.Sqrt(50)), 9);
        Assert.Throws<InvalidOperationException>(() => new RiverCrossSection(new List<ElevationPoint>()).GetArea(1));

        var asp = new ASPAlgorithm();
        // Builds the hydraulic element at level 5 for a discharge of 100, which starts the trial.
        HydraulicElement down = asp.GetHydraulicElement(section, 5, 100);
        var p = new RSPParameters { N = 0.03, Step = 0.01, S = 1000, Alpha = 1.0 };
        RSPRCSTrailCalculationProcess trial = asp.StartASPCalculation(down, section, p, 100, 100);
        Assert.Equal("up", trial.Name);
        // The last trial is the first where the energy balance Fk changes sign: the level upstream is above the one downstream.
        Assert.True(trial.Last().Fk > 0 && trial[trial.Count - 2].Fk < 0);
        Assert.True(trial.Last().HE.Z > 5);
    }

    [Fact]
    public void Pearson3FrequencyFactorsAndTheChart()
    {
        // GetXOfHaisen maps an exceedance probability in percent to a chart abscissa: 0.01 % sits
        // at 0.
        Assert.Equal(0, Pearson3.GetXOfHaisen(0.01), 3);
        Assert.Equal(3.719, Pearson3.GetXOfHaisen(50), 3);
        // With skew 0, Φ at 1 % is the normal quantile 2.326. Skew 1.0 raises it to about 3.02 and
        // pulls 50 % below zero.
        Assert.Equal(2.326, Pearson3.GetΦ(1, 0), 3);
        Assert.Equal(3.02, Pearson3.GetΦ(1, 1.0), 1);
        Assert.Equal(-0.164, Pearson3.GetΦ(50, 1.0), 2);
        // Xp = mean · (1 + Cv · Φ), so 1000 · (1 + 0.25 · 2) = 1500.
        Assert.Equal(1500, Pearson3.GetXp(2, 0.25, 1000), 9);

        var chart = new Pearson3Chart(600, 400) { Ymax = 3000, Ymin = 0 };
        chart.DrawHaisen(true, true);
        chart.AddMeasuredPearson3Series(new MeasuredPearson3Series("measured", new List<Individual> {
            new Individual(1, 2001, 2500, 10), new Individual(2, 2002, 1000, 50), new Individual(3, 2003, 400, 90) }));
        chart.AddTheoryPearson3Series(1200, 0.5, 1.0, Color.Red);
        string file = Path.GetTempFileName();
        chart.Save(file);
        using (var image = new Bitmap(file))
        {
            Assert.Equal(new Size(600, 400), image.Size);
            var colours = new HashSet<int>();
            // Every third pixel is sampled to look for the red of the theory curve without reading
            // all 240000.
            for (int x = 0; x < 600; x += 3) for (int y = 0; y < 400; y += 3) colours.Add(image.GetPixel(x, y).ToArgb());
            Assert.Contains(Color.Red.ToArgb(), colours);
        }
    }

    [Fact]
    public void DailyRegulationEvensOutTheFlowWithinItsStorage()
    {
        double[] inflow = { 10, 30, 10, 30, 10, 30 };
        var table = new IntervalAverageDischargeTable("year", inflow.Select((v, i) => new IntervalAverageDischarge { IntervalID = i + 1, Value = v }).ToList());
        // The sum and average are taken over intervals 0 to 5, inclusive: 120 over 6 days is 20.
        Assert.Equal(120, table.GetSum(0, 5), 9);
        Assert.Equal(20, table.GetAverage(0, 5), 9);

        // From the first day no longer span keeps its running departure from its own mean at or above 0,
        // so it stays 10; days 2 to 5 (30 10 30 10) even out to 20; the last day is a stage of its own.
        var regulation = new DailyRunoffRegulation(table, 1e9);
        IntervalAverageDischargeTable regulated = regulation.regulate();
        Assert.Equal(new double[] { 10, 20, 20, 20, 20, 30 }, regulated.IntervalAverageDischarges.Select(d => d.Value).ToArray());
        // A second call must give the same values, so regulate leaves the table it reads
        // unchanged.
        Assert.Equal(new double[] { 10, 20, 20, 20, 20, 30 }, regulation.regulate().IntervalAverageDischarges.Select(d => d.Value));
        // Regulation only moves water between days, so the yearly sum is kept.
        Assert.Equal(table.GetSum(0, 5), regulated.GetSum(0, 5), 6);
    }
}
