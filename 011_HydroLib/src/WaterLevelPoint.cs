using System;

namespace HydroLib
{
    /// <summary>
    /// 水位点，用于水位过程线。
    /// </summary>
    public class WaterLevelPoint
    {
        /// <summary>
        /// 时间。
        /// </summary>
        public DateTime Time { get; set; }

        /// <summary>
        /// 水位值。
        /// </summary>
        public double WaterLevel { get; set; }
    }
}
