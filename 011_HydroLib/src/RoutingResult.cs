/*
 * Collects the outcome of a reservoir routing run: the design flood, the step-by-step routing
 * states, and the storage, discharge-capacity and storage-discharge curves. Two search methods
 * scan RoutingStates for the step with the highest water level or the highest inflow.
 */
using System.Collections.Generic;

namespace HydroLib
{
    /// <summary>
    /// 调蓄演算的成果。
    /// </summary>
    public class RoutingResult
    {
        private Flood flood;
        private StorageCurve storageCurve;
        private DischargeCapacityCurve dischargeCapacityCurve;
        private StorageDischargeCapacityCurve storageDischargeCapacityCurve;
        /// <summary>
        /// Initialised to an empty list, so the parameterless constructor still gives searchable
        /// results. The constructor and the setter may replace it with null, and both search
        /// methods then return null.
        /// </summary>
        private List<RoutingState> routingStates = new List<RoutingState>();

        /// <summary>
        /// RoutingResult构造函数。
        /// </summary>
        public RoutingResult() { }

        /// <summary>
        /// RoutingResult构造函数。
        /// </summary>
        /// <param name="flood">设计频率洪水。</param>
        /// <param name="routingStates">演算过程状态列表。</param>
        /// <param name="storageCurve">库容曲线。</param>
        /// <param name="dischargeCapacityCurve">下泄能力曲线。</param>
        /// <param name="storageDischargeCapacityCurve">
        ///     蓄量-下泄能力曲线。只要前面的参数有效，就可以自动得出本参数的值。
        /// </param>
        public RoutingResult(Flood flood, List<RoutingState> routingStates,
            StorageCurve storageCurve, DischargeCapacityCurve dischargeCapacityCurve,
            StorageDischargeCapacityCurve storageDischargeCapacityCurve)
        {
            // All five values are stored as given; SDCC is not derived from SC and DCC here.
            this.flood = flood;
            this.routingStates = routingStates;
            this.storageCurve = storageCurve;
            this.dischargeCapacityCurve = dischargeCapacityCurve;
            this.storageDischargeCapacityCurve = storageDischargeCapacityCurve;
        }

        /// <summary>
        /// 设计频率洪水。
        /// </summary>
        public Flood DesignFlood
        {
            get { return flood; }
            set { flood = value; }
        }

        /// <summary>
        /// 演算过程状态列表。
        /// </summary>
        public List<RoutingState> RoutingStates
        {
            get { return routingStates; }
            set { routingStates = value; }
        }

        /// <summary>
        /// 库容曲线。
        /// </summary>
        public StorageCurve SC
        {
            get { return storageCurve; }
            set { storageCurve = value; }
        }

        /// <summary>
        /// 下泄能力曲线。
        /// </summary>
        public DischargeCapacityCurve DCC
        {
            get { return dischargeCapacityCurve; }
            set { dischargeCapacityCurve = value; }
        }

        /// <summary>
        /// 蓄量-下泄能力曲线。只要前面的参数有效，就可以自动得出本参数的值。
        /// </summary>
        public StorageDischargeCapacityCurve SDCC
        {
            get { return storageDischargeCapacityCurve; }
            set { storageDischargeCapacityCurve = value; }
        }

        /// <summary>
        /// 得到最大库水位的RoutingState对象。
        /// </summary>
        /// <returns>所需要的对象。</returns>
        public RoutingState GetRoutingStateOfMaxWaterLevel()
        {
            int index = 0;
            // The running maximum starts at 0 rather than at the first state, so a state is chosen
            // only if its level is above 0. If no level is above 0, the first state is returned.
            double maxWateLevel = 0;
            if (routingStates == null)
            {
                return null;
            }
            if (routingStates.Count == 0)
            {
                return null;
            }
            for (int i = 0; i < routingStates.Count; i++)
            {
                // The strict comparison keeps the earliest state when several states share the top
                // level.
                if (routingStates[i].WaterLevel > maxWateLevel)
                {
                    maxWateLevel = routingStates[i].WaterLevel;
                    index = i;
                }
            }
            return routingStates[index];
        }

        /// <summary>
        /// 得到最大库入流的RoutingState对象。
        /// </summary>
        /// <returns>所需要的对象。</returns>
        public RoutingState GetRoutingStateOfMaxInflow()
        {
            int index = 0;
            // This is the same scan as for water level. It returns the earliest state with the
            // largest inflow above 0, or the first state if no inflow exceeds 0.
            double maxInflow = 0;
            if (routingStates == null)
            {
                return null;
            }
            if (routingStates.Count == 0)
            {
                return null;
            }
            for (int i = 0; i < routingStates.Count; i++)
            {
                if (routingStates[i].Inflow > maxInflow)
                {
                    maxInflow = routingStates[i].Inflow;
                    index = i;
                }
            }
            return routingStates[index];
        }

    }
}
