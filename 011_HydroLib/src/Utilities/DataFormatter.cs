using System.Text;

namespace HydroLib.Utilities
{
    /// <summary>
    /// 提供对数据进行修约的静态方法。
    /// 修约时按照“四舍五入”规则进行。
    /// </summary>
    public class DataFormatter
    {
        /// <summary>
        /// 对前面的数字进行“四舍五入”的规则修约。
        /// </summary>
        /// <param name="value">原始数字。</param>
        /// <param name="digits">保留的有效数字位数。</param>
        /// <returns>修约后的数。</returns>
        public static double Round(double value, int digits)
        {
            double valueReturn = 0;
            // Zero, signs and values below 1 are taken out, so the scaled text below always starts
            // with at least digits+2 figures.
            if (value == 0)
                return 0;
            if (value < 0)
                return -Round(-value, digits);
            if (value < 1)
                return Round(value * 10, digits) / 10;
            // Scaling by 1e8 decides which digits of the string are kept; digits counts significant
            // figures, not decimal places.
            int f = 100000000;
            //**********  先对数据乘以f  *******************
            value = value * f;
            string strNumber = value.ToString();
            string num1 = strNumber.Substring(0, digits + 1);
            string num2 = strNumber.Substring(digits + 1, strNumber.Length - (digits + 1));
            char[] c1 = num2.ToCharArray();
            int i;
            for (i = 0; i < c1.Length; i++)
            {
                if (c1[i] != '.')
                {
                    c1[i] = '0';
                }
            }
            StringBuilder temp = new StringBuilder();
            temp.Append(c1);
            num2 = temp.ToString();
            int number1 = int.Parse(num1.Substring(0, digits));
            int number2 = int.Parse(num1.Substring(digits, 1));
            if (number2 >= 5)
            {
                number1++;
            }
            // The kept prefix, with rounding applied, plus a zero and the zeroed tail keep the
            // magnitude, then the 1e8 scale is divided back out.
            strNumber = number1.ToString() + "0" + num2;
            valueReturn = double.Parse(strNumber);
            return valueReturn / f;
        }
    }
}
