/*
 * Solves one step of reservoir flood routing by bisection on the end-of-step storage. GetqEnd
 * narrows a storage bracket taken from the first and last rows of vq. It stops where the
 * water-balance value equals the outflow interpolated from vq, or where the bracket shrinks below
 * the tolerance. It returns that balance value and passes the storage back through VEnd in the
 * caller's storage unit.
 */
namespace HydroLib
{
    /// <summary>
    /// 调洪演算类，配合“水库调洪计算器”使用。
    /// </summary>
    public class FloodRouting
    {
        /// <summary>
        /// 根据相关数据，求某一点的末时刻流量值以及末时刻的水库蓄水量。
        /// </summary>
        /// <param name="vq">水库蓄量-下泄能力曲线的数据，vq[i, 0]为第i个系列的蓄量，vq[i, 1]为第i个系列的下泄流量。</param>
        /// <param name="timeInterval">调洪时段长，s。</param>
        /// <param name="storageUnit">计算蓄水量时使用的单位，与输入的单位相同。</param>
        /// <param name="qBegin">当前点的初时刻入流流量值，m3/s。</param>
        /// <param name="VBegin">当前点的初时刻蓄水量值，storageUnit。</param>
        /// <param name="VEnd">当前点的末时刻蓄水量值，storageUnit。</param>
        /// <param name="QBegin">当前点的初时刻下泄流量值，m3/s。</param>
        /// <param name="QEnd">当前点的末时刻下泄流量值，m3/s。</param>
        /// <returns>返回当前点的末时刻流量值。</returns>
        public virtual double GetqEnd(double[,] vq, double timeInterval, 
            StorageUnit storageUnit, double qBegin, double VBegin,
            ref double VEnd, double QBegin, double QEnd)
        {
            double qEnd = 0;
            // The enum value is the number of cubic metres in one unit; for example, MillionStere
            // gives 1000000. Storages are therefore worked in m3, and the tolerance of 0.0001 unit
            // equals 100 m3.
            double storageUnitValue = (int)storageUnit;
            double searchEndConditionValue = 0.0001 * storageUnitValue;
            double funcResultLeft;
            double funcResultRight = 0;
            double VEndRight = 0;
            // The first and last storage rows of vq form the initial bracket, so only storages
            // inside that span can be found.
            double VEndLeftTemp = storageUnitValue * vq[0, 0];
            double VEndRightTemp = storageUnitValue * vq[vq.GetUpperBound(0), 0];

            try
            {
                while ((VEndRightTemp - VEndLeftTemp) > searchEndConditionValue)
                {
                    VEndRight = VEndLeftTemp + (VEndRightTemp - VEndLeftTemp) / 2;

                    // The balance term falls as the trial storage rises. While it is still above
                    // the curve's outflow the lower bound moves up; otherwise the upper bound
                    // moves down.
                    funcResultLeft = QBegin + QEnd - qBegin
                        + 2 * VBegin * storageUnitValue / timeInterval
                        - 2 * VEndRight / timeInterval;

                    funcResultRight = Utilities.Interpolation.
                        DichotomyLinearInterpolate(vq, VEndRight
                        / storageUnitValue);

                    if (funcResultLeft == funcResultRight)
                    {
                        break;
                    }
                    else if (funcResultLeft > funcResultRight)
                    {
                        VEndLeftTemp = VEndRight;
                    }
                    else
                    {
                        VEndRightTemp = VEndRight;
                    }
                }
            }
            catch
            {
                throw;
            }

            // The result uses the midpoint of the final bracket, not the last trial value. It is
            // converted back to the input unit only after qEnd has been computed in m3.
            VEnd = (VEndLeftTemp + VEndRightTemp) / 2;
            qEnd = QBegin + QEnd - qBegin
                        + 2 * VBegin * storageUnitValue / timeInterval
                        - 2 * VEnd / timeInterval;
            VEnd = VEnd / storageUnitValue;
            return qEnd;
        }
    }
}
