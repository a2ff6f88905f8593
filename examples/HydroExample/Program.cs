// Reads a tab-separated hydrograph (a name line, a header line, then time and discharge rows) and
// prints its peak, its largest 24-hour flood volume, a Muskingum routing of it and a Pearson III
// design value. Usage: HydroExample.exe [hydrograph.txt]
using System;
using System.IO;
using HydroLib;
using HydroLib.Data;
using HydroLib.HFA;

class Program
{
    static void Main(string[] args)
    {
        string file = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hydrograph.txt");
        Flood flood = ObjectFactory.GetFlood(TextFileReader.Read(file, '\t')[0]);
        DischargePoint peak = flood.FindPeekFlow();
        Console.WriteLine("{0}: {1} points, peak {2} m3/s at {3:yyyy-MM-dd HH:mm}", flood.Name, flood.DischargeHydrograph.Count, peak.Discharge, peak.Time);

        DateTime start = DateTime.MinValue;
        double volume = flood.GetMaxFloodVolume(24 * 60, ref start);
        Console.WriteLine("Largest 24-hour volume: {0:0.000} million m3, from {1:yyyy-MM-dd HH:mm}", volume / 1e6, start);

        Flood routed = MuskingunMethod.Calculate(flood, new MuskingunParameters { C0 = 0.2, C1 = 0.5, C2 = 0.3 });
        DischargePoint routedPeak = routed.FindPeekFlow();
        Console.WriteLine("Muskingum (C0 0.2, C1 0.5, C2 0.3): peak {0:0.0} m3/s at {1:yyyy-MM-dd HH:mm}", routedPeak.Discharge, routedPeak.Time);

        // The peak taken as the mean of an annual-maximum series with Cv 0.5 and Cs = 2 Cv.
        double q1 = Pearson3.GetXp(Pearson3.GetΦ(1, 1.0), 0.5, peak.Discharge);
        Console.WriteLine("Pearson III 1% design value (mean {0}, Cv 0.5, Cs 1.0): {1:0.0} m3/s", peak.Discharge, q1);
    }
}
