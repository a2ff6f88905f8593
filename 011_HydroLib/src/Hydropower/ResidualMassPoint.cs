/*
 * Plain data point pairing an interval number with an IntervalAverageDischarge and a residual mass
 * value; nothing here computes or checks them.
 */
namespace HydroLib.Hydropower
{
    public class ResidualMassPoint
    {
        #region 字段
        private int intervalID;
        private IntervalAverageDischarge intervalAverageDischarge;
        private double residualMassValue;
        #endregion

        #region 构造函数
        /// <summary>
        /// The parameterless form leaves every field at its default value until it is set.
        /// </summary>
        public ResidualMassPoint() { }
        public ResidualMassPoint(int intervalID,
            IntervalAverageDischarge intervalAverageDischarge,
            double residualMassValue)
        {
            this.intervalID = intervalID;
            this.intervalAverageDischarge = intervalAverageDischarge;
            this.residualMassValue = residualMassValue;
        }
        #endregion

        #region 属性
        public int IntervalID
        {
            get { return intervalID; }
            set { intervalID = value; }
        }

        public IntervalAverageDischarge IntervalAverageDischarge
        {
            get { return intervalAverageDischarge; }
            set { intervalAverageDischarge = value; }
        }

        public double ResidualMassValue
        {
            get { return residualMassValue; }
            set { residualMassValue = value; }
        }
        #endregion
    }
}
