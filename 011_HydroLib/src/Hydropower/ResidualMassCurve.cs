/*
 * Represents a residual mass curve as an average discharge plus a list of points. It can find the
 * highest point and compute the slope of the chord between two points. DailyRunoffRegulation adds
 * AverageDischarge to such slopes to get regulated flows.
 */
using System;
using System.Collections.Generic;

namespace HydroLib.Hydropower
{
    /// <summary>
    /// 剩余流量曲线类。
    /// </summary>
    public class ResidualMassCurve
    {
        private double averageDischarge;
        private List<ResidualMassPoint> residualMassPoints;

        /// <summary>
        /// ResidualMassCurve构造函数。
        /// </summary>
        public ResidualMassCurve()
        {
            residualMassPoints = new List<ResidualMassPoint>();
        }

        /// <summary>
        /// ResidualMassCurve构造函数。
        /// </summary>
        /// <param name="averageDischarge">平均调节流量。</param>
        /// <param name="residualMassPoints">剩余流量点集合。</param>
        public ResidualMassCurve(double averageDischarge, List<ResidualMassPoint> residualMassPoints)
        {
            this.averageDischarge = averageDischarge;
            this.residualMassPoints = residualMassPoints;
        }

        /// <summary>
        /// 平均调节流量。
        /// </summary>
        public double AverageDischarge
        {
            get { return averageDischarge; }
            set { averageDischarge = value; }
        }

        /// <summary>
        /// 剩余流量点集合。
        /// </summary>
        public List<ResidualMassPoint> ResidualMassPoints
        {
            get { return residualMassPoints; }
            set { residualMassPoints = value; }
        }

        /// <summary>
        /// 寻找相关剩余流量的最大值。
        /// </summary>
        /// <returns>所需的最大值剩余流量点。</returns>
        public ResidualMassPoint FindMax()
        {
            // Starts from index 0, and only a strictly greater value changes the choice, so among
            // equal maxima the earliest point wins. An empty list throws on the final index.
            int maxIndex = 0;
            if (residualMassPoints == null)
            {
                return null;
            }
            for (int i = 1; i < residualMassPoints.Count; i++)
            {
                if (residualMassPoints[i].ResidualMassValue > residualMassPoints[maxIndex].ResidualMassValue)
                {
                    maxIndex = i;
                }
            }

            return residualMassPoints[maxIndex];
        }

        /// <summary>
        /// 根据A、B两点计算得到斜率。
        /// </summary>
        /// <param name="pointA">A点。</param>
        /// <param name="pointB">B点。</param>
        /// <returns>斜率。</returns>
        public static double GetSlope(ResidualMassPoint pointA, ResidualMassPoint pointB)
        {
            if (pointA == null || pointB == null)
            {
                throw new ArgumentNullException();
            }
            // The slope is the rise divided by the difference in IntervalID. For example, values 5
            // and 15 at IDs 1 and 3 give 5. The two points must not share an IntervalID.
            return (pointB.ResidualMassValue - pointA.ResidualMassValue) / (pointB.IntervalID - pointA.IntervalID);
        }
    }
}
