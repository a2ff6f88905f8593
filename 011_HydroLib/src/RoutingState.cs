/*
 * Plain mutable record of one routing time step: time, inflow, outflow, storage and water level,
 * with no checks of its own.
 */
using System;

namespace HydroLib
{
    /// <summary>
    /// 调洪演算中某一时刻的状态：入库流量、出库流量、蓄水量和水位。
    /// </summary>
    public class RoutingState
    {
        public DateTime Time { get; set; }
        public double Inflow { get; set; }
        public double Outflow { get; set; }
        public double Storage { get; set; }
        public double WaterLevel { get; set; }
    }
}
