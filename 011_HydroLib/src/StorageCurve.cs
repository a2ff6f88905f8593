/*
 * Wraps a water level–storage table and reads it in both directions by linear interpolation
 * through Interpolation.DichotomyLinearInterpolate. Storage is looked up from level directly, and
 * level is looked up from storage through a copy of the table with its columns swapped.
 */
using HydroLib.Utilities;

namespace HydroLib
{
    /// <summary>
    /// “库容曲线”，表征“水位-库容”关系，用直线内插法计算库容。
    /// </summary>
    public class StorageCurve
    {
        private double[,] zv;
        private StorageUnit storageUnit;

        /// <summary>
        /// StorageCurve构造函数。
        /// </summary>
        /// <param name="zv">zv[i, 0]为第i个系列的水位数据。zv[i, 1]为第i个系列的蓄水量数据。</param>
        /// <param name="storageUnit">蓄水量计算时的单位。</param>
        public StorageCurve(double[,] zv, StorageUnit storageUnit)
        {
            this.zv = zv;
            this.storageUnit = storageUnit;
        }

        /// <summary>
        /// zv[i, 0]为第i个系列的水位数据。zv[i, 1]为第i个系列的蓄水量数据。
        /// </summary>
        public double[,] ZV
        {
            get { return zv; }
            set { zv = value; }
        }

        /// <summary>
        /// 蓄水量的度量单位。
        /// </summary>
        public StorageUnit MyStorageUnit
        {
            get { return storageUnit; }
        }

        /// <summary>
        /// 根据水位计算蓄水量。
        /// </summary>
        /// <param name="waterLevel">水位</param>
        /// <returns>蓄水量</returns>
        public double GetStorage(double waterLevel)
        {
            // zv is passed as is, so column 0, the water level, is the lookup key.
            return Interpolation.DichotomyLinearInterpolate(zv, waterLevel);
        }

        /// <summary>
        /// 根据蓄水量，计算水位。
        /// </summary>
        /// <param name="storage">蓄水量。</param>
        /// <returns>水位。</returns>
        public double GetWaterLevel(double storage)
        {
            // Swapping the columns makes storage the key; for example, row {100, 5} becomes {5,
            // 100}. The copy is rebuilt on every call.
            double[,] vz = new double[zv.GetUpperBound(0) + 1, 2];
            for (int i = 0; i <= zv.GetUpperBound(0); i++)
            {
                vz[i, 0] = zv[i, 1];
                vz[i, 1] = zv[i, 0];
            }
            return Interpolation.DichotomyLinearInterpolate(vz, storage);
        }
    }
}
