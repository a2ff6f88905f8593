/*
 * Holds settable inputs of the trial water-level calculation. Nothing is checked or defaulted, so
 * values read 0 or false until set.
 */
namespace HydroLib
{
    /// <summary>
    /// 推求上游断面水位（试算法）所用的参数：糙率N、试算步长Step、断面间距S、动能修正系数α、局部水头损失系数ζ。
    /// </summary>
    public class RSPParameters
    {
        public double N { get; set; }
        public double Step { get; set; }
        public double S { get; set; }
        public double Alpha { get; set; }
        public double Zeta { get; set; }

        /// <summary>
        /// 是否计算局部水头损失。
        /// </summary>
        public bool HavingHeadLoss { get; set; }
    }
}
