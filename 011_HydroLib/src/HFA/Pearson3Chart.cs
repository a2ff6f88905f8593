/*
 * Draws a Pearson type III frequency chart into an off-screen bitmap that the docked picture box
 * displays, and can write that bitmap to a file. Every drawing method paints onto the shared
 * graphics object made for the current bitmap. All of them map data with the same formulas: a
 * frequency in percent goes through Pearson3.GetXOfHaisen and is scaled to pixels with percent1,
 * percent3 and 7.438, and a value is placed linearly between Ymax at the top and Ymin at the
 * bottom of a band set by percent4 and percent2. Callers set Ymax, Ymin, YTitle, YUnit and
 * ChartName first. They then call DrawHaisen, DrawCaptionArea and the Add methods, each painting
 * over what is there, and finish with Refresh or Save.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace HydroLib.HFA
{
    /// <summary>
    /// 皮尔逊三型曲线图控件类
    /// </summary>
    public partial class Pearson3Chart : UserControl
    {
        /// <summary>
        /// graphics is created from bitMap, and drawing through it changes only that bitmap. Clear
        /// and InitializePearson3Chart replace both together, so anything drawn earlier is dropped.
        /// </summary>
        protected Bitmap bitMap;
        protected Graphics graphics;
        /// <summary>
        /// Vertical axis range: ymax maps to the top grid line and ymin to the bottom one. The Add
        /// methods divide by ymax - ymin, so both must be set and unequal before plotting.
        /// </summary>
        protected double ymax;
        protected double ymin;
        /// <summary>
        /// Layout fractions of the control size. percent3 is the left offset and percent1 the
        /// horizontal scale for frequency positions. percent4 is the top margin and percent2 the
        /// height of the 20-row grid band. With Height 1000 the grid spans y 50 to 880, each row is
        /// 41.5 pixels, and the signature band starts at 950.
        /// </summary>
        protected double percent1 = 0.85;
        protected double percent2 = 0.83;
        protected double percent3 = 0.1;
        protected double percent4 = 0.05;
        protected string yTitle = "Y轴标题";
        protected string yUnit = "单位";
        protected string chartName = "图表名称";
        //图中X坐标注释文字（频率）
        protected string[] xAnnotate = new string[] { ".01", ".1", ".2", ".5", "1", "2", "3", "5", "10", "20", "25", "30", "40", "50", "60", "70", "75", "80", "85", "90", "95", "97", "99", "99.9", "99.99" };
        protected Pearson3Parameters pps;
        /// <summary>
        ///  皮尔逊三型曲线图控件构造函数
        /// </summary>
        /// <param name="width">图像宽度</param>
        /// <param name="height">图像高度</param>
        public Pearson3Chart(int width, int height)
        {
            // pictureBox1 is created here, so this must run before InitializePearson3Chart assigns
            // the bitmap to it.
            InitializeComponent();
            this.Width = width;
            this.Height = height;
            InitializePearson3Chart(width, height);
        }
        /// <summary>
        /// 清除图中内容
        /// </summary>
        public void Clear()
        {
            // Uses the control's current size, so a resized control gets a bitmap of the new size,
            // and the grid and labels must be drawn again afterwards.
            bitMap = new Bitmap(this.Width, this.Height);
            graphics = Graphics.FromImage(bitMap);
            if (graphics != null)
            {
                graphics.Clear(Color.White);
            }
            pictureBox1.Image = bitMap;
        }
        /// <summary>
        /// 初始化皮尔逊三型曲线主图
        /// </summary>
        /// <param name="width">图像宽度</param>
        /// <param name="height">图像高度</param>
        private void InitializePearson3Chart(int width, int height)
        {
            bitMap = new Bitmap(width, height);
            graphics = Graphics.FromImage(bitMap);
            if (graphics != null)
            {
                graphics.Clear(Color.White);
            }
            pictureBox1.Image = bitMap;
        }
        /// <summary>
        /// 绘制海森概率格网
        /// </summary>
        /// <param name="havingParametersArea">是否具有参数表格区域</param>
        /// <param name="havingSignature">是否具有签名栏区域</param>
        public void DrawHaisen(bool havingParametersArea, bool havingSignature)
        {
            // The grid fills the band above the bottom margin of height percent4*Height, which is
            // where the signature row goes.
            DrawHaisenGrid(havingParametersArea);
            if (havingSignature)
            {
                DrawSignature();
            }
        }
        /// <summary>
        /// 绘制皮尔逊三型曲线图说明文字等
        /// </summary>
        public void DrawCaptionArea(int N, int n, double average, double Cv, double ratio)
        {
            Pen pen = new Pen(Color.Black, 1);
            SolidBrush solidBrush = new SolidBrush(Color.Black);
            Font font1 = new Font("Arial", 14);
            Font font2 = new Font("Arial", 10);
            // Each line sits in the upper-right block that DrawHaisenGrid leaves open when
            // havingParametersArea is true. Vertical positions are in grid-row units of
            // percent2*Height/20 below the top margin: rows 0.5, 2, 3.3, 4.3 and 5.3, all above
            // row 6. The title offset centres names of up to 13 characters in a 0.33*Width slot;
            // with Width 1000 and a 5-character name it starts at 620 + 330*8/26 ≈ 721.5.
            graphics.DrawString(chartName, font1, solidBrush, 0.62f * this.Width + 0.33f * this.Width * (13 - chartName.Length) / 13f / 2f, Convert.ToSingle(percent4 * this.Height + 0.5 * percent2 * this.Height / 20));
            graphics.DrawString("频   率   曲   线", font1, solidBrush, 0.62f * this.Width + 0.33f * this.Width * 7f / 13f / 2f, Convert.ToSingle(percent4 * this.Height + 2 * percent2 * this.Height / 20));
            graphics.DrawString("N=" + N.ToString() + "              n=" + n.ToString(), font2, solidBrush, 0.62f * this.Width + 0.33f * this.Width * 16f / 30f / 2f, Convert.ToSingle(percent4 * this.Height + 3.3 * percent2 * this.Height / 20));
            // The format ".00" prints no leading zero, so an average of 0.5 shows as ".50"; the
            // ratio below uses ".0" the same way.
            graphics.DrawString("均值=" + average.ToString(".00"), font2, solidBrush, 0.62f * this.Width + 0.33f * this.Width * 16f / 30f / 2f, Convert.ToSingle(percent4 * this.Height + 4.3 * percent2 * this.Height / 20));
            graphics.DrawString(yUnit, font2, solidBrush, 0.815f * this.Width, Convert.ToSingle(percent4 * this.Height + 4.3 * percent2 * this.Height / 20));
            graphics.DrawString("Cv=" + Cv.ToString("0.00") + "           Cs/Cv=" + ratio.ToString(".0"), font2, solidBrush, 0.62f * this.Width + 0.33f * this.Width * 16f / 30f / 2f, Convert.ToSingle(percent4 * this.Height + 5.3 * percent2 * this.Height / 20));
        }
        /// <summary>
        /// 绘制海森概率格网
        /// </summary>
        /// <param name="havingParametersArea">是否具有参数表格区域</param>
        private void DrawHaisenGrid(bool havingParametersArea)
        {
            Pen pen = new Pen(Color.Black, 1);
            SolidBrush solidBrush = new SolidBrush(Color.Black);
            Font font = new Font("Arial", 8);
            if (graphics == null)
            {
                return;
            }
            float[] xOfHaisenGrid = new float[xAnnotate.Length];
            float[] x = new float[xAnnotate.Length];
            float[] y = new float[xAnnotate.Length];
            // xxx shifts each frequency label left by 0.7% of the width. yyy is the bottom of grid
            // row 6, where the shortened vertical lines end.
            float xxx = Convert.ToSingle(0.007 * this.Width);
            float yyy = Convert.ToSingle(percent4 * this.Height + (6) * percent2 * this.Height / 20);
            // One vertical line per entry of xAnnotate, running from the bottom of the grid band
            // up to its top. The first and last lines are 2 pixels wide and form the grid's side
            // edges.
            for (int i = 0; i < xOfHaisenGrid.Length; i++)
            {
                //计算海森概率格网X坐标
                xOfHaisenGrid[i] = Convert.ToSingle(Pearson3.GetXOfHaisen(double.Parse(xAnnotate[i])));

                //海森概率格网X坐标放大为实际坐标
                x[i] = Convert.ToSingle(xOfHaisenGrid[i] * this.Width * percent1 / 7.438 + percent3 * this.Width);

                //海森概率格网Y坐标
                y[i] = Convert.ToSingle(percent2 * this.Height + percent4 * this.Height);

                //绘制竖线意即绘制了网格格线，加注释文字
                if (i == 0 || i == xOfHaisenGrid.Length - 1)
                {
                    pen.Width = 2;
                }
                else
                {
                    pen.Width = 1;
                }
                // Indices 18 to 23 are the columns "85" to "99.9". With havingParametersArea they
                // stop at row 6 so the caption block stays empty, while the last column keeps full
                // height as the right border.
                if (i >= 18 && i < xOfHaisenGrid.Length - 1)
                {
                    if (havingParametersArea)
                    {
                        graphics.DrawLine(pen, x[i], y[i], x[i], yyy);
                    }
                    else
                    {
                        graphics.DrawLine(pen, x[i], y[i], x[i], y[i] - Convert.ToSingle(percent2 * this.Height));
                    }
                }
                else
                {
                    graphics.DrawLine(pen, x[i], y[i], x[i], y[i] - Convert.ToSingle(percent2 * this.Height));
                }
                // Labels hang just below the bottom grid line, since y[i] is the same for every
                // column.
                graphics.DrawString(xAnnotate[i], font, solidBrush, x[i] - xxx, y[i]);
            }

            // The axis caption goes under the "40" column (index 12), lowered by 60% of the
            // top-margin height.
            graphics.DrawString("频 率（%）", font, solidBrush, x[12], y[12] + Convert.ToSingle(percent4 * this.Height * 0.6));
            //绘制横线，加注释文字
            float yTitleInterval = 7;
            // xxxxx is the pixel x of the 80% column, where rows 1 to 5 end when the caption block
            // is kept free.
            float xxxxx = Convert.ToSingle(Pearson3.GetXOfHaisen(80));
            xxxxx = Convert.ToSingle(xxxxx * this.Width * percent1 / 7.438 + percent3 * this.Width);
            for (int i = 1; i <= 21; i++)
            {
                if (i >= 2 && i <= 6)
                {
                    pen.Width = 1;
                    if (havingParametersArea)
                    {
                        graphics.DrawLine(pen, x[0], Convert.ToSingle(percent4 * this.Height + (i - 1) * percent2 * this.Height / 20), xxxxx, Convert.ToSingle(percent4 * this.Height + (i - 1) * percent2 * this.Height / 20));
                    }
                    else
                    {
                        graphics.DrawLine(pen, x[0], Convert.ToSingle(percent4 * this.Height + (i - 1) * percent2 * this.Height / 20), x[x.Length - 1], Convert.ToSingle(percent4 * this.Height + (i - 1) * percent2 * this.Height / 20));
                    }
                }
                else
                {
                    if (i == 1 || i == 21)
                    {
                        pen.Width = 2;
                    }
                    graphics.DrawLine(pen, x[0], Convert.ToSingle(percent4 * this.Height + (i - 1) * percent2 * this.Height / 20), x[x.Length - 1], Convert.ToSingle(percent4 * this.Height + (i - 1) * percent2 * this.Height / 20));
                }
                // Value at line i, stepping from ymax down to ymin; with ymax 100 and ymin 0, i =
                // 3 gives 90 and i = 21 gives 0. The top line shows the title instead of ymax, and
                // only lines where i-1 is even get a value, ten in all.
                double yyyy = ymax - (ymax - ymin) * (i - 1) / 20;
                if (i == 1)
                {
                    // Labels start at x 20 and are lifted by yTitleInterval, 7 pixels, to sit on
                    // their line.
                    graphics.DrawString(yTitle, font, solidBrush, 20, Convert.ToSingle(percent4 * this.Height - yTitleInterval));
                }
                else if ((i - 1) % 2 == 0)
                {
                    graphics.DrawString(yyyy.ToString(".00"), font, solidBrush, 20, Convert.ToSingle(percent4 * this.Height + (i - 1) * percent2 * this.Height / 20) - yTitleInterval);
                }

            }
            // The unit is printed under the title, 0.7 of a row below the top line.
            graphics.DrawString(yUnit, font, solidBrush, 20, Convert.ToSingle(percent4 * this.Height + 0.7 * percent2 * this.Height / 20));
            //绘制图框
            pen.Width = 4;
            // Frame lines run along the bitmap's outer edges, so part of each 4-pixel stroke falls
            // outside the image.
            graphics.DrawLine(pen, 0, 0, this.Width, 0);
            graphics.DrawLine(pen, 0, this.Height, this.Width, this.Height);
            graphics.DrawLine(pen, 0, 0, 0, this.Height);
            graphics.DrawLine(pen, this.Width, 0, this.Width, this.Height);
        }
        /// <summary>
        /// 绘制签名栏
        /// </summary>
        private void DrawSignature()
        {
            Pen pen = new Pen(Color.Black);
            SolidBrush solidBrush = new SolidBrush(Color.Black);
            Font signatureFont = new Font("Arial", 12);
            List<StringForDrawing> listS = new List<StringForDrawing>();
            // Six captions in the bottom band, stepping by 0.149*Width and placed 6 pixels below
            // the band's top line.
            listS.Add(new StringForDrawing("审查", signatureFont, solidBrush, 5, Convert.ToSingle(this.Height - percent4 * this.Height + 6)));
            listS.Add(new StringForDrawing("校核", signatureFont, solidBrush, 5 + Convert.ToSingle(0.149 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height + 6)));
            listS.Add(new StringForDrawing("设计", signatureFont, solidBrush, 5 + Convert.ToSingle(0.298 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height + 6)));
            listS.Add(new StringForDrawing("制图", signatureFont, solidBrush, 5 + Convert.ToSingle(0.447 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height + 6)));
            listS.Add(new StringForDrawing("图号", signatureFont, solidBrush, 5 + Convert.ToSingle(0.596 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height + 6)));
            listS.Add(new StringForDrawing("设计证号", signatureFont, solidBrush, 5 + Convert.ToSingle(0.745 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height + 6)));
            foreach (StringForDrawing sFD in listS)
            {
                DrawString(sFD);
            }
            List<LineForDrawing> listL = new List<LineForDrawing>();
            // The first line is the band's top edge. The rest are dividers that alternate between
            // a caption cell and the empty entry cell to its right, e.g. caption 0 to 0.062, entry
            // 0.062 to 0.149.
            listL.Add(new LineForDrawing(pen, 0, Convert.ToSingle(this.Height - percent4 * this.Height), this.Width, Convert.ToSingle(this.Height - percent4 * this.Height)));
            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.062 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.062 * this.Width), this.Height));
            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.149 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.149 * this.Width), this.Height));
            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.211 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.211 * this.Width), this.Height));
            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.298 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.298 * this.Width), this.Height));

            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.36 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.36 * this.Width), this.Height));

            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.447 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.447 * this.Width), this.Height));
            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.509 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.509 * this.Width), this.Height));
            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.596 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.596 * this.Width), this.Height));
            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.658 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.658 * this.Width), this.Height));
            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.745 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.745 * this.Width), this.Height));
            listL.Add(new LineForDrawing(pen, Convert.ToSingle(0.85 * this.Width), Convert.ToSingle(this.Height - percent4 * this.Height), Convert.ToSingle(0.85 * this.Width), this.Height));
            foreach (LineForDrawing lFD in listL)
            {
                DrawLine(lFD);
            }
        }
        /// <summary>
        /// 添加实测皮尔逊三型随机变量序列
        /// </summary>
        public void AddMeasuredPearson3Series(MeasuredPearson3Series measuredPearson3Series)
        {
            // A null series is ignored and nothing is drawn.
            if (measuredPearson3Series == null)
            {
                return;
            }
            Pen penForMeasured = new Pen(Color.Black, 1);
            // Individuals are taken in the order SortByDescendingOrder returns. Drawing starts at
            // index L, so the first L entries of that order are not plotted here.
            List<Individual> individuals = measuredPearson3Series.SortByDescendingOrder();
            for (int i = measuredPearson3Series.L; i < individuals.Count; i++)
            {
                // Two concentric circles, 6 and 2 pixels across, mark each measured point.
                DrawCircle(individuals[i], 6, penForMeasured);
                DrawCircle(individuals[i], 2, penForMeasured);
            }
        }
        /// <summary>
        /// 添加特大值皮尔逊三型随机变量序列
        /// </summary>
        public void AddEspeciallyBigPearson3Series(EspeciallyBigPearson3Series especiallyBigPearson3Series)
        {
            if (especiallyBigPearson3Series == null)
            {
                return;
            }
            Pen penForEspeciallyBig = new Pen(Color.Red, 1);
            int radius = 6;
            foreach (var item in especiallyBigPearson3Series.Individuals)
            {
                // Uses the same frequency and value mapping as DrawCircle. These points are red: a
                // 6-pixel circle crossed by two diagonals that reach about 4.24 pixels from the
                // centre, past the circle's edge.
                float x = Convert.ToSingle(Pearson3.GetXOfHaisen(item.EmpiricalFrequency));
                x = Convert.ToSingle(x * this.Width * percent1 / 7.438 + percent3 * this.Width);
                float y = Convert.ToSingle(percent4 * this.Height + percent2 * this.Height * (ymax - item.IndividualValue) / (ymax - ymin));
                // radius / 2 is integer division here, giving 3.
                graphics.DrawEllipse(penForEspeciallyBig, x - radius / 2, y - radius / 2, radius, radius);
                graphics.DrawLine(penForEspeciallyBig, x - radius / 1.414f, y + radius / 1.414f, x + radius / 1.414f, y - radius / 1.414f);
                graphics.DrawLine(penForEspeciallyBig, x - radius / 1.414f, y - radius / 1.414f, x + radius / 1.414f, y + radius / 1.414f);
            }
        }
        /// <summary>
        /// 绘制皮尔逊三型理论频率曲线
        /// </summary>
        public void AddTheoryPearson3Series(double average, double Cv, double Cs, Color color)
        {
            // The curve is sampled only at the 25 grid frequencies and joined by straight
            // segments, so it is straight between those columns.
            Point[] pointS = new Point[xAnnotate.Length];
            for (int i = 0; i < xAnnotate.Length; i++)
            {
                double x = Convert.ToSingle(Pearson3.GetXOfHaisen(double.Parse(xAnnotate[i])));
                x = Convert.ToSingle(x * this.Width * percent1 / 7.438 + percent3 * this.Width);
                // GetΦ gets the frequency in percent together with Cs, and GetXp turns that result
                // into a value using Cv and average. A Q outside Ymin to Ymax lands outside the
                // grid band, because y is not clipped.
                double Q = Pearson3.GetXp(Pearson3.GetΦ(double.Parse(xAnnotate[i]), Cs), Cv, average);
                double y = (percent4 * this.Height + percent2 * this.Height * (ymax - Q) / (ymax - ymin));
                // Points are rounded to whole pixels here, unlike the float positions used for
                // marked points.
                pointS[i] = new Point(Convert.ToInt32(x), Convert.ToInt32(y));
            }
            graphics.DrawLines(new Pen(color, (float)1), pointS);
        }
        /// <summary>
        /// 保存图像
        /// </summary>
        /// <param name="fileName">文件名</param>
        public void Save(string fileName)
        {
            if (bitMap != null)
            {
                bitMap.Save(fileName);
            }
        }
        /// <summary>
        /// 绘制圆圈，用于绘制皮尔逊三型序列中随机变量个体
        /// </summary>
        /// <param name="individual">随机变量个体</param>
        /// <param name="diameter">圆的直径</param>
        private void DrawCircle(Individual individual, int diameter, Pen pen)
        {
            if (individual == null)
            {
                return;
            }
            // Worked example: with Width 1000, a Haisen x of h becomes h*1000*0.85/7.438 + 100.
            // With Height 1000, Ymax 100 and Ymin 0, a value of 25 maps to y = 50 + 830*0.75 =
            // 672.5.
            float x = Convert.ToSingle(Pearson3.GetXOfHaisen(individual.EmpiricalFrequency));
            x = Convert.ToSingle(x * this.Width * percent1 / 7.438 + percent3 * this.Width);
            float y = Convert.ToSingle(percent4 * this.Height + percent2 * this.Height * (ymax - individual.IndividualValue) / (ymax - ymin));
            // diameter / 2 is integer division: 6 gives an offset of 3, and 2 gives 1.
            graphics.DrawEllipse(pen, x - diameter / 2, y - diameter / 2, diameter, diameter);
        }
        /// <summary>
        /// 刷新视图
        /// </summary>
        public override void Refresh()
        {
            // The image is reassigned after the base refresh so the picture box shows the bitmap
            // that bitMap currently refers to.
            base.Refresh();
            pictureBox1.Image = bitMap;
        }
        /// <summary>
        /// 在图中绘制线段
        /// </summary>
        /// <param name="lFD">线段</param>
        private void DrawLine(LineForDrawing lFD)
        {
            graphics.DrawLine(lFD.PenForLine, lFD.X1, lFD.Y1, lFD.X2, lFD.Y2);
        }
        /// <summary>
        /// 在图中绘制字符串
        /// </summary>
        /// <param name="sFD">字符串</param>
        private void DrawString(StringForDrawing sFD)
        {
            graphics.DrawString(sFD.StringContent, sFD.StringFont, sFD.StringSolidBrush, sFD.X, sFD.Y);
        }
        /// <summary>
        /// 图表名称
        /// </summary>
        public string ChartName
        {
            get
            {
                return chartName;
            }
            set
            {
                chartName = value;
            }
        }
        /// <summary>
        /// 最大值
        /// </summary>
        public double Ymax
        {
            // Must be set before DrawHaisen, which prints axis values from it, and before any Add
            // method.
            get { return ymax; }
            set { ymax = value; }
        }
        /// <summary>
        /// 最小值
        /// </summary>
        public double Ymin
        {
            // Same requirement as Ymax; the two must differ.
            get { return ymin; }
            set { ymin = value; }
        }
        /// <summary>
        /// Y坐标标题
        /// </summary>
        public string YTitle
        {
            get
            {
                return yTitle;
            }
            set
            {
                yTitle = value;
            }
        }
        /// <summary>
        /// Y坐标单位
        /// </summary>
        public string YUnit
        {
            // The unit appears both beside the vertical axis and in the caption area.
            get { return yUnit; }
            set { yUnit = value; }
        }
        /// <summary>
        /// 皮尔逊三型参数
        /// </summary>
        public Pearson3Parameters PPs
        {
            get { return pps; }
            set { pps = value; }
        }
    }
}
