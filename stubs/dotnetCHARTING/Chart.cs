// Stand-in for the commercial dotnetCHARTING chart library, which can't be had here. It keeps only
// the members its callers use (001_FloodMagnification's WinForms chart; 012_BRAVONIA's web chart is in
// ../dotnetCHARTING.Web) and draws the series for real by handing them on to ZedGraph.
using System;
using System.Collections.Generic;
using System.Drawing;
using ZedGraph;

namespace dotnetCHARTING
{
    /// <summary>
    /// Holds a chart's settings in plain objects and draws them with ChartRenderer.Draw, which
    /// builds a ZedGraph pane. A pie gets one slice per element. Otherwise the X axis shows dates
    /// when any element has a non-default XDateTime, or else category text, with names numbered
    /// from 1 in first-seen order. Each series becomes bars, a curve, a smoothed curve or a filled
    /// curve. Unset colours cycle through an eight-colour palette. Of the axis settings only the
    /// label text is drawn, so fonts, label colours, NumberPrecision and box settings are stored
    /// but have no effect on the picture.
    /// </summary>
    public enum SeriesType { Line, Spline, Area, Column }

    public enum ChartType { Combo, Pie }

    public enum ImageFormat { Jpg, Png }

    public class Label
    {
        public string Text { get; set; }
        public Font Font { get; set; }
        public Color Color { get; set; }
    }

    public class Axis
    {
        public Axis() { Label = new Label(); }
        public Label Label { get; set; }
        public int NumberPrecision { get; set; }
    }

    public class Box
    {
        public Box() { Label = new Label(); }
        public Label Label { get; private set; }
        public string Template { get; set; }
        public void ClearColors() { }
    }

    /// <summary>One point: a category Name or a time XDateTime, and a value.</summary>
    public class Element
    {
        public string Name { get; set; }
        public DateTime XDateTime { get; set; }
        public double YValue { get; set; }
        public Color Color { get; set; }
        public bool ShowValue { get; set; }
    }

    public class Series
    {
        public Series() { Elements = new List<Element>(); DefaultElement = new Element(); }
        public string Name { get; set; }
        /// <summary>Unset, the chart's DefaultSeries type applies.</summary>
        public SeriesType? Type { get; set; }
        public List<Element> Elements { get; private set; }
        public Element DefaultElement { get; private set; }
    }

    public class SeriesCollection : List<Series>
    {
        public void Add(SeriesCollection series) { AddRange(series); }
    }

    /// <summary>Draws a chart's series onto a bitmap with ZedGraph.</summary>
    public static class ChartRenderer
    {
        static readonly Color[] Palette = { Color.Blue, Color.Red, Color.Green, Color.Orange, Color.Purple, Color.Brown, Color.Teal, Color.Magenta };

        public static Bitmap Draw(int width, int height, string title, Axis xAxis, Axis yAxis, SeriesCollection seriesCollection,
            ChartType chartType = ChartType.Combo, SeriesType? defaultType = null, bool showValues = false)
        {
            width = Math.Max(width, 10);
            height = Math.Max(height, 10);
            var pane = new GraphPane(new RectangleF(0, 0, width, height), title ?? "", xAxis.Label.Text ?? "", yAxis.Label.Text ?? "");
            int colour = 0;
            if (chartType == ChartType.Pie)
            {
                pane.XAxis.IsVisible = pane.YAxis.IsVisible = false;
                foreach (Series s in seriesCollection)
                {
                    foreach (Element e in s.Elements)
                    {
                        Color c = e.Color.IsEmpty ? Palette[colour++ % Palette.Length] : e.Color;
                        PieItem slice = pane.AddPieSlice(e.YValue, c, 0, e.Name ?? s.Name);
                        slice.LabelType = showValues ? PieLabelType.Name_Value : PieLabelType.Name;
                    }
                }
            }
            else
            {
                bool timeAxis = seriesCollection.Exists(s => s.Elements.Exists(e => e.XDateTime != default(DateTime)));
                pane.XAxis.Type = timeAxis ? AxisType.Date : AxisType.Text;
                var categories = new List<string>();
                foreach (Series s in seriesCollection)
                {
                    var points = new PointPairList();
                    foreach (Element e in s.Elements)
                    {
                        if (!timeAxis && !categories.Contains(e.Name)) categories.Add(e.Name);
                        points.Add(timeAxis ? new XDate(e.XDateTime) : categories.IndexOf(e.Name) + 1, e.YValue);
                    }
                    Color color = s.DefaultElement.Color.IsEmpty ? Palette[colour++ % Palette.Length] : s.DefaultElement.Color;
                    SeriesType type = s.Type ?? defaultType ?? SeriesType.Column;
                    if (type == SeriesType.Column)
                    {
                        pane.AddBar(s.Name, points, color);
                        continue;
                    }
                    LineItem line = pane.AddCurve(s.Name, points, color, SymbolType.None);
                    line.Line.IsSmooth = type == SeriesType.Spline;
                    if (type == SeriesType.Area) line.Line.Fill = new Fill(Color.FromArgb(96, color));
                }
                if (!timeAxis) pane.XAxis.Scale.TextLabels = categories.ToArray();
            }
            var bitmap = new Bitmap(width, height);
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                pane.AxisChange(g);
                pane.Draw(g);
            }
            return bitmap;
        }
    }
}

namespace dotnetCHARTING.WinForms
{
    /// <summary>The Windows Forms chart: a control that paints its series.</summary>
    public class Chart : System.Windows.Forms.Control
    {
        public Chart()
        {
            XAxis = new Axis();
            YAxis = new Axis();
            SeriesCollection = new SeriesCollection();
            DoubleBuffered = true;
        }

        public string Title { get; set; }
        public Axis XAxis { get; private set; }
        public Axis YAxis { get; private set; }
        public SeriesCollection SeriesCollection { get; private set; }

        public Bitmap GetChartBitmap()
        {
            return ChartRenderer.Draw(Width, Height, Title, XAxis, YAxis, SeriesCollection);
        }

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            using (Bitmap b = GetChartBitmap()) e.Graphics.DrawImage(b, 0, 0);
        }
    }
}
