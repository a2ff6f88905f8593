/*
 * Routes an inflow hydrograph through a channel reach with the Muskingum equation, producing an
 * outflow hydrograph on the same time steps.
 */
using System;

namespace HydroLib
{
    /// <summary>
    /// 马斯京根（Muskingun）法计算类。
    /// </summary>
    public class MuskingunMethod
    {
        /// <summary>
        /// 根据马斯京根方法计算槽蓄演算结果。
        /// </summary>
        /// <param name="inflow">槽蓄演算入流。</param>
        /// <param name="muskingunParameters">马斯京根方法参数。</param>
        /// <returns>返回槽蓄演算结果。</returns>
        public static Flood Calculate(Flood inflow, MuskingunParameters muskingunParameters)
        {
            // At least two points are needed, because each output uses both the previous inflow
            // and the previous outflow.
            if (inflow.DischargeHydrograph.Count < 2)
            {
                throw new InvalidOperationException("入流数据有误！");
            }

            Flood routingResult = new Flood();

            // The first outflow is set equal to the first inflow, which gives the recursion its
            // starting value.
            routingResult.DischargeHydrograph.Add(new DischargePoint(inflow.DischargeHydrograph[0].Time, inflow.DischargeHydrograph[0].Discharge));

            for (int i = 1; i < inflow.DischargeHydrograph.Count; i++)
            {
                // Example: C0 = 0.2, C1 = 0.3, C2 = 0.5, inflows 100 then 200 and previous outflow
                // 100 give 40 + 30 + 50 = 120.
                double discharge = muskingunParameters.C0 * inflow.DischargeHydrograph[i].Discharge
                    + muskingunParameters.C1 * inflow.DischargeHydrograph[i - 1].Discharge
                    + muskingunParameters.C2 * routingResult.DischargeHydrograph[i - 1].Discharge;
                routingResult.DischargeHydrograph.Add(new DischargePoint(inflow.DischargeHydrograph[i].Time, discharge));
            }

            return routingResult;
        }
    }
}
