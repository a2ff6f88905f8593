/*
 * Holds the inputs of same-frequency flood magnification and writes them out as a tab-separated
 * table. ToString emits a title line, a header and thirteen rows, the last turning Coefficient
 * into a unit name through UnitText. The ratios K1 to K3 and TypicalFloodFile are not written.
 */
using System;
using System.Text;

namespace FloodMagnification
{
    /// <summary>
    /// 同频率放大的参数：控制时段个数、典型与设计的洪峰和各时段洪量、时段长度（小时）、放大倍比、
    /// 洪量单位（Coefficient，立方米）和典型洪水过程文件。
    /// </summary>
    public class MagnificationParameters
    {
        public int Intervals { get; set; }
        public double TypicalQm { get; set; }
        public double DesignQm { get; set; }
        public double TypicalW1 { get; set; }
        public double DesignW1 { get; set; }
        public double W1Interval { get; set; }
        public double TypicalW2 { get; set; }
        public double DesignW2 { get; set; }
        public double W2Interval { get; set; }
        public double TypicalW3 { get; set; }
        public double DesignW3 { get; set; }
        public double W3Interval { get; set; }
        public double K1 { get; set; }
        public double K2 { get; set; }
        public double K3 { get; set; }
        public double Coefficient { get; set; }
        public string TypicalFloodFile { get; set; }

        /// <summary>
        /// 洪量单位的名称，与参数窗口中单位下拉框的各项一致。
        /// </summary>
        private string UnitText()
        {
            // Convert.ToInt64 rounds Coefficient to a whole number first, so 9999.6 still maps to
            // 万方. Any value other than the four listed gives an empty unit.
            switch (Convert.ToInt64(Coefficient))
            {
                case 10000: return "万方";
                case 1000000: return "百万方";
                case 100000000: return "亿方";
                case 1000000000: return "十亿方";
                default: return string.Empty;
            }
        }

        /// <summary>
        /// 以制表符分隔的参数表（表名、表头和13行），即“从数据文件读入参数”读回的格式。
        /// </summary>
        public override string ToString()
        {
            // Each row pairs a label with a boxed value. Numbers become text through string
            // concatenation, so doubles follow the current culture's format.
            object[,] rows = {
                { "控制时段个数", Intervals }, { "典型洪峰", TypicalQm }, { "设计洪峰", DesignQm },
                { "典型W1", TypicalW1 }, { "设计W1", DesignW1 }, { "W1时段(h)", W1Interval },
                { "典型W2", TypicalW2 }, { "设计W2", DesignW2 }, { "W2时段(h)", W2Interval },
                { "典型W3", TypicalW3 }, { "设计W3", DesignW3 }, { "W3时段(h)", W3Interval },
                { "洪量单位", UnitText() } };
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("洪水放大参数");
            sb.AppendLine("参数\t数值");
            // GetLength(0) is the row count, 13. For example, Intervals = 3 writes the line
            // "控制时段个数\t3".
            for (int i = 0; i < rows.GetLength(0); i++)
            {
                sb.AppendLine(rows[i, 0] + "\t" + rows[i, 1]);
            }
            return sb.ToString();
        }
    }
}
