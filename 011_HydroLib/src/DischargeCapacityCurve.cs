using HydroLib.Utilities;

namespace HydroLib
{
    /// <summary>
    /// “下泄能力曲线”，表征“水位-下泄流量”关系，用直线内插法计算下泄流量。
    /// </summary>
    public class DischargeCapacityCurve
    {
        private double[,] zq;

        /// <summary>
        /// DischargeCapacityCurve构造函数。
        /// </summary>
        /// <param name="zq">zq[i, 0]为第i个系列的水位数据。zq[i, 1]为第i个系列的下泄流量数据。</param>
        public DischargeCapacityCurve(double[,] zq)
        {
            this.zq = zq;
        }

        /// <summary>
        /// zq[i, 0]为第i个系列的水位数据。zq[i, 1]为第i个系列的下泄流量数据。
        /// </summary>
        public double[,] ZQ
        {
            get { return zq; }
            set { zq = value; }
        }

        /// <summary>
        /// 根据水位计算下泄流量。
        /// </summary>
        public double GetDischarge(double waterLevel)
        {
            return Interpolation.DichotomyLinearInterpolate(zq, waterLevel);
        }
    }
}
