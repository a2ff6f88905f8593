// Stand-in for the commercial dotnetCHARTING chart library, which can't be had here. It keeps only
// the members its callers use (001_FloodMagnification's WinForms chart) and draws the series for
// real by handing them on to ZedGraph.
using System;
using System.Collections.Generic;
using System.Drawing;
using ZedGraph;

namespace dotnetCHARTING
{
    public enum SeriesType { Line, Spline, Area, Column }

    public class Label
    {
        public string Text { get; set; }
    }

    public class Axis
    {
        public Axis() { Label = new Label(); }
        public Label Label { get; set; }
    }

    /// <summary>One point: a category Name or a time XDateTime, and a value.</summary>
    public class Element
    {
        public string Name { get; set; }
        public DateTime XDateTime { get; set; }
        public double YValue { get; set; }
        public Color Color { get; set; }
    }

    public class Series
    {
        public Series() { Elements = new List<Element>(); DefaultElement = new Element(); }
        public string Name { get; set; }
        public SeriesType Type { get; set; }
        public List<Element> Elements { get; private set; }
        public Element DefaultElement { get; private set; }
    }

    public class SeriesCollection : List<Series>
    {
        public void Add(SeriesCollection series) { AddRange(series); }
    }

    /// <summary>Draws a chart's series onto a bitmap with ZedGraph.</summary>
    internal static class ChartRenderer
    {
        static readonly Color[] Palette = { Color.Blue, Color.Red, Color.Green, Color.Orange, Color.Purple, Color.Brown, Color.Teal, Color.Magenta };

        public static Bitmap Draw(int width, int height, string title, Axis xAxis, Axis yAxis, SeriesCollection seriesCollection)
        {
            var pane = new GraphPane(new RectangleF(0, 0, Math.Max(width, 10), Math.Max(height, 10)), title ?? "", xAxis.Label.Text ?? "", yAxis.Label.Text ?? "");
            bool timeAxis = seriesCollection.Exists(s => s.Elements.Exists(e => e.XDateTime != default(DateTime)));
            pane.XAxis.Type = timeAxis ? AxisType.Date : AxisType.Text;
            var categories = new List<string>();
            for (int i = 0; i < seriesCollection.Count; i++)
            {
                Series s = seriesCollection[i];
                var points = new PointPairList();
                foreach (Element e in s.Elements)
                {
                    if (!timeAxis && !categories.Contains(e.Name)) categories.Add(e.Name);
                    points.Add(timeAxis ? new XDate(e.XDateTime) : categories.IndexOf(e.Name) + 1, e.YValue);
                }
                Color color = s.DefaultElement.Color.IsEmpty ? Palette[i % Palette.Length] : s.DefaultElement.Color;
                if (s.Type == SeriesType.Column)
                {
                    pane.AddBar(s.Name, points, color);
                    continue;
                }
                LineItem line = pane.AddCurve(s.Name, points, color, SymbolType.None);
                line.Line.IsSmooth = s.Type == SeriesType.Spline;
                if (s.Type == SeriesType.Area) line.Line.Fill = new Fill(Color.FromArgb(96, color));
            }
            if (!timeAxis) pane.XAxis.Scale.TextLabels = categories.ToArray();
            var bitmap = new Bitmap(Math.Max(width, 10), Math.Max(height, 10));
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
