using System;

namespace HydroLib
{
    /// <summary>
    /// 流量点，用于洪水过程线、流量过程线等场合。
    /// </summary>
    public class DischargePoint
    {
        /// <summary>
        /// Plain holder of one hydrograph point; the default constructor leaves time at
        /// DateTime.MinValue and discharge at 0.
        /// </summary>
        private DateTime time;
        private double discharge;
        /// <summary>
        /// DischargePoint构造函数。
        /// </summary>
        public DischargePoint() { }

        /// <summary>
        /// DischargePoint构造函数。
        /// </summary>
        /// <param name="time">时间。</param>
        /// <param name="discharge">流量。</param>
        public DischargePoint(DateTime time, double discharge)
        {
            // No check on the order of time or the sign of discharge; callers keep hydrograph
            // points in time order.
            this.time = time;
            this.discharge = discharge;
        }

        /// <summary>
        /// 时间，必须是DateTime类型。
        /// </summary>
        public DateTime Time
        {
            get { return time; }
            set { time = value; }
        }

        /// <summary>
        /// 流量值。
        /// </summary>
        public double Discharge
        {
            get { return discharge; }
            set { discharge = value; }
        }
    }
}
