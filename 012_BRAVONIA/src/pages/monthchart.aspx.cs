/*
 * Draws a monthly board comparing planned and actual sales quantity for the current month, for the
 * whole company or for one salesperson, as a JPG shown in chartdiv. Page_Load resets the page
 * fields, reads type, mid and title, and calls InitDate. InitDate runs the query and flattens the
 * two result rows into the question-mark-delimited strings se, ev and ev1 and the count col.
 * ceatechart then builds a dotnetCHARTING chart whose series getRandomData rebuilds from those
 * strings, so the two steps must run in that order within one request.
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
using DBUnitity;

namespace BRAVONIA.pages
{
    public partial class monthchart :System.Web.UI.Page
    {
        private string se = "";
        private string ev = "";
        private string ev1 = "";
        private string col = "";

        private string chart3D = "";
        private string chartTitle = "";
        private string chartXAxis = "";
        private string chartYAxis = "";
        private string showvalue = "";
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

            itype = Request.Params["type"].ToString();
            imanagerid = Request.Params["mid"].ToString();

            // The title depends only on whether title equals cboard, and any other value gives the
            // personal board label; a missing title throws like the other parameters.
            string ttitle = (Request.Params["title"].ToString() == "cboard") ? "公司月看板" : "个人月看板";

            string tChartX = "产品类别";
            string tChartY = "完成额度";

            // Passes "0" and false, so the chart is a flat combo without value labels.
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

            // The image is rendered at 300 by 240 pixels.
            chart.Width = 300;
            chart.Height = 240;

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

            chart.SeriesCollection.Add(getRandomData());

            // Display the chart image.
            try
            {
                // The file gets a GUID name with an m suffix; a failure while saving is swallowed
                // by the empty catch and leaves chartdiv unchanged.
                string imagename = Guid.NewGuid().ToString("N");
                chart.GetChartBitmap().Save(Server.MapPath("..//application//temp//" + imagename + "m.jpg"));

                chartdiv.InnerHtml = "<img src='../application/temp/" + imagename + "m.jpg' style='height:200px;width:240px;'>";
            }
            catch (Exception)
            {
            }
        }

        private dotnetCHARTING.SeriesCollection getRandomData()
        {
            dotnetCHARTING.SeriesCollection SC = new dotnetCHARTING.SeriesCollection();
            // len is ev's entry count divided by col; here ev gets one name per row and col is 1,
            // so the two query rows give len = 2 / 1 = 2 elements.
            long len = (((Convert.ToInt64(ev.Split('?').Length - 1) / Convert.ToInt64(col))));
            int k = 0;
            for (int i = 1; i <= Convert.ToInt64(col); i++)
            {
                dotnetCHARTING.Series s = new dotnetCHARTING.Series();
                // The single series is named after ev entry 1, which InitDate takes from the first
                // row's value column, so the name is the plan figure rather than a label.
                s.Name = ev.Split('?')[i].ToString();
                for (int j = 1; j <= len; j++)
                {
                    dotnetCHARTING.Element ele = new dotnetCHARTING.Element();
                    ele.Name = se.Split('?')[j].ToString();
                    k++;
                    // ev1 holds the plan value at index 1 and the sales value at index 2, in the
                    // same order as the names in se.
                    ele.YValue = Convert.ToDouble(ev1.Split('?')[k]);
                    s.Elements.Add(ele);
                }
                SC.Add(s);
            }

            SC = new BRAVONIA.application.dotnetCHARTINGManagement().SetSeriesColor(SC);

            return SC;

        }
        /// <summary>
        /// Builds and runs the query for mid, fills the chart fields and returns true when any row
        /// came back. Both query forms join two ungrouped aggregates with union all, so each yields
        /// two rows whenever it runs.
        /// </summary>
        private bool InitDate(string type, string txttitle, string txtChartX, string txtChartY, string icharttype, bool valueflag)
        {
            bool fReturn = false;
            string sql = string.Empty;

            if (imanagerid == "0")
            {
                // Company-wide case: plan_num summed for the current month number from v_plansub,
                // then deliver_weight summed from v_salesub where deliver_date equals the year, a
                // hyphen and the unpadded month number built from getdate.
                sql = " select '月计划数'as product_name,isnull(sum(plan_num),0) as 'deliver_weight' from v_plansub where plan_month=month(getdate()) union all select '月销售数'as product_name,isnull(sum(deliver_weight),0) as 'deliver_weight' from v_salesub where deliver_date=convert(varchar(4),year(getdate()))+'-'+convert(varchar(2),Month(getdate()))";
            }
            else
            {
                long managerid;
                // A mid that does not parse leaves managerid at 0, which is then used in the
                // filter, so only digits reach the query either way.
                long.TryParse(imanagerid, out managerid);
                // Per-salesperson case: the smallest plan_num for the current month from v_planall
                // and the summed deliver_weight from v_salesum for the same year-month text, both
                // filtered by manager_id, each 0 through isnull when nothing matches.
                sql = "select '月计划数' as product_name,isnull(min(plan_num),0) as 'deliver_weight' " +
                             "from v_planall where month(getdate())=plan_month " +
                             "and manager_id=" + managerid.ToString() + " " +
                             " union all select '总销售数'as product_name, " +
                             "isnull(sum(deliver_weight),0) as 'deliver_weight' from v_salesum where deliver_date=convert(varchar(4),Year(getdate()))+'-'+convert(varchar(4),Month(getdate())) and manager_id=" + managerid.ToString();
            }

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
                    // Always reads row 0, so every appended series name is the first row's value,
                    // and with two rows ev holds that value twice.
                    ev = ev + "?" + dt.Rows[0][j].ToString();
                }
            }
            // Column-major fill, so with one value column ev1 becomes ?plan?sales.
            for (int k = 1; k < dt.Columns.Count; k++)
            {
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
            // With one value column, col is 1.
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

            // icharttype 1 maps to pie, 2 to spline combo and anything else to plain combo, as
            // read by ceatechart.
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
    }
}
