/*
 * Finds the water level at an upstream river cross-section by trial. StartASPCalculation scales
 * the downstream discharge to the upstream section, then raises a candidate level step by step
 * from the downstream level. GetHydraulicElement turns each candidate into hydraulic elements, and
 * GetFk scores it as the residual of an energy balance between the two sections. Every trial is
 * logged, and IsConvergent ends the search by comparing each residual with the one before. The
 * caller reads the level from the logged trials.
 */
using System;

namespace HydroLib
{
    public class ASPAlgorithm
    {
        /// <summary>
        /// 计算指定断面的水位试算过程
        /// </summary>
        /// <param name="downstreamHE">下游断面的水力要素</param>
        /// <param name="upstreamRCS">上游河道断面</param>
        /// <param name="rSPParameters">参数类</param>
        /// <param name="downstreamRCSWatershedArea">断面上下游的流域面积</param>
        /// <param name="upstreamRCSWatershedArea">断面上下游的流域面积</param>
        /// <returns>指定断面的水位试算过程，调用程序可以从中找出该断面水位</returns>
        public RSPRCSTrailCalculationProcess StartASPCalculation(HydraulicElement downstreamHE, RiverCrossSection upstreamRCS, RSPParameters rSPParameters, double downstreamRCSWatershedArea, double upstreamRCSWatershedArea)
        {
            RSPRCSTrailCalculationProcess aSPcsTCP = new RSPRCSTrailCalculationProcess();
            aSPcsTCP.Name = upstreamRCS.Name;
            try
            {
                //确定下游断面的谢才系数
                downstreamHE.C = 1d / rSPParameters.N * Math.Pow(downstreamHE.R, 0.166667);
                //指定断面的流量
                double upstreamRCSDischarge = GetUpstreamRCSDischarge(downstreamRCSWatershedArea, upstreamRCSWatershedArea, downstreamHE.Q);
                
                // Starting at 0 means the first trial can never pass IsConvergent, so the loop
                // always reaches a second trial.
                double precedingFk = 0;
                double currentFk = 0;
                
                //水位试算，迭代求解。注意这里试验的水位都是上游断面的水位
                for (int i = 0; i <= 10000; i++)
                {
                    if (i == 10000) throw new Exception(string.Format("{0}断面水位试算失败！", upstreamRCS.Name));

                    // Levels only climb from the downstream level: with Z = 100 and Step = 0.01,
                    // trial 3 is 100.03. An upstream level below the downstream one is never
                    // tried.
                    double upstreamRCSWaterLevel = downstreamHE.Z + i * rSPParameters.Step;
                    HydraulicElement upstreamHE = GetHydraulicElement(upstreamRCS, upstreamRCSWaterLevel, upstreamRCSDischarge);
                    upstreamHE.C = 1d / rSPParameters.N * Math.Pow(upstreamHE.R, 0.166667);

                    currentFk = GetFk(downstreamHE, upstreamHE, rSPParameters);

                    // The trial is recorded before the convergence test, so the last entry is the
                    // level that ended the search.
                    aSPcsTCP.Add(new RSPRCSTrailCaculationState(upstreamHE, currentFk, rSPParameters));

                    if (IsConvergent(precedingFk, currentFk))
                    {
                        break;
                    }

                    precedingFk = currentFk;
                }
            }
            catch
            {
                throw;
            }

            return aSPcsTCP;

        }

        /// <summary>
        /// 计算Fk方法
        /// </summary>
        /// <param name="downstreamHE">下游的水力因子</param>
        /// <param name="upstreamHE">上游的水力因子</param>
        /// <param name="rSPParameters">相关参数</param>
        /// <returns>Fk值</returns>
        public double GetFk(HydraulicElement downstreamHE, HydraulicElement upstreamHE, RSPParameters rSPParameters)
        {
            double Fk = 0;

            double ZL = downstreamHE.Z;//水位
            double AL = downstreamHE.A;//面积
            double BL = downstreamHE.B;//水面宽
            double LL = downstreamHE.L;//湿周
            double RL = downstreamHE.R;//水力半径
            double QL = downstreamHE.Q;//流量
            double CL = downstreamHE.C;//谢才系数

            double ZU = upstreamHE.Z;//水位
            double AU = upstreamHE.A;//面积
            double BU = upstreamHE.B;//水面宽
            double LU = upstreamHE.L;//湿周
            double RU = upstreamHE.R;//水力半径
            double QU = upstreamHE.Q;//流量
            double CU = upstreamHE.C;//谢才系数


            if (rSPParameters.HavingHeadLoss)
            {
                // Overwrites Zeta on the caller's parameter object, so the value stays there after
                // this call.
                rSPParameters.Zeta = GetPartWaterHeadLoss(upstreamHE.B, downstreamHE.B, rSPParameters.S);
            }

            double n = rSPParameters.N;//糙率N
            double S = rSPParameters.S;//断面间距S
            double alpha = rSPParameters.Alpha;//α
            double zeta = rSPParameters.Zeta;//ζ

            // Energy-balance residual with g = 9.8. It adds the level difference to (α+ζ) times
            // the change in velocity head Q²/(2gA²), then subtracts S times the mean of the two
            // friction slopes Q²/(A²C²R).
            Fk = ZU - ZL + (alpha + zeta) * (QU * QU / (AU * AU * 2 * 9.8) - QL * QL / (AL * AL * 2 * 9.8)) - 0.5 * S * (QU * QU / (AU * AU * CU * CU * RU) + QL * QL / (AL * AL * CL * CL * RL));

            return Fk;
        }

        /// <summary>
        /// 特小流域面积法计算上游断面流量
        /// </summary>
        /// <param name="downstreamRCSWatershedArea">下游断面以上的流域面积</param>
        /// <param name="upstreamRCSWatershedArea">上游断面以上的流域面积</param>
        /// <param name="downstreamRCSDischarge">下游断面处的流量</param>
        /// <returns>上游断面的流量</returns>
        protected virtual double GetUpstreamRCSDischarge(double downstreamRCSWatershedArea, double upstreamRCSWatershedArea, double downstreamRCSDischarge)
        {
            // Scales discharge by the area ratio to the power 0.667. Q = 300 with areas of 50
            // upstream and 100 downstream gives 300 × 0.5^0.667 ≈ 189. A zero downstream area
            // gives an infinite or NaN result.
            return downstreamRCSDischarge * Math.Pow((upstreamRCSWatershedArea / downstreamRCSWatershedArea), 0.667);
        }

        /// <summary>
        /// 组装一个水力要素类
        /// </summary>
        /// <param name="RCS">所对应的断面</param>
        /// <param name="waterLevel">水位</param>
        /// <param name="discharge">流量</param>
        /// <returns>水力要素类</returns>
        public HydraulicElement GetHydraulicElement(RiverCrossSection RCS, double waterLevel, double discharge)
        {
            HydraulicElement aHydraulicElement = new HydraulicElement();

            //为aHydraulicElement的各个属性赋值
            aHydraulicElement.Z = waterLevel;
            aHydraulicElement.A = RCS.GetArea(waterLevel);
            aHydraulicElement.B = RCS.GetWidth(waterLevel);
            aHydraulicElement.L = RCS.GetWaterPerimeter(waterLevel);
            // C is left unset here, and StartASPCalculation assigns it right after.
            aHydraulicElement.R = RCS.GetR(aHydraulicElement.A, aHydraulicElement.L);
            aHydraulicElement.Q = discharge;

            return aHydraulicElement;
        }

        public virtual double GetPartWaterHeadLoss(double B1, double B2, double S)
        {
            double result = 0;//局部水头损失系数

            // Uses the widening per side over the reach, 0.5(B2 − B1)/S, where B1 is the upstream
            // width in StartASPCalculation. B1 = 100, B2 = 150 and S = 100 give 0.25, so −0.30. A
            // narrowing, or a ratio below 0.176, keeps 0.
            if (0.5 * (B2 - B1) / S >= 0.176 && 0.5 * (B2 - B1) / S < 0.364)
            {
                result = -0.30;
            }
            else if (0.5 * (B2 - B1) / S >= 0.364)
            {
                result = -0.50;
            }

            return result;
        }

        /// <summary>
        /// 水位计算是否收敛
        /// </summary>
        /// <param name="precedingFk">前一次水位计算结果的校核值</param>
        /// <param name="currentFk">当前水位计算结果的校核值</param>
        /// <returns>收敛标志</returns>
        public bool IsConvergent(double precedingFk, double currentFk)
        {
            bool result = false;
            // Stops when the residual crosses from negative to positive, e.g. −0.2 then 0.1.
            if (precedingFk < 0 && currentFk > 0) { result = true; }

            // Also stops once positive residuals grow, e.g. 0.3 then 0.5. A residual of exactly 0
            // on either side never stops the search.
            if (precedingFk > 0 && currentFk > 0 && precedingFk < currentFk) { result = true; }

            return result;
        }
    }
}
