/*
 * Renders a chart comparing each salesperson's shipped weight and payments received over a day or
 * a date range, saved as a JPG in a temp folder and shown through an img tag. Page_Load resets the
 * page fields, reads type and mid, and calls InitDate. InitDate queries the database and flattens
 * the result into the question-mark-delimited strings se, ev and ev1 plus the series count col.
 * Only when rows came back does ceatechart build the dotnetCHARTING chart, calling getRandomData
 * to rebuild the series from those strings, so InitDate must run first in the same request.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Drawing;
using System.Data;
using System.Globalization;
using DBUnitity;

namespace BRAVONIA.pages
{
    public partial class compmanagerchart : System.Web.UI.Page
    {
        /// <summary>
        /// Category names, one per result row, each prefixed with '?', so Split('?') yields an
        /// empty first entry and real names start at index 1.
        /// </summary>
        private string se = "";
        /// <summary>
        /// Series names, two appended per result row here, in the same leading-'?' form.
        /// </summary>
        private string ev = "";
        /// <summary>
        /// All values, column by column, each prefixed with '?'; empty database values are stored
        /// as 0.
        /// </summary>
        private string ev1 = "";
        /// <summary>
        /// Number of value columns, kept as text and converted with Convert.ToInt64 where it is
        /// used.
        /// </summary>
        private string col = "";

        private string chart3D = "";
        private string chartTitle = "";
        private string chartXAxis = "";
        private string chartYAxis = "";
        private string showvalue = "";
        /// <summary>
        /// Chart-type code read by ceatechart: 1 is combo, 2 is pie, 3 is combo with spline series.
        /// </summary>
        private string charttype = "1";
        private string itype = string.Empty;
        private string imanagerid = string.Empty;
        protected void Page_Load(object sender, EventArgs e)
        {
            se = "";
            ev = "";
            ev1 = "";
            col = "";
            chart3D = "";
            chartTitle = "";
            chartXAxis = "";
            chartYAxis = "";
            showvalue = "";
            charttype = "1";

            // Both parameters must be present; a missing one makes ToString throw on null.
            itype = Request.Params["type"].ToString();
            imanagerid = Request.Params["mid"].ToString();

            string ttitle = "业务员业务对比分析表";
            string tChartX = "业务员";
            string tChartY = "完成额";

            // Passes "0" for the 3D flag and chart type and false for value labels, so the chart
            // is a flat combo without values.
            bool fReturn = InitDate("0", ttitle, tChartX, tChartY, "0", false);
            if (fReturn)
            {
                ceatechart();
            }
        }

        private void ceatechart()
        {
            dotnetCHARTING.Chart chart = new dotnetCHARTING.Chart();

            if (chartTitle != "")
                chart.Title = chartTitle;

            if (chartXAxis != "")
                chart.XAxis.Label.Text = chartXAxis;

            if (chartYAxis != "")
                chart.YAxis.Label.Text = chartYAxis;


            if (charttype == "1")
            {
                chart.Type = dotnetCHARTING.ChartType.Combo;
            }
            else if (charttype == "2")
            {
                chart.Type = dotnetCHARTING.ChartType.Pie;
            }
            else if (charttype == "3")
            {
                chart.Type = dotnetCHARTING.ChartType.Combo;
                chart.DefaultSeries.Type = dotnetCHARTING.SeriesType.Spline;
            }

            // These pixel sizes match the size given to the img tag below.
            chart.Width = 400;
            chart.Height = 300;


            // Temp directory to save charts to.
            chart.TempDirectory = Server.MapPath("..//application//temp");

            if (chart3D == "true")
            {
                chart.Use3D = true;
            }

            if (showvalue == "1")
            {
                chart.YAxis.NumberPrecision = 2;
                chart.DefaultElement.ShowValue = true;
            }
            chart.TitleBox.Label.Font = new Font("Arial", 12, FontStyle.Bold);
            chart.TitleBox.Label.Color = Color.FromArgb(53, 50, 111);
            chart.TitleBox.ClearColors();
            chart.Debug = false;
            chart.Mentor = false;



            chart.LegendBox.Template = "%icon %name";

            chart.ImageFormat = dotnetCHARTING.ImageFormat.Jpg;

            // The series come from the strings InitDate filled; without that call col is empty and
            // Convert.ToInt64 throws.
            chart.SeriesCollection.Add(getRandomData());

            // Display the chart image.
            try
            {
                // A fresh GUID in N form, 32 hex digits, names the file so concurrent requests
                // write separate images; if saving fails, the empty catch leaves chartdiv without
                // an image and the page still loads.
                string imagename = Guid.NewGuid().ToString("N");
                chart.GetChartBitmap().Save(Server.MapPath("..//application//temp//" + imagename + ".jpg"));

                System.Threading.Thread.Sleep(200);

                chartdiv.InnerHtml = "<img src='../application/temp/" + imagename + ".jpg' style='height:300px;width:400px;'>";
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Rebuilds col series of len elements each from the delimited strings, reading values from
        /// ev1 with one running index k, so series 1 takes the first len values and series 2 the
        /// next len.
        /// </summary>
        private dotnetCHARTING.SeriesCollection getRandomData()
        {
            dotnetCHARTING.SeriesCollection SC = new dotnetCHARTING.SeriesCollection();
            // len is ev's entry count divided by col: with 3 managers InitDate adds 6 names to ev,
            // col is 2, and 6 / 2 = 3 gives one element per manager.
            long len = (((Convert.ToInt64(ev.Split('?').Length - 1) / Convert.ToInt64(col))));
            int k = 0;
            for (int i = 1; i <= Convert.ToInt64(col); i++)
            {
                dotnetCHARTING.Series s = new dotnetCHARTING.Series();
                // Series names come from ev entries 1 and 2, the first row's pair: shipped amount,
                // then payment amount.
                s.Name = ev.Split('?')[i].ToString();
                for (int j = 1; j <= len; j++)
                {
                    dotnetCHARTING.Element ele = new dotnetCHARTING.Element();
                    // Element names come from se in row order and line up with the values only
                    // when every row has a non-empty name, because empty names are not added to
                    // se.
                    ele.Name = se.Split('?')[j].ToString();
                    k++;
                    // ev1 is column-major, so for 3 managers it reads ?w1?w2?w3?p1?p2?p3, and k
                    // runs 1 to 3 for the first series and 4 to 6 for the second.
                    ele.YValue = Convert.ToDouble(ev1.Split('?')[k]);
                    s.Elements.Add(ele);
                }
                SC.Add(s);
            }
            SC = new BRAVONIA.application.dotnetCHARTINGManagement().SetSeriesColor(SC);
            return SC;


        }
        /// <summary>
        /// Fills the chart fields from a query and returns true when it yields at least one row.
        /// Only mid "0" with type comp produces a query. type "1" selects 3D, valueflag turns on
        /// value labels, and icharttype maps 1 to pie, 2 to spline and anything else to combo.
        /// </summary>
        private bool InitDate(string type, string txttitle, string txtChartX, string txtChartY, string icharttype, bool valueflag)
        {
            bool fReturn = false;
            string sql = string.Empty;



            if (imanagerid == "0")
            {
                if (itype == "comp")
                {
                    string ibegindate = string.Empty;
                    string ienddate = string.Empty;

                    // Quotes are doubled, and ToSqlDate then reparses the text as a date, so only
                    // date-shaped text reaches the query.
                    ibegindate = Request.Params["begin"].ToString().Replace("'", "''");
                    ienddate = Request.Params["end"].ToString().Replace("'", "''");

                    // Equal dates select one day, with "0" meaning today; different dates select
                    // an inclusive range.
                    if (ibegindate == ienddate)
                    {
                        if (ibegindate == "0")
                        {
                            ibegindate = System.DateTime.Now.ToString("yyyy-MM-dd");
                        }
                        // Groups v_sale by manager and sums product_weight for deliveries on that
                        // day. A correlated subquery adds that manager's payments on the same day,
                        // 0 when there are none.
                        sql = "select a.manager_name,isnull(sum(product_weight),0) as totalweight," +
                        "(select isnull(sum(payment_money),0) from payment b where datediff(day,b.payment_date,'"
                         + ToSqlDate(ibegindate) + "')=0 and b.manager_id=a.manager_id) as totalreback " +
                         "from v_sale a where datediff(day,a.deliver_date,'" + ToSqlDate(ibegindate) + "')=0 group by a.manager_id,a.manager_name";
                    }
                    else
                    {

                        // The same two sums over the range: datediff against begin <= 0 keeps
                        // dates on or after begin, and datediff against end >= 0 keeps dates up to
                        // end.
                        sql = "select a.manager_name,isnull(sum(product_weight),0) as totalweight," +
                           "(select isnull(sum(payment_money),0) from payment b where datediff(day,b.payment_date,'"
                           + ToSqlDate(ibegindate) + "')<=0 and datediff(day,b.payment_date,'" + ToSqlDate(ienddate) + "')>=0 and " +
                           " b.manager_id=a.manager_id) " +
                           " as totalreback " +
                           "from v_sale a where datediff(day,a.deliver_date,'" + ToSqlDate(ibegindate) + "')<=0 and datediff(day,a.deliver_date,'" + ToSqlDate(ienddate) + "')>=0 group by a.manager_id,a.manager_name";
                    }
                }
            }


            // The first column is the manager name and the rest are value columns, so col later
            // becomes the column count minus one, 2 for these queries.
            DataTable dt = new DBConn().getDataSet(sql).Tables[0];
            if (dt.Rows.Count > 0)
            {
                fReturn = true;
            }
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                if (dt.Rows[i][0].ToString() != "")
                {
                    se = se + "?" + dt.Rows[i][0].ToString();
                }

                for (int j = 1; j < dt.Columns.Count; j++)
                {
                    // Names are assigned by column position, so only columns 1 and 2 get a series
                    // name, which matches the two value columns the query returns.
                    if (j == 1)
                    {
                        ev += "?实际发货量";
                    }
                    if (j == 2)
                    {
                        ev += "?回款金额";
                    }
                }
            }
            for (int k = 1; k < dt.Columns.Count; k++)
            {
                // Columns outer and rows inner give the column-major order that getRandomData
                // reads with its running index.
                for (int n = 0; n < dt.Rows.Count; n++)
                {
                    if (dt.Rows[n][k].ToString() == "")
                    {
                        ev1 += "?0";
                    }
                    else
                    {
                        ev1 = ev1 + "?" + dt.Rows[n][k].ToString();
                    }

                }
            }
            col = (dt.Columns.Count - 1).ToString();
            chartTitle = txttitle.Trim();
            chartXAxis = txtChartX.Trim();
            chartYAxis = txtChartY.Trim();

            if (type == "1")
            {
                chart3D = "true";
            }
            else
            {
                chart3D = "false";
            }

            if (valueflag)
            {
                showvalue = "1";
            }
            else
            {
                showvalue = "0";
            }

            if (icharttype == "1")
            {
                charttype = "2";
            }
            else if (icharttype == "2")
            {
                charttype = "3";
            }
            else
            {
                charttype = "1";
            }

            return fReturn;
        }

        /// <summary>
        /// Parses with the invariant culture and returns yyyyMMdd for the query; text that is not a
        /// date throws FormatException.
        /// </summary>
        private static string ToSqlDate(string value)
        {
            return DateTime.Parse(value, CultureInfo.InvariantCulture).ToString("yyyyMMdd", CultureInfo.InvariantCulture);
        }
    }
}
