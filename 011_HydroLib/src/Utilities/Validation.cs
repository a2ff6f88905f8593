using System.Windows.Forms;
using System.Text.RegularExpressions;

namespace HydroLib.Utilities
{
    public class Validation
    {
        /// <summary>
        /// ≈–∂œœÚTextBox øÚ÷–ÀÆÕ≤±‰¡ø  ‰»Î◊÷∑˚ «∑ÒŒ™ ˝◊÷ Û–Œ
        /// </summary>
        /// <param name="str">TextBox ◊÷∑˚¥Æ</param>
        /// <returns>true or false</returns>
        public static bool IsPositiveInteger(string str)
        {
            // Accepts an optional leading plus sign and no leading zero: "+12" and "7" pass, "0",
            // "012" and "-3" fail. There is no length limit, so a matching string may still
            // overflow int.
            Regex r = new Regex("^\\+?[1-9][0-9]*$");
            return r.IsMatch(str);
        }
        /// <summary>
        /// ≈–∂œœÚTextBox øÚ÷–ÀÆÕ≤±‰¡ø  ‰»Î◊÷∑˚¥Æ «∑ÒŒ™ ˝◊÷◊÷∑˚¥Æ
        /// </summary>
        /// <param name="str">TextBox ◊÷∑˚¥Æ</param>
        /// <returns>true or false</returns>
        public static bool IsNumeral(string str)
        {
            // Requires digits on both sides of a point: "-1.5" passes, ".5", "1." and "+2" fail. A
            // null argument is not handled here.
            Regex r = new Regex("^(-?\\d+)(\\.\\d+)?$");
            return r.IsMatch(str);
        }
    }
}
