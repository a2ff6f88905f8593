/*
 * Regulates a series of period-average discharges with a reservoir storage by the residual mass
 * curve method, leaving period selection and the discharge rule to subclasses. regulate walks the
 * table one period at a time. A subclass picks where each period ends. The base class then builds
 * that span's residual mass curve, a copy shifted down by the storage, and its maximum point.
 * Finally the subclass fills the regulated table. These steps pass data through protected fields,
 * so their order within each pass matters.
 */
using System.Collections.Generic;

namespace HydroLib.Hydropower
{
    public abstract class RunoffRegulation
    {
        /// <summary>
        /// 需要调节的径流时段平均流量表
        /// </summary>
        protected IntervalAverageDischargeTable iadt;

        /// <summary>
        /// 调节后的径流时段平均流量表
        /// </summary>
        protected IntervalAverageDischargeTable regulatediadt;

        /// <summary>
        /// 调节库容
        /// </summary>
        protected double regulatedStorage;

        /// <summary>
        /// 剩余质量曲线
        /// </summary>
        protected ResidualMassCurve rmc;

        /// <summary>
        /// 平移剩余质量曲线
        /// </summary>
        protected ResidualMassCurve translatedrmc;

        /// <summary>
        /// 剩余质量曲线中需要削峰的点
        /// </summary>
        protected ResidualMassPoint maxrmp;

        /// <summary>
        /// 每个调节周期的起始索引
        /// </summary>
        protected int startingIndexInTable;

        /// <summary>
        /// 每个调节周期的终止索引
        /// </summary>
        protected int endingIndexInTable;

        /// <summary>
        /// 剩余质量曲线的起始索引
        /// </summary>
        protected int startingIndexInRMC;

        /// <summary>
        /// 剩余质量曲线的终止索引
        /// </summary>
        protected int endingIndexInRMC;

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="iadt">调节前的径流时段平均淌量表</param>
        /// <param name="regulatedStorage">调节库容</param>
        protected RunoffRegulation(IntervalAverageDischargeTable iadt,double regulatedStorage)
        {
            // The input table is kept by reference; the base class writes only to the separate
            // output table.
            this.iadt = iadt;
            this.regulatedStorage = regulatedStorage;
        }

        /// <summary>
        /// 径流调节的主方法
        /// </summary>
        /// <returns>调节后的径流时段平均淌量表</returns>
        public IntervalAverageDischargeTable regulate()
        {
            // A null input table yields null rather than an empty table.
            if (iadt == null)
                return null;

            // The output starts with one zero-valued entry per input period, with the same IDs, so
            // any period the subclass never writes stays at 0.
            InitializeRegulatediadt();

            // Each call starts from the table's first period. FindRegulationPeriod must return an
            // index no smaller than its argument for the loop to advance.
            startingIndexInTable = 0;
            while(startingIndexInTable < iadt.IntervalAverageDischarges.Count)
            {
                endingIndexInTable = FindRegulationPeriod(startingIndexInTable);
                rmc = CreateResidualMassCurve(startingIndexInTable, endingIndexInTable);
                translatedrmc = TranslateResidualMassCurve(rmc);
                // The highest point of the shifted curve is left in maxrmp for the subclass step.
                maxrmp = translatedrmc.FindMax();
                // These are reset per period because curve point IDs restart at 0 for each period.
                startingIndexInRMC = 0;
                endingIndexInRMC = 0;
                CalculateRegulatedDischarge();
                // Periods are contiguous and non-overlapping, since the next one starts just past
                // this one's end.
                startingIndexInTable = endingIndexInTable + 1;
            }
            return regulatediadt;
        }

        /// <summary>
        /// 初始化调节后的径流时段平均淌量表
        /// </summary>
        private void InitializeRegulatediadt()
        {
            regulatediadt = new IntervalAverageDischargeTable();
            List<IntervalAverageDischarge> regulatedintervalaveragedischarges = new List<IntervalAverageDischarge>();
            for (int i = 0; i < iadt.IntervalAverageDischarges.Count; i++)
            {
                IntervalAverageDischarge iad = new IntervalAverageDischarge();
                iad.IntervalID = iadt.IntervalAverageDischarges[i].IntervalID;
                iad.Value = 0;
                regulatedintervalaveragedischarges.Add(iad);
            }
            regulatediadt.IntervalAverageDischarges = regulatedintervalaveragedischarges;
            regulatediadt.Name = "调节后的逐时段流量表";
        }

        /// <summary>
        /// 寻找下一个调节周期的抽象方法 
        /// </summary>
        /// <param name="startingIndexInTable">每个调节周期的起始索引</param>
        protected abstract int FindRegulationPeriod(int startingIndexInTable);

        /// <summary>
        /// 创建剩余质量曲线
        /// </summary>
        /// <param name="startingIndexInTable">当前调节周期的起始时段索引</param>
        /// <param name="endingIndexInTable">当前调节周期的终止时段索引</param>
        /// <returns>剩余质量曲线</returns>
        protected ResidualMassCurve CreateResidualMassCurve(int startingIndexInTable, int endingIndexInTable)
        {
            if (iadt == null)
                return null;

            ResidualMassCurve rmc = new ResidualMassCurve();
            //计算当前调节周期的平均流量，并存储
            double currentaveragedischarge = iadt.GetAverage(startingIndexInTable, endingIndexInTable);
            rmc.AverageDischarge = currentaveragedischarge;

            //添加原点，即IntervalID=0; ResidualMassValue=0;并创建第一个点rmp
            ResidualMassPoint rmp = new ResidualMassPoint();
            // The origin takes index 0 and each later point takes the next ID, so an ID always
            // equals its list position. The limit checks rely on this when they index by
            // IntervalID.
            rmp.IntervalID = 0;
            rmp.ResidualMassValue = 0;
            rmc.ResidualMassPoints.Add(rmp);

            //创建剩余质量曲线（曲线为连续的点列）上的每一个点
            double accumulateValue = 0;
            int intervalID = 1;
            for (int i = startingIndexInTable; i <= endingIndexInTable; i++)
            {
                ResidualMassPoint currentrmp = new ResidualMassPoint();
                currentrmp.IntervalID = intervalID;
                intervalID++;
                currentrmp.IntervalAverageDischarge = iadt.IntervalAverageDischarges[i];

                // Each point holds the running sum of deviations from this period's mean.
                // Discharges 10, 30, 20 with mean 20 give points 0, −10, 0, 0.
                accumulateValue += currentrmp.IntervalAverageDischarge.Value - currentaveragedischarge;
                currentrmp.ResidualMassValue = accumulateValue;

                rmc.ResidualMassPoints.Add(currentrmp);
            }
            return rmc;
        }

        /// <summary>
        /// 平移剩余质量曲线
        /// </summary>
        /// <param name="rmc">进行移动操作的 剩余质量曲线</param>
        /// <returns>平移后的剩余质量曲线</returns>
        protected ResidualMassCurve TranslateResidualMassCurve(ResidualMassCurve rmc)
        {
            // Builds new points and leaves rmc unchanged, though each point still references the
            // same discharge object. With a storage of 5, the curve 0, −10, 0, 0 becomes −5, −15,
            // −5, −5.
            ResidualMassCurve translatedrmc = new ResidualMassCurve();
            //将rmc上每一个剩余质量点，整体向下移动regulatedStorage
            foreach (ResidualMassPoint p in rmc.ResidualMassPoints)
            {
                ResidualMassPoint translatedrmp = new ResidualMassPoint();
                translatedrmp.IntervalID = p.IntervalID;
                translatedrmp.IntervalAverageDischarge = p.IntervalAverageDischarge;
                translatedrmp.ResidualMassValue = p.ResidualMassValue - regulatedStorage;
                translatedrmc.ResidualMassPoints.Add(translatedrmp);
            }
            translatedrmc.AverageDischarge = rmc.AverageDischarge;
            return translatedrmc;
        }

        /// <summary>
        /// 判断该调节周期的剩余质量曲线是否超过库容上限
        /// </summary>
        /// <param name="leftRmp">表示该调节周期的剩余质量曲线上的最左点</param>
        /// <param name="rightRmp">表示该调节周期的剩余质量曲线上的最右点</param>
        /// <param name="translatedrmc">平移后的剩余质量曲线</param>
        /// <returns>如果超过库容上限，则返回true,否则返回false</returns>
        protected bool IsStorageMoreThanUpperLimit(ResidualMassPoint leftRmp, ResidualMassPoint rightRmp, ResidualMassCurve translatedrmc)
        {
            double sloperate = ResidualMassCurve.GetSlope(leftRmp, rightRmp);
            // Walks the IDs after leftRmp through rightRmp and compares the shifted curve with the
            // straight line from leftRmp at slope sloperate. Any point strictly above that line
            // gives true.
            for (int i = leftRmp.IntervalID + 1; i <= rightRmp.IntervalID; i++)
            {
                if (translatedrmc.ResidualMassPoints[i].ResidualMassValue > leftRmp.ResidualMassValue + (i - leftRmp.IntervalID) * sloperate)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// 判断该调节周期的剩余质量曲线是否低于库容下限
        /// </summary>
        /// <param name="leftRmp">表示该调节周期的剩余质量曲线上的最左点</param>
        /// <param name="rightRmp">表示该调节周期的剩余质量曲线上的最右点</param>
        /// <param name="rmc">原始的剩余质量曲线</param>
        /// <returns>如果低于库容下限，则返回true,否则返回false</returns>
        protected bool IsStorageLessThanLowerLimit(ResidualMassPoint leftRmp, ResidualMassPoint rightRmp, ResidualMassCurve rmc)
        {
            double sloperate = ResidualMassCurve.GetSlope(leftRmp, rightRmp);
            // Mirror of the upper-limit test, applied to the unshifted curve: any point strictly
            // below the line gives true. A line passing both tests stays, at each checked ID,
            // between the shifted curve and the original one.
            for (int i = leftRmp.IntervalID + 1; i <= rightRmp.IntervalID; i++)
            {
                if (rmc.ResidualMassPoints[i].ResidualMassValue < leftRmp.ResidualMassValue + (i - leftRmp.IntervalID) * sloperate)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// 调节流量计算的抽象方法。
        /// </summary>
        protected abstract void CalculateRegulatedDischarge();
    }
}
