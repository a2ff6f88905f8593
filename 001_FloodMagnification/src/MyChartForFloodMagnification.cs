/*
 * Builds and updates the flood hydrograph chart. CreatChart makes the chart with the typical flood
 * in blue, and later calls add the design flood in red, gray selection lines and colored start and
 * end lines for each volume interval. A series can be found again only by its Name, which is how
 * DeleteSeries removes lines. The private helpers FloodSeries and VerticalLine build every line
 * series. Each public method that changes the chart calls Invalidate so it redraws.
 */
using System;
using System.Drawing;
using System.Linq;
using dotnetCHARTING;
using dotnetCHARTING.WinForms;
using HydroLib;

namespace FloodMagnification
{
    /// <summary>
    /// 洪水过程图：典型与设计洪水过程线、数据点选择线和各时段洪量的起止线。每次调用后图形都会重绘。
    /// </summary>
    public static class MyChartForFloodMagnification
    {
        public static Chart CreatChart(Flood flood, string xTitle, string yTitle, string seriesName)
        {
            Chart chart = new Chart();
            chart.Title = "洪水过程图";
            chart.XAxis.Label.Text = xTitle;
            chart.YAxis.Label.Text = yTitle;
            chart.SeriesCollection.Add(FloodSeries(flood, seriesName, Color.Blue));
            return chart;
        }

        public static void AddDesignFlood(Chart chart, Flood flood)
        {
            // The series takes the flood's own Name, so DeleteSeries needs that name to remove it.
            chart.SeriesCollection.Add(FloodSeries(flood, flood.Name, Color.Red));
            chart.Invalidate();
        }

        /// <summary>
        /// 在第index个数据点处画一条从0到洪峰的竖线。
        /// </summary>
        public static void AddSelectionLine(Chart chart, string name, Flood flood, int index)
        {
            // The line's height is the largest discharge of the whole hydrograph, not the
            // discharge at index. index must lie within the hydrograph.
            chart.SeriesCollection.Add(VerticalLine(name, flood.DischargeHydrograph[index].Time,
                flood.DischargeHydrograph.Max(p => p.Discharge), Color.Gray));
            chart.Invalidate();
        }

        /// <summary>
        /// 删除指定名称的序列，没有该序列时什么也不做。
        /// </summary>
        public static void DeleteSeries(Chart chart, string name)
        {
            // RemoveAll drops every series with that name, so lines added twice under one name are
            // removed together.
            chart.SeriesCollection.RemoveAll(s => s.Name == name);
            chart.Invalidate();
        }

        /// <summary>
        /// 时段洪量的起止线：在t1和t2处各画一条竖线，高度为该处的流量。
        /// </summary>
        public static void AddFloodVolumnScopeLine(Chart chart, DateTime t1, double q1, DateTime t2, double q2, double hours, Color color)
        {
            // Names are built from hours: hours = 24 gives "24h起始线" and "24h终止线". Passing those
            // names to DeleteSeries clears the lines.
            chart.SeriesCollection.Add(VerticalLine(hours.ToString() + "h起始线", t1, q1, color));
            chart.SeriesCollection.Add(VerticalLine(hours.ToString() + "h终止线", t2, q2, color));
            chart.Invalidate();
        }

        private static Series FloodSeries(Flood flood, string name, Color color)
        {
            Series series = new Series { Name = name, Type = SeriesType.Line };
            series.DefaultElement.Color = color;
            foreach (DischargePoint p in flood.DischargeHydrograph)
            {
                series.Elements.Add(new Element { XDateTime = p.Time, YValue = p.Discharge });
            }
            return series;
        }

        private static Series VerticalLine(string name, DateTime time, double top, Color color)
        {
            Series series = new Series { Name = name, Type = SeriesType.Line };
            series.DefaultElement.Color = color;
            // Two points at the same time, from 0 up to top, draw a vertical segment.
            series.Elements.Add(new Element { XDateTime = time, YValue = 0 });
            series.Elements.Add(new Element { XDateTime = time, YValue = top });
            return series;
        }
    }
}
