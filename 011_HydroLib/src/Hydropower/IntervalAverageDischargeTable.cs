/*
 * Holds a named list of interval average discharges and gives the sum or average over an inclusive
 * index range. DailyRunoffRegulation calls GetAverage on this table to test candidate regulation
 * spans.
 */
using System;
using System.Collections.Generic;

namespace HydroLib.Hydropower
{
    /// <summary>
    /// 泄洪问题时段平均流量表。
    /// 泄洪问题时段平均流量过程线仍使用洪水过程线数据类型“Flood”。
    /// </summary>
    public class IntervalAverageDischargeTable
    {
        private string name = string.Empty;
        private List<IntervalAverageDischarge> intervalAverageDischarges;

        /// <summary>
        /// IntervalAverageDischargeTable构造函数。
        /// </summary>
        public IntervalAverageDischargeTable()
        {
            intervalAverageDischarges = new List<IntervalAverageDischarge>();
        }

        /// <summary>
        /// IntervalAverageDischargeTable构造函数。
        /// </summary>
        /// <param name="name">泄洪问题时段平均流量表名称。</param>
        /// <param name="intervalAverageDischarges">时段平均流量列表。</param>
        public IntervalAverageDischargeTable(string name, List<IntervalAverageDischarge> intervalAverageDischarges)
        {
            this.name = name;
            // The list is kept by reference, so later changes to the caller's list show up in this
            // table.
            this.intervalAverageDischarges = intervalAverageDischarges;
        }

        /// <summary>
        /// 泄洪问题时段平均流量表名称。
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// 时段平均流量列表。
        /// </summary>
        public List<IntervalAverageDischarge> IntervalAverageDischarges
        {
            get { return intervalAverageDischarges; }
            set { intervalAverageDischarges = value; }
        }

        /// <summary>
        /// 时段平均流量个数。
        /// </summary>
        public int Count
        {
            // Count throws if the list has been set to null, whereas GetSum returns 0 in that
            // case.
            get { return intervalAverageDischarges.Count; }
        }

        /// <summary>
        /// 根据起止下标计算得到入流总和。
        /// </summary>
        /// <param name="startingIndex">起始下标。</param>
        /// <param name="endingIndex">终止下标。</param>
        /// <returns>入流总和。</returns>
        public double GetSum(int startingIndex, int endingIndex)
        {
            double sum = 0;
            // A null list returns 0 before any range check runs.
            if (intervalAverageDischarges == null)
            {
                return 0;
            }
            // Both indexes must lie in 0..Count-1, and endingIndex must not be below
            // startingIndex, so an empty list always throws here.
            if (startingIndex < 0 || startingIndex > intervalAverageDischarges.Count - 1)
            {
                throw new ArgumentOutOfRangeException("startingIndex");
            }
            if (endingIndex < 0 || endingIndex > intervalAverageDischarges.Count - 1)
            {
                throw new ArgumentOutOfRangeException("endingIndex");
            }
            if (endingIndex < startingIndex)
            {
                throw new ArgumentException("参数错误！");
            }

            // The range is inclusive: indexes 2 to 4 add three values.
            for (int i = startingIndex; i <= endingIndex; i++)
            {
                sum += intervalAverageDischarges[i].Value;
            }
            return sum;
        }

        /// <summary>
        /// 根据起止下标计算得到入流平均值。
        /// </summary>
        /// <param name="startingIndex">起始下标。</param>
        /// <param name="endingIndex">终止下标。</param>
        /// <returns>入流平均值。</returns>
        public double GetAverage(int startingIndex, int endingIndex)
        {
            // Divides by the inclusive count. For example, values 10, 20, 30 at indexes 0..2 give
            // 60 / 3 = 20. A null list gives 0 divided by the count, which is 0.
            return GetSum(startingIndex, endingIndex) / (endingIndex - startingIndex + 1);
        }
    }
}
