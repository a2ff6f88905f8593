/*
 * Computes Pearson type III frequency values and Hazen paper coordinates, all built on
 * NormalQuantile. GetXOfHaisen maps a frequency to the plotting axis, GetΦ turns a frequency and
 * Cs into the frequency factor, and GetXp turns that factor into a design value. A frequency
 * outside (0, 100) makes NormalQuantile throw.
 */
using System;

namespace HydroLib.HFA
{
    /// <summary>
    /// 皮尔逊III型分布的频率计算与海森概率格纸的坐标。频率p均以百分数表示（超过概率）。
    /// </summary>
    public static class Pearson3
    {
        /// <summary>
        /// 海森概率格纸上频率p(%)的横坐标：标准正态分布的p/100分位数加3.719，使0.01%落在0、99.99%落在7.438。
        /// </summary>
        public static double GetXOfHaisen(double p)
        {
            return NormalQuantile(p / 100) + 3.719;
        }

        /// <summary>
        /// 离均系数Φ：频率p(%)、偏态系数Cs时的皮尔逊III型频率因子（Wilson-Hilferty近似，Cs为0时即标准正态分位数）。
        /// </summary>
        public static double GetΦ(double p, double Cs)
        {
            // Uses 1 - p/100 because p is an exceedance frequency. For example, p = 50 gives t =
            // 0, and so Φ = 0 when Cs = 0.
            double t = NormalQuantile(1 - p / 100);
            // A near-zero Cs returns t directly, since the formula below divides by Cs.
            if (Math.Abs(Cs) < 1e-9)
            {
                return t;
            }
            double k = Cs / 6;
            return 2 / Cs * (Math.Pow(1 + k * t - k * k, 3) - 1);
        }

        /// <summary>
        /// 设计值Xp = 均值 × (1 + Cv × Φ)。
        /// </summary>
        public static double GetXp(double Φ, double Cv, double average)
        {
            // For example, average 1000, Cv 0.5 and Φ 2 give 1000 × (1 + 1) = 2000.
            return average * (1 + Cv * Φ);
        }

        /// <summary>
        /// 标准正态分布的分位数（Acklam有理逼近，相对误差约1e-9）。
        /// </summary>
        private static double NormalQuantile(double p)
        {
            if (p <= 0 || p >= 1)
            {
                throw new ArgumentOutOfRangeException("p", "频率应在0与100之间！");
            }
            double[] a = { -3.969683028665376e+01, 2.209460984245205e+02, -2.759285104469687e+02, 1.383577518672690e+02, -3.066479806614716e+01, 2.506628277459239e+00 };
            double[] b = { -5.447609879822406e+01, 1.615858368580409e+02, -1.556989798598866e+02, 6.680131188771972e+01, -1.328068155288572e+01 };
            double[] c = { -7.784894002430293e-03, -3.223964580411365e-01, -2.400758277161838e+00, -2.549732539343734e+00, 4.374664141464968e+00, 2.938163982698783e+00 };
            double[] d = { 7.784695709041462e-03, 3.224671290700398e-01, 2.445134137142996e+00, 3.754408661907416e+00 };
            double q, r;
            // The lower tail (p < 0.02425) uses q = sqrt(-2 ln p). The upper tail reuses that
            // branch by symmetry. The middle uses a rational function of r = (p - 0.5)².
            if (p < 0.02425)
            {
                q = Math.Sqrt(-2 * Math.Log(p));
                return (((((c[0] * q + c[1]) * q + c[2]) * q + c[3]) * q + c[4]) * q + c[5]) / ((((d[0] * q + d[1]) * q + d[2]) * q + d[3]) * q + 1);
            }
            if (p > 1 - 0.02425)
            {
                // Here 1 - p is below 0.02425, so the recursion ends in the lower-tail branch.
                return -NormalQuantile(1 - p);
            }
            q = p - 0.5;
            r = q * q;
            return (((((a[0] * r + a[1]) * r + a[2]) * r + a[3]) * r + a[4]) * r + a[5]) * q / (((((b[0] * r + b[1]) * r + b[2]) * r + b[3]) * r + b[4]) * r + 1);
        }
    }
}
