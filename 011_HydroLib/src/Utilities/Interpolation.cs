/*
 * Interpolates y at a given x from a two-column array of points sorted by ascending x, in one of
 * three ways. It can interpolate linearly with a front-to-back scan, linearly with bisection, or
 * along a cubic spline through the points that is sampled into a dense polyline and then read
 * linearly. Every method throws on a null array, on fewer than two rows, or on an x outside the
 * first and last x values.
 */
using System;

namespace HydroLib.Utilities
{
    /// <summary>
    /// 插值类
    /// </summary>
    public class Interpolation
    {
        #region 静态方法
        /// <summary>
        /// 线性插值，采用的算法为遍历算法
        /// </summary>
        /// <param name="xy">用以插值的数据，数组中数据必须按照横坐标有序排列</param>
        /// <param name="x">被插值点的横坐标</param>
        /// <returns>插值得到的结果</returns>
        public static double LinearInterpolate(double[,] xy, double x)
        {
            double result = 0.0;

            if (xy == null)
            {
                throw new ArgumentNullException("xy");
            }

            int length = xy.GetUpperBound(0) + 1;

            if (length < 2)
            {
                throw new ArgumentException("已知数据点应不少于2个！", "xy");
            }

            // An x equal to either end value is accepted.
            if (x < xy[0, 0] || x > xy[length - 1, 0])
            {
                throw new ArgumentOutOfRangeException("x", "越界了！");
            }

            // An exact hit on a point returns its y. Otherwise the first segment with x above its
            // left end and at or below its right end is used, which also covers x at the last
            // point. Example: points (0, 10) and (10, 30) with x = 4 give 10 + 4 × 20 / 10 = 18.
            for (int i = 0; i < length - 1; i++)
            {
                if (xy[i, 0] == x)
                {
                    result = xy[i, 1];
                    break;
                }

                if (x > xy[i, 0] && x <= xy[i + 1, 0])
                {
                    result = xy[i, 1] + (x - xy[i, 0]) * (xy[i + 1, 1] - xy[i, 1])
                        / (xy[i + 1, 0] - xy[i, 0]);
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// 线性插值，采用对半分思想来查询位置，比遍历算法要快
        /// </summary>
        /// <param name="xy">用以插值的数据，数组中数据必须按照横坐标有序排列</param>
        /// <param name="x">被插值点的横坐标</param>
        /// <returns>插值得到的结果</returns>
        public static double DichotomyLinearInterpolate(double[,] xy, double x)
        {
            double result = 0.0;

            if (xy == null)
            {
                throw new ArgumentNullException("xy");
            }

            int length = xy.GetUpperBound(0) + 1;

            if (length < 2)
            {
                throw new ArgumentException("已知数据点应不少于2个！", "xy");
            }

            if (x < xy[0, 0] || x > xy[length - 1, 0])
            {
                throw new ArgumentOutOfRangeException("x", "越界了！");
            }

            // Keeps x above xy[firstIndex] (or equal to it at the start) and at or below
            // xy[secondIndex], halving the range until the two indices are adjacent; that pair is
            // the segment used below.
            int firstIndex = 0; //一定是最小索引
            int secondIndex = xy.GetUpperBound(0);
            int middleIndex = 0;

            while (true)
            {
                if (secondIndex - firstIndex == 1)
                {
                    break;
                }

                // Only the lower bound is tested for an exact hit; a hit on the upper end still
                // comes out exact from the formula below.
                if (x == xy[firstIndex, 0])
                {
                    return xy[firstIndex, 1];
                }

                // Example: x values 0, 10, 20, 30, 40 and x = 25 give a middle of 2, so firstIndex
                // becomes 2. The next middle is 3, and 25 is not above 30, so secondIndex becomes
                // 3; the segment from 20 to 30 is then interpolated.
                middleIndex = firstIndex + (secondIndex - firstIndex) / 2;

                if (x > xy[middleIndex, 0] && x <= xy[secondIndex, 0])
                {
                    firstIndex = middleIndex;
                }
                else
                {
                    secondIndex = middleIndex;
                }
            }

            // Same straight-line formula as LinearInterpolate, on the segment the search ended on.
            result = xy[firstIndex, 1]
                + (x - xy[firstIndex, 0]) * (xy[firstIndex + 1, 1] - xy[firstIndex, 1])
                / (xy[firstIndex + 1, 0] - xy[firstIndex, 0]);

            return result;
        }

        /// <summary>
        /// 自定义函数--spl的插值方式，采用的方法是三次参数样条插值方法
        /// </summary>
        /// <param name="xy">数据系列</param>
        /// <param name="x">需要插值的横坐标</param>
        /// <param name="additionalNode">他的意思是在相邻两点间采用DichotomyLinearInterpolate插值方法进行插值。
        /// 由于插值样条是通过一个数据系列的所有点，所以一般采用本函数进行插值时，该参数的取值取1就可以了</param>
        /// <returns>被插点的纵坐标</returns>
        public static double CubicSplineInterpolate(double[,] xy, double x, int additionalNode)
        {
            #region 变量定义
            if (xy == null)
            {
                throw new ArgumentNullException("xy");
            }

            int length = xy.GetUpperBound(0) + 1;

            if (length < 2)
            {
                throw new ArgumentException("已知数据点应不少于2个！", "xy");
            }

            if (x < xy[0, 0] || x > xy[length - 1, 0])
            {
                throw new ArgumentOutOfRangeException("x", "越界了！");
            }

            // Copies the two columns into separate arrays for the spline solver.
            double[] xx = new double[xy.GetUpperBound(0) + 1];
            double[] yy = new double[xy.GetUpperBound(0) + 1];

            #region 赋值
            int i;

            for (i = 0; i < xx.Length; i++)
            {
                xx[i] = xy[i, 0];
                yy[i] = xy[i, 1];
            }
            #endregion

            // Stays PositiveInfinity if no pair of consecutive samples brackets x.
            double result = double.PositiveInfinity;

            //xx[]为已知细插值样条的N个数据点的横坐标，yy[]为已知细插值样条的N个数据点的纵坐标；
            //SPLINE为样条类型标记：SPLINE=0时为自由样条；SPLINE=1时为抛物线样条；SPLINE=2时为固支样条；SPLINE=3时为非扭结样条;
            //h[I]为第I段弦长，alpha[P]，bata[P]和Cq[P]是用于求解模线的三对角方程组的系数；
            //R[I]和S[I]都是用于求解模线的三对角方程组的右端项。


            double[] X = new double[100000];
            // Fixed work arrays: the data may have at most 10000 rows here, and all segments
            // together at most 100000 samples.
            double[] Y = new double[100000];
            int sampleCount;
            int lastIndex;
            int splineType;

            sampleCount = 0;
            lastIndex = xx.GetUpperBound(0);
            // splineType is fixed at 2, so only the case-2 end rows below apply and the splineType
            // == 0 branches are not taken.
            splineType = 2;
            double _alpha = 0.0;
            double beta = 0.0;
            double gama = 0.0;
            double _beta = 0.0;
            double[] alpha = new double[10000];
            double[] bata = new double[10000];
            double[] Cq = new double[10000];
            double[] R = new double[10000];
            double[] S = new double[10000];
            double[] m = new double[10000];
            double[] M = new double[10000];
            double t = 0.0;
            double w = 0.0;
            double y = 0.0;
            double z = 0.0;
            double AA = 0.0;
            double BB = 0.0;
            double y_value;
            double[] h = new double[10000];
            double[] Mx = new double[10000];
            double[] My = new double[10000];
            double[] t2 = new double[4];

            #endregion

            #region 绘制
            //***弦xy中第i段的弦长h[i]，i=1,…,N-1***
            sampleCount = 0;
            // The curve is parametrised by chord length: h[i] is the straight distance in the
            // plane between points i-1 and i. Example: (0, 0) and (3, 4) give 5.
            for (i = 1; i <= lastIndex; i++)
            {
                h[i] = Math.Pow(xx[i] - xx[i - 1], 2) + Math.Pow(yy[i] - yy[i - 1], 2);
                h[i] = Math.Sqrt(h[i]);
            }
            //*** 求出张成步进力驱动模线的三对角方程组的方程系数和右端项***
            switch (splineType)
            {
                case 0:
                    t2[0] = (xx[1] - xx[0]) / h[1];
                    t2[1] = (xx[2] - xx[1]) / h[2];
                    t2[2] = (t2[1] - t2[0]) / (h[2] + h[1]);
                    _alpha = t2[0] - t2[2] * h[1];
                    t2[0] = (yy[1] - yy[0]) / h[1];
                    t2[1] = (yy[2] - yy[1]) / h[2];
                    t2[2] = (t2[1] - t2[0]) / (h[2] + h[1]);
                    gama = t2[0] - t2[2] * h[1];
                    t2[0] = (xx[lastIndex] - xx[lastIndex - 1]) / h[lastIndex];
                    t2[1] = (xx[lastIndex - 1] - xx[lastIndex - 2]) / h[lastIndex - 1];
                    t2[2] = (t2[0] - t2[1]) / (h[lastIndex] + h[lastIndex - 1]);
                    beta = t2[0] + t2[2] * h[lastIndex];
                    t2[0] = (yy[lastIndex] - yy[lastIndex - 1]) / h[lastIndex];
                    t2[1] = (yy[lastIndex - 1] - yy[lastIndex - 2]) / h[lastIndex - 1];
                    t2[2] = (t2[0] - t2[1]) / (h[lastIndex] + h[lastIndex - 1]);
                    _beta = t2[0] + t2[2] * h[lastIndex];
                    alpha[0] = 1.0;
                    Cq[0] = 0;
                    alpha[lastIndex] = 1.0;
                    bata[lastIndex] = 0;
                    break;
                case 1:
                    alpha[0] = 1.0;
                    Cq[0] = 0;
                    R[0] = _alpha;
                    S[0] = gama;
                    alpha[lastIndex] = 1.0;
                    bata[lastIndex] = 0;
                    R[lastIndex] = beta;
                    S[lastIndex] = _beta;
                    break;
                case 2:
                    // End rows for type 2: diagonal 2, one off-diagonal 1, and right-hand sides of
                    // three times the first or last chord's x or y component divided by its
                    // length.
                    alpha[0] = 2;
                    Cq[0] = 1;
                    R[0] = 3 * (xx[1] - xx[0]) / h[1];
                    S[0] = 3 * (yy[1] - yy[0]) / h[1];
                    alpha[lastIndex] = 2;
                    bata[lastIndex] = 1;
                    R[lastIndex] = 3 * (xx[lastIndex] - xx[lastIndex - 1]) / h[lastIndex];
                    S[lastIndex] = 3 * (yy[lastIndex] - yy[lastIndex - 1]) / h[lastIndex];
                    break;
                case 3:
                    alpha[0] = 2;
                    Cq[0] = 1;
                    R[0] = 3 * (xx[1] - xx[0]) / h[1] - (h[1] * (xx[2] - xx[1]) / h[2] - xx[1] + xx[0]) / (h[1] + h[2]);
                    S[0] = 3 * (yy[1] - yy[0]) / h[1] - (h[1] * (yy[2] - yy[1]) / h[2] - yy[1] + yy[0]) / (h[1] + h[2]);
                    alpha[lastIndex] = 2;
                    bata[lastIndex] = 1;
                    R[lastIndex] = 3 * (xx[lastIndex] - xx[lastIndex - 1]) / h[lastIndex];
                    R[lastIndex] = R[lastIndex] + (xx[lastIndex] - xx[lastIndex - 1] - h[lastIndex] * (xx[lastIndex - 1] - xx[lastIndex - 2]) / h[lastIndex - 1]) / (h[lastIndex] + h[lastIndex - 1]);
                    S[lastIndex] = 3 * (yy[lastIndex] - yy[lastIndex - 1]) / h[lastIndex];
                    S[lastIndex] = S[lastIndex] + (yy[lastIndex] - yy[lastIndex - 1] - h[lastIndex] * (yy[lastIndex - 1] - yy[lastIndex - 2]) / h[lastIndex - 1]) / (h[lastIndex] + h[lastIndex - 1]);

                    break;
            }

            // Interior rows: diagonal 2(h[i] + h[i+1]), lower entry bata[i] = h[i+1] and upper
            // entry Cq[i] = h[i]. R and S are the right-hand sides of the x and y systems, which
            // share one matrix.
            for (i = 1; i <= lastIndex - 1; i++)
            {
                alpha[i] = 2 * (h[i] + h[i + 1]);
                bata[i] = h[i + 1];
                Cq[i] = h[i];
                R[i] = 3 * (h[i] * (xx[i + 1] - xx[i]) / h[i + 1] + h[i + 1] * (xx[i] - xx[i - 1]) / h[i]);
                S[i] = 3 * (h[i] * (yy[i + 1] - yy[i]) / h[i + 1] + h[i + 1] * (yy[i] - yy[i - 1]) / h[i]);
            }

            #region 求Doolittle分解系数q[i]（i=1,2,…,N），0<q[i]<1,以及过渡变量M[i]
            if (splineType == 0)
                Cq[0] = 0;
            else
                Cq[0] = Cq[0] / alpha[0];

            // Forward elimination: alpha becomes the reduced diagonal and Cq the upper entry
            // divided by it, and both right-hand sides reuse them.
            for (i = 1; i <= lastIndex; i++)
            {
                alpha[i] = alpha[i] - bata[i] * Cq[i - 1];
                Cq[i] = Cq[i] / alpha[i];
            }

            if (splineType == 0)
            {
                M[0] = 0;
                m[0] = 0;
            }
            else
            {
                M[0] = R[0] / alpha[0];
                m[0] = S[0] / alpha[0];
            }
            // M and m are the forward-substituted right-hand sides for x and y.
            for (i = 1; i <= lastIndex; i++)
            {
                M[i] = (R[i] - bata[i] * M[i - 1]) / alpha[i];
                m[i] = (S[i] - bata[i] * m[i - 1]) / alpha[i];
            }
            #endregion

            #region 求出模线在各个被测点处的二阶导数值
            // Back substitution from the last row gives Mx and My, used below as the coefficient
            // of t in each segment's cubic for x and y, i.e. their slopes at each point.
            Mx[lastIndex] = M[lastIndex];
            My[lastIndex] = m[lastIndex];
            for (i = lastIndex - 1; i >= 0; i--)
            {
                Mx[i] = M[i] - Cq[i] * Mx[i + 1];
                My[i] = m[i] - Cq[i] * My[i + 1];
            }

            // For segment j, w and y (for x) and z and AA (for y) are the t-squared and t-cubed
            // coefficients set by the end values and slopes, so the cubic passes point j at t = 0
            // and point j+1 at t = h[j+1].
            for (int j = 0; j <= lastIndex - 1; j++)
            {
                w = (3 * (xx[j + 1] - xx[j]) / h[j + 1] - 2 * Mx[j] - Mx[j + 1]) / h[j + 1];
                y = (2 * (xx[j] - xx[j + 1]) / h[j + 1] + Mx[j]
                    + Mx[j + 1]) / h[j + 1] / h[j + 1];
                z = (3 * (yy[j + 1] - yy[j]) / h[j + 1] - 2 * My[j] - My[j + 1]) / h[j + 1];
                AA = (2 * (yy[j] - yy[j + 1]) / h[j + 1] + My[j]
                    + My[j + 1]) / h[j + 1] / h[j + 1];
                t = 0;
                // With additionalNode = 1 only t = 0 is sampled, which is point j itself, so the
                // polyline runs through the data points alone and the result equals linear
                // interpolation between them.
                while (t < h[j + 1])
                {
                    BB = xx[j] + (Mx[j] + (w + y * t) * t) * t;
                    y_value = yy[j] + (My[j] + (z + AA * t) * t) * t;
                    X[sampleCount] = BB;
                    Y[sampleCount] = y_value;
                    sampleCount++;
                    // Each segment gets additionalNode samples along its own chord; a segment of
                    // length 0 gets none.
                    t = t + h[j + 1] / additionalNode;
                }

                // Each segment closes with its exact end point, so the next segment's first sample
                // repeats it. The lookup below skips such zero-width pairs, because x cannot be
                // both at least and below the same value.
                X[sampleCount] = xx[j + 1];
                Y[sampleCount] = yy[j + 1];
                sampleCount++;
            }

            // Sets the first sample exactly to the first data point.
            X[0] = xx[0];
            Y[0] = yy[0];

            // Linear scan over consecutive samples; an x equal to the final sample returns its y
            // directly, since the half-open test would miss it.
            for (int j = 0; j <= sampleCount - 1; j++)
            {
                if ((x == X[j]) && (j == (sampleCount - 1)))
                {
                    result = Y[j];
                    break;
                }

                if ((x >= X[j]) && (x < X[1 + j]))
                {
                    result = Y[j] + (Y[j + 1] - Y[j]) * (x - X[j])
                        / (X[j + 1] - X[j]);
                    break;
                }
            }
            #endregion
            #endregion

            return result;
        }
        #endregion
    }
}
