/*
 * Performs daily regulation for a hydropower station by overriding two steps of RunoffRegulation.
 * FindRegulationPeriod decides how far one regulation stage reaches. CalculateRegulatedDischarge
 * then fills regulatediadt for that stage, using the residual mass curves rmc and translatedrmc
 * and the highest point maxrmp, all held by the base class. For any span between two curve points,
 * the regulated flow is the slope of the chord joining them plus rmc.AverageDischarge. Curve point
 * i marks the end of table interval startingIndexInTable + i - 1, so point 0 sits just before the
 * stage's first interval.
 */
namespace HydroLib.Hydropower
{
    /// <summary>
    /// 水电站日调节计算类，可以计算的情形为：
    /// 1、时段平均流量全部小于调节流量；
    /// 2、时段平均流量全部大于调节流量；
    /// 3、时段平均流量一部分小于调节流量，一部分大于调节流量；
    /// 4、时段平均流量一部分等于调节流量，一部分小于调节流量；
    /// 5、时段平均流量一部分大于调节流量，一部分等于调节流量。
    /// </summary>
    public class DailyRunoffRegulation : RunoffRegulation
    {
        /// <summary>
        /// DailyRunoffRegulation构造函数。
        /// </summary>
        /// <param name="iadt">泄洪问题时段平均入流，单位为m3/s。</param>
        /// <param name="regulatedStorage">
        ///     典型水库的调节库容，为确保调节的有效性，操作者应该具有丰富的经验。
        ///     如果给定的调节库容过大，可能会出现较大的误差。当然，计算一般偏于安全。
        /// </param>
        public DailyRunoffRegulation(IntervalAverageDischargeTable iadt, double regulatedStorage)
            : base(iadt, regulatedStorage) { }

        /// <summary>
        /// 用以找到调节的时断阶段。
        /// </summary>
        /// <param name="startingIndexInTable">本调节阶段初始对应于泄洪问题的时段下表。</param>
        /// <returns>让剩余流量极值更容易出现的最终调节时段号。</returns>
        protected override int FindRegulationPeriod(int startingIndexInTable)
        {
            // Scans candidate end indexes from the last interval back toward the start and keeps
            // the first one, which is the longest span whose running residual never drops below
            // -0.00001. The tolerance absorbs rounding. The one-interval span always passes
            // because its only residual is zero.
            int endingIndexInTable = 0;
            for (int i = iadt.IntervalAverageDischarges.Count - 1; i >= startingIndexInTable; i--)
            {
                double averageDischarge = iadt.GetAverage(startingIndexInTable, i);
                double cumulativeResidualMass = 0;
                bool isOk = true;
                for (int j = startingIndexInTable; j <= i; j++)
                {
                    // Example: flows 30, 20, 10 from the start give an average of 20 over all
                    // three and running sums 10, 10, 0, so the whole span is accepted. Flows 10,
                    // 20, 30 fail at the first step (-10) for every longer span.
                    cumulativeResidualMass += iadt.IntervalAverageDischarges[j].Value - averageDischarge;
                    if (cumulativeResidualMass < -0.00001)
                    {
                        isOk = false;
                        break;
                    }
                }
                if (isOk)
                {
                    endingIndexInTable = i;
                    break;
                }
            }
            return endingIndexInTable;
        }

        /// <summary>
        /// 计算调节流量。
        /// </summary>
        protected override void CalculateRegulatedDischarge()
        {
            // A stage of a single interval keeps its natural inflow as the regulated flow.
            if (endingIndexInTable == startingIndexInTable)
            {
                regulatediadt.IntervalAverageDischarges[startingIndexInTable].Value =
                    iadt.IntervalAverageDischarges[startingIndexInTable].Value;
                return;
            }

            // When even the highest curve point is below zero, every interval from
            // startingIndexInRMC to the curve's end gets the curve's average discharge.
            if (maxrmp.ResidualMassValue < 0)
            {
                for (int i = startingIndexInRMC + 1; i < rmc.ResidualMassPoints.Count; i++)
                {
                    regulatediadt.IntervalAverageDischarges[startingIndexInTable + i - 1].Value = rmc.AverageDischarge;
                }
                return;
            }

            double slope = 0;

            // maxrmp.IntervalID is used as a list index, so each point's IntervalID must equal its
            // position in ResidualMassPoints. This pass finds the earliest point whose chord to
            // the maximum stays within both storage limits and gives that chord's slope to each
            // interval up to the maximum.
            endingIndexInRMC = maxrmp.IntervalID;
            for (int i = 0; i < endingIndexInRMC; i++)
            {
                if (IsStorageLessThanLowerLimit(rmc.ResidualMassPoints[i], maxrmp, rmc) || IsStorageMoreThanUpperLimit(rmc.ResidualMassPoints[i], maxrmp, translatedrmc))
                {
                    continue;
                }
                startingIndexInRMC = i;
                // Example: a point with IntervalID 1 and value 5 and a maximum at IntervalID 3
                // with value 15 give slope 5, so curve intervals 2 and 3 get 5 + AverageDischarge.
                slope = ResidualMassCurve.GetSlope(rmc.ResidualMassPoints[startingIndexInRMC], maxrmp);
                for (int j = startingIndexInRMC + 1; j <= endingIndexInRMC; j++)
                {
                    regulatediadt.IntervalAverageDischarges[startingIndexInTable + j - 1].Value = slope + rmc.AverageDischarge;
                }
                break;
            }

            // Works backward from the point just found. Each round searches from index 0 for the
            // earliest acceptable start, fills that chord, makes the start the new end, and stops
            // once start and end meet.
            endingIndexInRMC = startingIndexInRMC;
            startingIndexInRMC = 0;
            //以下程序段为先求得极大值左边的斜率，然后将相关时段的调节流量计算出来。
            while (startingIndexInRMC < endingIndexInRMC)
            {
                //接下来的两个判断是重要的，是往前滤波的操作。
                if (IsStorageLessThanLowerLimit(rmc.ResidualMassPoints[startingIndexInRMC], rmc.ResidualMassPoints[endingIndexInRMC], rmc) || IsStorageMoreThanUpperLimit(rmc.ResidualMassPoints[startingIndexInRMC], rmc.ResidualMassPoints[endingIndexInRMC], translatedrmc))
                {
                    startingIndexInRMC++;
                    continue;
                }
                //求得斜率。
                slope = ResidualMassCurve.GetSlope(rmc.ResidualMassPoints[startingIndexInRMC], rmc.ResidualMassPoints[endingIndexInRMC]);
                for (int i = startingIndexInRMC + 1; i <= endingIndexInRMC; i++)
                {
                    regulatediadt.IntervalAverageDischarges[startingIndexInTable + i - 1].Value =
                        slope + rmc.AverageDischarge;
                }
                endingIndexInRMC = startingIndexInRMC;
                startingIndexInRMC = 0;
            }

            // To the right of the maximum, the same search runs toward the curve's last point.
            // Here the starting points are taken from translatedrmc, while the end point stays on
            // rmc.
            endingIndexInRMC = rmc.ResidualMassPoints.Count - 1;

            for (int i = maxrmp.IntervalID; i < endingIndexInRMC; i++)
            {
                if (IsStorageLessThanLowerLimit(translatedrmc.ResidualMassPoints[i], rmc.ResidualMassPoints[endingIndexInRMC], rmc) || IsStorageMoreThanUpperLimit(translatedrmc.ResidualMassPoints[i], rmc.ResidualMassPoints[endingIndexInRMC], translatedrmc))
                {
                    continue;
                }
                startingIndexInRMC = i;
                slope = ResidualMassCurve.GetSlope(translatedrmc.ResidualMassPoints[startingIndexInRMC], rmc.ResidualMassPoints[endingIndexInRMC]);
                for (int j = startingIndexInRMC + 1; j <= endingIndexInRMC; j++)
                {
                    regulatediadt.IntervalAverageDischarges[startingIndexInTable + j - 1].Value = slope + rmc.AverageDischarge;
                }
                break;
            }

            // Then chords between translatedrmc points are filled backward toward maxrmp, and the
            // start is reset to maxrmp.IntervalID after each chord.
            endingIndexInRMC = startingIndexInRMC;
            startingIndexInRMC = maxrmp.IntervalID;

            while (startingIndexInRMC < endingIndexInRMC)
            {
                //接下来的两个判断是重要的，是往前滤波的操作。
                if (IsStorageMoreThanUpperLimit(translatedrmc.ResidualMassPoints[startingIndexInRMC], translatedrmc.ResidualMassPoints[endingIndexInRMC], translatedrmc) || IsStorageLessThanLowerLimit(translatedrmc.ResidualMassPoints[startingIndexInRMC], translatedrmc.ResidualMassPoints[endingIndexInRMC], rmc))
                {
                    startingIndexInRMC++;
                    continue;
                }
                //求得斜率。
                slope = ResidualMassCurve.GetSlope(translatedrmc.ResidualMassPoints[startingIndexInRMC], translatedrmc.ResidualMassPoints[endingIndexInRMC]);
                for (int i = startingIndexInRMC + 1; i <= endingIndexInRMC; i++)
                {
                    regulatediadt.IntervalAverageDischarges[startingIndexInTable + i - 1].Value =
                        slope + rmc.AverageDischarge;
                }
                endingIndexInRMC = startingIndexInRMC;
                startingIndexInRMC = maxrmp.IntervalID;
            }
        }
    }
}
