/*
 * Holds a storage–outflow table, storage in column 0 and discharge in column 1, the same layout
 * FloodRouting.GetqEnd reads as vq. It looks the table up in both directions by linear
 * interpolation. The second constructor builds the table by stepping water level in 0.01
 * increments over the range covered by both the storage curve and the discharge-capacity curve,
 * reading storage and outflow at each level.
 */
using HydroLib.Utilities;

namespace HydroLib
{
    /// <summary>
    /// 蓄量-下泄能力曲线类。由“典型水库的库容曲线”和“典型水库的下泄能力曲线”得到。
    /// </summary>
    public class StorageDischargeCapacityCurve
    {
        private double[,] vq;
        private StorageUnit storageUnit;

        /// <summary>
        /// StorageDischargeCapacityCurve构造函数。
        /// </summary>
        /// <param name="vq">vq[i, 0]为第i个系列的蓄量数据。vq[i, 1]为第i个系列的流量数据。</param>
        /// <param name="storageUnit">蓄量的度量单位。</param>
        public StorageDischargeCapacityCurve(double[,] vq, StorageUnit storageUnit)
        {
            this.vq = vq;
            this.storageUnit = storageUnit;
        }

        /// <summary>
        /// StorageDischargeCapacityCurve构造函数。
        /// </summary>
        /// <param name="storageCurve">库容曲线。</param>
        /// <param name="dischargeCapacityCurve">下泄曲线。</param>
        public StorageDischargeCapacityCurve(
            StorageCurve storageCurve, DischargeCapacityCurve dischargeCapacityCurve)
        {
            // The start is the higher of the two curves' first levels and the end is the lower of
            // their last levels, so every sampled level lies inside both tables. For example,
            // ranges 100–120 and 101–125 give 101–120.
            double beginingZ = storageCurve.ZV[0, 0] > dischargeCapacityCurve.ZQ[0, 0] ?
                storageCurve.ZV[0, 0] : dischargeCapacityCurve.ZQ[0, 0];
            int np = storageCurve.ZV.GetUpperBound(0);
            int nq = dischargeCapacityCurve.ZQ.GetUpperBound(0);
            double endingZ = storageCurve.ZV[np, 0] > dischargeCapacityCurve.ZQ[nq, 0] ?
                dischargeCapacityCurve.ZQ[nq, 0] : storageCurve.ZV[np, 0];
            double incremental = 0.01;//对z累积每隔0.01取一个数据点。
            // The count is the number of 0.01 steps in the range, rounded, plus one, so both ends
            // are rows.
            int n = (int)System.Math.Round((endingZ - beginingZ) / incremental) + 1;

            // For the range 101–120 this makes 1901 rows, from 101.00 to 120.00.
            this.vq = new double[n, 2];
            for (int i = 0; i < n; i++)
            {
                this.vq[i, 0] = storageCurve.GetStorage(beginingZ + incremental * i);
                this.vq[i, 1] = dischargeCapacityCurve.GetDischarge(beginingZ + incremental * i);
            }
            // The storage unit is taken from the storage curve, because column 0 holds that
            // curve's values.
            this.storageUnit = storageCurve.MyStorageUnit;
        }

        /// <summary>
        /// vq[i, 0]为第i个系列的蓄量数据。vq[i, 1]为第i个系列的流量数据。
        /// </summary>
        public double[,] VQ
        {
            get { return vq; }
            set { vq = value; }
        }

        /// <summary>
        /// 蓄量的度量单位。
        /// </summary>
        public StorageUnit MyStorageUnit
        {
            get { return storageUnit; }
        }

        /// <summary>
        /// 根据蓄水量，计算排泄能力。
        /// </summary>
        /// <param name="v">蓄水量。</param>
        /// <returns>排泄能力。</returns>
        public double GetDischarge(double v)
        {
            return Interpolation.DichotomyLinearInterpolate(vq, v);
        }

        /// <summary>
        /// 根据下泄能力，计算蓄水量。
        /// </summary>
        /// <param name="q">下泄能力。</param>
        /// <returns>蓄水量。</returns>
        public double GetStorage(double q)
        {
            // The column-swapped copy makes discharge the lookup key and is rebuilt on every call.
            double[,] qv = new double[vq.GetUpperBound(0) + 1, 2];
            for (int i = 0; i <= vq.GetUpperBound(0); i++)
            {
                qv[i, 0] = vq[i, 1];
                qv[i, 1] = vq[i, 0];
            }
            return Interpolation.DichotomyLinearInterpolate(qv, q);
        }
    }
}
