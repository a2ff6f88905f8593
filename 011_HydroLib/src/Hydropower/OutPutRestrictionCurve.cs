/*
 * Holds a turbine output-limit curve as a two-dimensional point table and interpolates it linearly
 * on net head. GetRestrictedOutPut returns that limit, and IsRestricted compares a given output
 * against the same lookup.
 */
namespace HydroLib.Hydropower
{
    public class OutPutRestrictionCurve
    {
        public OutPutRestrictionCurve(double[,] restrictionPoints)
        {
            // The only constructor replaces the default 3-by-2 array with the caller's array, kept
            // by reference.
            this.restrictionPoints = restrictionPoints;
        }

        private string name = "水轮机出力限制线";

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        private double[,] restrictionPoints = new double[3, 2];//出力限制线上的点,创立3个点的出力限制线

        /// <summary>
        /// 获取出力限制线的点
        /// </summary>
        public double[,] RestrictionPoints
        {
            get { return restrictionPoints; }
            set { restrictionPoints = value; }
        }



        /// <summary>
        /// 获取某一个水头下的限制出力
        /// </summary>
        public double GetRestrictedOutPut(double netHead)
        {
            //查表
            double restrictedOutPut = Utilities.Interpolation.LinearInterpolate(restrictionPoints, netHead);
            //返回
            return restrictedOutPut;
        }

        /// <summary>
        /// 出力是否受限制
        /// </summary>
        public bool IsRestricted(double outPut, double netHead)
        {
            double restrictedOutPut = Utilities.Interpolation.LinearInterpolate(restrictionPoints, netHead);

            // Only an output strictly above the limit counts: with a limit of 50, output 55 gives
            // true and output 50 gives false.
            if (restrictedOutPut < outPut)
                return true;

            return false;
        }
    }
}
