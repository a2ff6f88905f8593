/*
 * Plain data point with two settable coordinates and no behaviour.
 */
namespace HydroLib
{
    /// <summary>
    /// 河道横断面上的高程点：X为起点距，Y为高程。
    /// </summary>
    public class ElevationPoint
    {
        public double X { get; set; }
        public double Y { get; set; }
    }
}
