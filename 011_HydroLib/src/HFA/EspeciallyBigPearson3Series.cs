/*
 * Extends Pearson3Series only with an integer sample count N, held in the field n. The third
 * constructor sets it and the other two leave it at 0. The N property can read or replace it at
 * any time.
 */
using System.Collections.Generic;

namespace HydroLib.HFA
{
    /// <summary>
    /// 特枯偏丰皮尔逊III型分布（特小样本理论的改进）
    /// </summary>
    public class EspeciallyBigPearson3Series : Pearson3Series
    {
        /// <summary>
        /// 特丰和特枯皮尔逊III型计算的时候，样本点的个数n
        /// </summary>
        private int n = 0;

        #region 构造函数
        public EspeciallyBigPearson3Series()
            : base()
        { }

        public EspeciallyBigPearson3Series(string name, List<Individual> individuals)
            : base(name, individuals)
        {
        }

        public EspeciallyBigPearson3Series(string name, List<Individual> individuals, int N)
            : base(name, individuals)
        {
            n = N;
        }
        #endregion
        
        /// <summary>
        /// 特丰和特枯皮尔逊III型计算的时候，样本点的个数n
        /// </summary>
        public int N
        {
            get { return n; }
            set { n = value; }
        }
    }
}
