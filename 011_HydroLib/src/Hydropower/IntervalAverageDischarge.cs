/*
 * Plain settable pair of an interval number and its average discharge.
 */
namespace HydroLib.Hydropower
{
    /// <summary>
    /// 某一时段（以IntervalID标识）的平均流量。
    /// </summary>
    public class IntervalAverageDischarge
    {
        public int IntervalID { get; set; }
        public double Value { get; set; }
    }
}
