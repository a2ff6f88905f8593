/*
 * Holds the pen and the two end points needed to draw one straight line with System.Drawing, so a
 * line can be prepared first and drawn later from these properties.
 */
using System.Drawing;

namespace HydroLib.HFA
{
    /// <summary>
    /// 本类有关的方法可以将直线需要用到的数据集成一体。
    /// </summary>
    public class LineForDrawing
    {
        /// <summary>
        /// The pen is kept as given and never disposed by this class, so whoever created it stays
        /// responsible for it.
        /// </summary>
        private Pen penForLine;
        /// <summary>
        /// The coordinates are single-precision floats, matching the Graphics.DrawLine overload
        /// that takes four float values.
        /// </summary>
        private float x1;
        private float y1;
        private float x2;
        private float y2;

        /// <summary>
        /// LineForDrawing构造函数。
        /// </summary>
        /// <param name="penForLine">绘制直线使用的笔的类型。</param>
        /// <param name="x1">横坐标第一个端点值。</param>
        /// <param name="y1">纵坐标第一个端点值。</param>
        /// <param name="x2">横坐标第二个端点值。</param>
        /// <param name="y2">纵坐标第二个端点值。</param>
        public LineForDrawing(Pen penForLine, float x1, float y1, float x2, float y2)
        {
            this.penForLine = penForLine;
            this.x1 = x1;
            this.y1 = y1;
            this.x2 = x2;
            this.y2 = y2;
        }

        /// <summary>
        /// 绘制直线使用的笔的类型。
        /// </summary>
        public Pen PenForLine
        {
            get { return penForLine; }
            set { penForLine = value; }
        }

        /// <summary>
        /// 横坐标第一个端点值。
        /// </summary>
        public float X1
        {
            get { return x1; }
            set { x1 = value; }
        }

        /// <summary>
        /// 纵坐标第一个端点值。
        /// </summary>
        public float Y1
        {
            get { return y1; }
            set { y1 = value; }
        }

        /// <summary>
        /// 横坐标第二个端点值。
        /// </summary>
        public float X2
        {
            get { return x2; }
            set { x2 = value; }
        }

        /// <summary>
        /// 纵坐标第二个端点值。
        /// </summary>
        public float Y2
        {
            get { return y2; }
            set { y2 = value; }
        }
    }
}
