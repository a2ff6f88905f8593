// Stand-in for the web chart of the commercial dotnetCHARTING chart library (012_BRAVONIA's chart
// pages), kept apart from the Windows Forms chart of ../dotnetCHARTING, whose callers name both namespaces.
using System.Drawing;

namespace dotnetCHARTING
{
    /// <summary>The web chart: its settings and series, drawn into a bitmap the page saves.</summary>
    public class Chart
    {
        public Chart()
        {
            XAxis = new Axis();
            YAxis = new Axis();
            DefaultSeries = new Series();
            DefaultElement = new Element();
            TitleBox = new Box();
            LegendBox = new Box();
            SeriesCollection = new SeriesCollection();
            Width = 400;
            Height = 300;
        }

        public string Title { get; set; }
        public Axis XAxis { get; private set; }
        public Axis YAxis { get; private set; }
        public ChartType Type { get; set; }
        public Series DefaultSeries { get; private set; }
        public Element DefaultElement { get; private set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public string TempDirectory { get; set; }
        public bool Use3D { get; set; }
        public Box TitleBox { get; private set; }
        public Box LegendBox { get; private set; }
        public bool Debug { get; set; }
        public bool Mentor { get; set; }
        public ImageFormat ImageFormat { get; set; }
        public SeriesCollection SeriesCollection { get; private set; }

        public Bitmap GetChartBitmap()
        {
            return ChartRenderer.Draw(Width, Height, Title, XAxis, YAxis, SeriesCollection, Type, DefaultSeries.Type, DefaultElement.ShowValue);
        }
    }
}
