namespace HydroLib.HFA
{
    /// <summary>
    /// 个体信息类
    /// </summary>
    public class Individual
    {
        /// <summary>
        /// 构造函数
        /// </summary>
        public Individual()
        {
            // All fields start at zero, so an unset empirical frequency reads as 0.
            this.id = 0;
            this.year = 0;
            this.individualValue = 0;
            this.empiricalFrequency = 0;
        }

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="id">个体id号</param>
        /// <param name="year">个体所属年份</param>
        /// <param name="individualValue">个体值</param>
        public Individual(int id, int year, double individualValue)
        {
            // This constructor does not assign empiricalFrequency, so it stays at its default of
            // 0.
            this.id = id;
            this.year = year;
            this.individualValue = individualValue;
        }

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="id">个体id号</param>
        /// <param name="year">个体所属年份</param>
        /// <param name="individualValue">个体值</param>
        /// <param name="empiricalFrequency">经验频率</param>
        public Individual(int id, int year, double individualValue, double empiricalFrequency)
        {
            // Use this constructor when the frequency is already known. Nothing in this class
            // computes it.
            this.id = id;
            this.year = year;
            this.individualValue = individualValue;
            this.empiricalFrequency = empiricalFrequency;
        }

        private int id;/*编号*/
        private int year;/*年份*/
        private double individualValue;/*个体值*/
        private double empiricalFrequency;/*经验频率*/

        /// <summary>
        /// ID编号
        /// </summary>
        public int ID
        {
            get { return id; }
            set { id = value; }
        }

        /// <summary>
        /// 年份
        /// </summary>
        public int Year
        {
            get { return year; }
            set { year = value; }
        }

        /// <summary>
        /// 个体值
        /// </summary>
        public double IndividualValue
        {
            get { return individualValue; }
            set { individualValue = value; }
        }

        /// <summary>
        /// 经验频率
        /// </summary>
        public double EmpiricalFrequency
        {
            get { return empiricalFrequency; }
            set { empiricalFrequency = value; }
        }
    }
}
