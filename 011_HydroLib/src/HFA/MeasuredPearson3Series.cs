using System.Collections.Generic;

namespace HydroLib.HFA
{
    /// <summary>
    /// 实测皮尔逊III型序列类。
    /// </summary>
    public class MeasuredPearson3Series : Pearson3Series
    {
        /// <summary>
        /// Kept apart from the count of the individuals list; the two constructors without l leave
        /// it at 0.
        /// </summary>
        private int l;

        /// <summary>
        /// MeasuredPearson3Series构造函数。
        /// </summary>
        public MeasuredPearson3Series() { }

        /// <summary>
        /// MeasuredPearson3Series构造函数。
        /// </summary>
        /// <param name="name">序列名称。</param>
        /// <param name="individuals">个体列表。</param>
        public MeasuredPearson3Series(string name, List<Individual> individuals) :
            base(name, individuals) { }

        /// <summary>
        /// MeasuredPearson3Series构造函数。
        /// </summary>
        /// <param name="name">序列名称。</param>
        /// <param name="individuals">个体列表。</param>
        /// <param name="l">个体数。</param>
        public MeasuredPearson3Series(string name, List<Individual> individuals, int l)
            : base(name, individuals)
        {
            // Nothing here checks that l matches the length of the list.
            this.l = l;
        }

        /// <summary>
        /// 个体数。
        /// </summary>
        public int L
        {
            get { return l; }
            set { l = value; }
        }
    }
}
