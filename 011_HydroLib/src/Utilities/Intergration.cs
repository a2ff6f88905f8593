/*
 * Integrates a piecewise-linear table by trapezoids between its breakpoints, clipping the first
 * and last pieces by interpolation in YAt. The ref overload keeps a segment cursor, so consecutive
 * windows need not rescan from the start.
 */
using System;

namespace HydroLib.Utilities
{
    /// <summary>
    /// 数值积分。
    /// </summary>
    public static class Intergration
    {
        /// <summary>
        /// 梯形法求分段线性函数y(x)在[x1, x2]上的积分，两端的y值由直线内插得到。
        /// </summary>
        /// <param name="xy">xy[i, 0]为递增的x，xy[i, 1]为相应的y。</param>
        public static double TrapezoidIntegral(double[,] xy, double x1, double x2)
        {
            int startingIndex = 0;
            return TrapezoidIntegral(xy, x1, x2, ref startingIndex);
        }

        /// <summary>
        /// 同上，但从startingIndex所指的区段开始查找x1所在的区段，并把startingIndex移到该区段，
        /// 以便依次向后滑动的积分区间继续使用。
        /// </summary>
        public static double TrapezoidIntegral(double[,] xy, double x1, double x2, ref int startingIndex)
        {
            int n = xy.GetLength(0);
            // A reversed interval, fewer than two points, or limits outside the table all throw;
            // x1 equal to x2 returns 0.
            if (n < 2 || x2 < x1 || x1 < xy[0, 0] || x2 > xy[n - 1, 0])
            {
                throw new ArgumentOutOfRangeException("x2", "积分区间超出了数据范围！");
            }
            // An invalid cursor, or one already past x1, falls back to a scan from the first
            // segment.
            if (startingIndex < 0 || startingIndex > n - 2 || xy[startingIndex, 0] > x1)
            {
                startingIndex = 0;
            }
            while (startingIndex < n - 2 && xy[startingIndex + 1, 0] <= x1)
            {
                startingIndex++;
            }

            double sum = 0;
            double xa = x1;
            double ya = YAt(xy, startingIndex, x1);
            // For example, with points (0,0), (1,2), (3,2) on [0.5, 2]: ya = 1, the first piece is
            // 0.5*(1+2)/2 = 0.75, the second is 1*(2+2)/2 = 2, and the total is 2.75.
            for (int i = startingIndex; i < n - 1 && xy[i, 0] < x2; i++)
            {
                double xb = Math.Min(xy[i + 1, 0], x2);
                double yb = YAt(xy, i, xb);
                sum += (xb - xa) * (ya + yb) / 2;
                xa = xb;
                ya = yb;
            }
            return sum;
        }

        private static double YAt(double[,] xy, int i, double x)
        {
            return xy[i, 1] + (xy[i + 1, 1] - xy[i, 1]) * (x - xy[i, 0]) / (xy[i + 1, 0] - xy[i, 0]);
        }
    }
}
