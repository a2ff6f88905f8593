/*
 * Adjusts the end state of one routing step so it obeys three constraints in turn. Outflow may not
 * exceed the limit returned by FloodRouting.GetqEnd, outflow may not exceed maxInflow, and water
 * level may not fall below the starting level. A later check can override an earlier one's result,
 * and each correction recomputes storage and then level through the storage curve.
 */
using System;
using HydroLib.Utilities;

namespace HydroLib
{
    public class FloodRegulation
    {
        #region 字段

        /// <summary>
        /// Lowest allowed level; an end state below it is reset to pass the inflow straight
        /// through.
        /// </summary>
        protected double beginningWaterLevel;
        protected double maxInflow;
        protected DischargeCapacityCurve DCC;
        protected StorageCurve SC;
        protected StorageDischargeCapacityCurve SDCC;
        protected StorageUnit storageUnit;
        protected FloodRouting floodRouting = new FloodRouting();
        #endregion

        #region 构造函数和其他方法

        protected FloodRegulation(double beginningWaterLevel, double maxInflow, DischargeCapacityCurve DCC,StorageCurve SC,
            StorageDischargeCapacityCurve SDCC,StorageUnit storageUnit)
        {
            this.beginningWaterLevel = beginningWaterLevel;
            this.maxInflow = maxInflow;
            this.DCC = DCC;
            this.SC = SC;
            this.SDCC = SDCC;
            this.storageUnit = storageUnit;
        }

        /// <summary>
        /// 验证新生成的调洪演算途径中的计算出来的结果是否满足基本的约束
        /// 并相应的进行修正计算
        /// </summary>
        protected void ModifyRoutingStateUsingEssentialConstraint(RoutingState beginningRoutingState,
            RoutingState endingRoutingState)
        {
            double endingStorage = 0.0;
            // The integer value of storageUnit divides flow times seconds to give storage in the
            // curve's unit.
            double qTemp = (int)storageUnit;

            TimeSpan timeDifference = endingRoutingState.Time.Subtract(beginningRoutingState.Time);
            // GetqEnd fills endingStorage through ref; it is used only if this discharge limit is
            // applied.
            double limitedEndingDischarge = this.floodRouting.GetqEnd(SDCC.VQ,
                timeDifference.TotalSeconds, storageUnit, beginningRoutingState.Outflow,
                beginningRoutingState.Storage, ref endingStorage,
                beginningRoutingState.Inflow, endingRoutingState.Inflow);

            if (endingRoutingState.Outflow > limitedEndingDischarge)
            {
                endingRoutingState.Outflow = limitedEndingDischarge;
                endingRoutingState.Storage = endingStorage;
                endingRoutingState.WaterLevel = this.SC.GetWaterLevel(endingStorage);
            }

            if (endingRoutingState.Outflow > this.maxInflow)
            {
                endingRoutingState.Outflow = maxInflow;
                // Water balance over the step: the change in storage is mean inflow minus mean
                // outflow, times the step length. Example: inflows 100 and 200, outflows 50 and
                // 150, 3600 s and a divisor of 10000 add 18 to the starting storage.
                endingRoutingState.Storage = 0.5 * (beginningRoutingState.Inflow + endingRoutingState.Inflow
                    - beginningRoutingState.Outflow - endingRoutingState.Outflow)
                    * (timeDifference.TotalSeconds) / qTemp + beginningRoutingState.Storage;
                endingRoutingState.WaterLevel = this.SC.GetWaterLevel(endingRoutingState.Storage);
            }

            if (endingRoutingState.WaterLevel < beginningWaterLevel)
            {
                // Outflow is set equal to inflow, and storage then follows from the same balance.
                endingRoutingState.Outflow = endingRoutingState.Inflow;
                endingRoutingState.Storage = 0.5 * (beginningRoutingState.Inflow + endingRoutingState.Inflow
                    - beginningRoutingState.Outflow - endingRoutingState.Outflow)
                    * (timeDifference.TotalSeconds) / qTemp + beginningRoutingState.Storage;
                endingRoutingState.WaterLevel = this.SC.GetWaterLevel(endingRoutingState.Storage);

            }
        }

        #endregion
    }
}
