/*
 * Bundles the text, font, brush and position needed to draw one string with System.Drawing, so
 * labels can be prepared first and drawn later from these properties.
 */
using System.Drawing;

namespace HydroLib.HFA
{
    /// <summary>
    /// 本类有关的方法可以将字符串需要用到的数据集成一体。
    /// </summary>
    public class StringForDrawing
    {
        /// <summary>
        /// Starts as an empty string, but the only constructor overwrites it with whatever is
        /// passed in, including null.
        /// </summary>
        private string stringContent = string.Empty;
        /// <summary>
        /// The font and the brush are stored as given and never disposed by this class; whoever
        /// created them stays responsible for them.
        /// </summary>
        private Font stringFont;
        private SolidBrush stringSolidBrush;
        /// <summary>
        /// x and y are the float point passed as the drawing position, the form Graphics.DrawString
        /// takes.
        /// </summary>
        private float x;
        private float y;

        /// <summary>
        /// StringForDrawing构造函数。
        /// </summary>
        /// <param name="stringContent">字符串内容。</param>
        /// <param name="stringFont">字符串字体。</param>
        /// <param name="stringSolidBrush">字符串使用的画刷。</param>
        /// <param name="x">字符串横坐标。</param>
        /// <param name="y">字符串纵坐标。</param>
        public StringForDrawing(string stringContent, Font stringFont, SolidBrush stringSolidBrush, float x, float y)
        {
            this.stringContent = stringContent;
            this.stringFont = stringFont;
            this.stringSolidBrush = stringSolidBrush;
            this.x = x;
            this.y = y;
        }

        /// <summary>
        /// 字符串内容。
        /// </summary>
        public string StringContent
        {
            get { return stringContent; }
            set { stringContent = value; }
        }

        /// <summary>
        /// 字符串字体。
        /// </summary>
        public Font StringFont
        {
            get { return stringFont; }
            set { stringFont = value; }
        }

        /// <summary>
        /// 字符串使用的画刷。
        /// </summary>
        public SolidBrush StringSolidBrush
        {
            get { return stringSolidBrush; }
            set { stringSolidBrush = value; }
        }

        /// <summary>
        /// 字符串横坐标。
        /// </summary>
        public float X
        {
            get { return x; }
            set { x = value; }
        }

        /// <summary>
        /// 字符串纵坐标。
        /// </summary>
        public float Y
        {
            get { return y; }
            set { y = value; }
        }
    }
}
