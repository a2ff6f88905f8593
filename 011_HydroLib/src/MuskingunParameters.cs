namespace HydroLib
{
    // 马斯京根（Muskingun）法有关参数。
    public struct MuskingunParameters
    {
        /// <summary>
        /// Coefficients are used as given; nothing here checks that they sum to 1.
        /// </summary>
        public double C0, C1, C2;
    }

    /// <summary>
    /// 库容的度量单位，取值包括“万立”、“百万立方米”和“亿立方米”。
    /// </summary>
    public enum StorageUnit
    {
        /// <summary>
        /// 万立
        /// </summary>
        TenThousandStere = 10000,
        /// <summary>
        /// 百万立方米
        /// </summary>
        MillionStere = 1000000,
        /// <summary>
        /// 亿立方米
        /// </summary>
        HundredMillionStere = 100000000,
    }
}
