/*
 * Draws a small chart of this year's planned total against the sold total, for the whole company
 * or one manager, and embeds it in the page as a JPG. Page_Load resets the shared string fields.
 * InitDate queries the totals and packs them into '?'-separated strings se, ev and ev1 plus the
 * series count col. Only when rows came back does ceatechart build the dotnetCHARTING chart, and
 * getRandomData unpacks those strings into series. InitDate must fill the fields before ceatechart
 * runs, since getRandomData reads nothing else.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using dotnetCHARTING;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Web.Configuration;
using System.Threading;
using BRAVONIA.application;
using DBUnitity;

namespace BRAVONIA.pages
{
    /// <summary>
    /// Chart settings pass as string fields from InitDate to ceatechart within one request.
    /// </summary>
    public class totalchart : System.Web.UI.Page
    {
        protected HtmlForm form1;
        protected HtmlGenericControl chartdiv;

        /// <summary>
        /// se holds element names, ev series names and ev1 values, each text starting with '?', so
        /// after Split index 0 is empty and data begins at 1.
        /// </summary>
        private string se = "";
        private string ev = "";
        private string ev1 = "";
        /// <summary>
        /// col is the number of series, the query's column count minus the label column.
        /// </summary>
        private string col = "";
        private string chart3D = "";
        private string chartTitle = "";
        private string chartXAxis = "";
        private string chartYAxis = "";
        private string showvalue = "";
        /// <summary>
        /// charttype 1 means combo, 2 pie, 3 combo with line series.
        /// </summary>
        private string charttype = "1";
        private string itype = string.Empty;
        private string imanagerid = string.Empty;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Resets to defaults because InitDate appends to se, ev and ev1 rather than replacing
            // them.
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
            //type=图表类别，mid=管理者编号，title=看板类型
            itype = Request.Params["type"].ToString();
            imanagerid = Request.Params["mid"].ToString();
            // title cboard picks the company board caption, any other value the personal one.
            string txttitle_det = Request.Params["title"].ToString() == "cboard" ? "公司全年看板" : "个人全年看板";
            string txtChartX_det = "产品类别";
            string txtChartY_det = "完成额度";
            // Fixed arguments: flat chart, chart code 0 which InitDate maps to combo, values
            // hidden.
            bool blretinit = InitDate("0", txttitle_det, txtChartX_det, txtChartY_det, "0", false);
            if (blretinit == true)
            {
                ceatechart();
            }
            else { }
        }

        private void ceatechart()
        {
            Chart ChartSQLSource = new Chart();
            if (chartTitle != "") ChartSQLSource.Title = chartTitle;
            if (chartXAxis != "") ChartSQLSource.XAxis.Label.Text = chartXAxis;
            if (chartYAxis != "") ChartSQLSource.YAxis.Label.Text = chartYAxis;

            if (charttype == "1")
            {
                ChartSQLSource.Type = ChartType.Combo;
            }
            else if (charttype == "2")
            {
                ChartSQLSource.Type = ChartType.Pie;
            }
            else if (charttype == "3")
            {
                ChartSQLSource.Type = ChartType.Combo;
                ChartSQLSource.DefaultSeries.Type = SeriesType.Line;
            }

            // The bitmap is 300 by 240, but the img tag shows it at 240 wide and 200 high, so the
            // browser scales it.
            ChartSQLSource.Width = 300;
            ChartSQLSource.Height = 240;
            ChartSQLSource.TempDirectory = Server.MapPath(@"..//application//temp");
            if (chart3D == "true")
            {
                ChartSQLSource.Use3D = true;
            }
            if (showvalue == "1")
            {
                ChartSQLSource.YAxis.NumberPrecision = 2;
                ChartSQLSource.DefaultElement.ShowValue = true;
            }

            ChartSQLSource.TitleBox.Label.Font = new System.Drawing.Font("Arial", 12, System.Drawing.FontStyle.Bold);
            ChartSQLSource.TitleBox.Label.Color = System.Drawing.Color.FromArgb(0x35, 0x32, 0x6f); ChartSQLSource.TitleBox.ClearColors();
            ChartSQLSource.Debug = false;
            ChartSQLSource.Mentor = false;
            ChartSQLSource.LegendBox.Template = "%icon %name";
            ChartSQLSource.ImageFormat = ImageFormat.Jpg;
            // Series come from the strings InitDate filled.
            ChartSQLSource.SeriesCollection.Add(getRandomData());
            //try catch -- for when are multiple requests at the same time out of sync - just skip this one
            try
            {
                // A new Guid file name per request keeps concurrent renders from writing the same
                // file in application/temp; any failure while saving leaves chartdiv unchanged and
                // is not reported.
                string strdate = Guid.NewGuid().ToString("N");
                ChartSQLSource.GetChartBitmap().Save(Server.MapPath(@"..//application//temp//" + strdate + "t.jpg"));
                Thread.Sleep(200);
                this.chartdiv.InnerHtml = "<img src='../application/temp/" + strdate + "t.jpg' style='height:200px;width:240px;'>";
            }
            catch (Exception)
            {
            }
        }


        private dotnetCHARTING.SeriesCollection getRandomData()
        {
            SeriesCollection SC = new SeriesCollection();

            // l is elements per series: ev entries (Split length minus the leading empty part)
            // divided by col; with the two-row total query ev is ?x?x and col is 1, so l is 2.
            long l = ((ev.Split(System.Convert.ToChar("?")).Length - 1) / System.Convert.ToInt64(col));
            long k = 0;
            // Series j takes its name from ev part j; with the total query that is row 0's value,
            // since InitDate writes row 0 into ev for every row.
            for (int j = 1; j <= System.Convert.ToInt64(col); j++)
            {
                Series s = new Series();
                s.Name = ev.Split(System.Convert.ToChar("?"))[j].ToString();
                for (int i = 1; i <= l; i++)
                {
                    Element e = new Element();
                    // Element names repeat for each series from se, e.g. 总计划数 then 总销售数.
                    e.Name = se.Split(System.Convert.ToChar("?"))[i].ToString();
                    // k runs across all series, reading ev1 in the column-major order InitDate
                    // wrote it; empty entries were stored as 0.
                    k = k + 1;
                    e.YValue = System.Convert.ToDouble(ev1.Split(System.Convert.ToChar("?"))[Convert.ToInt32(k)]);
                    s.Elements.Add(e);
                }
                SC.Add(s);
            }
            // Colors are assigned by dotnetCHARTINGManagement.SetSeriesColor over the finished
            // collection.
            SC = new dotnetCHARTINGManagement().SetSeriesColor(SC);
            return SC;
        }

        /// <summary>
        /// 获取数据值
        /// </summary>
        /// <param name="type">图表展示类型</param>
        /// <param name="txttitle">图表标题</param>
        /// <param name="txtChartX">x轴名称</param>
        /// <param name="txtChartY">y轴名称</param>
        /// <param name="icharttype">图表类型</param>
        /// <returns>返回</returns>
        private bool InitDate(string type, string txttitle, string txtChartX, string txtChartY, string icharttype, bool valueflag)
        {
            bool retb = false;
            string mysql = string.Empty;

            // mid 0 selects company totals from v_companyplan and v_companysalesum; any other mid
            // limits v_planall and v_salesum to that manager_id.
            if (imanagerid == "0")
            {
                //全公司条形图
                if (itype == "total")
                {

                    // Each half is an aggregate without GROUP BY, so it returns one row and isnull
                    // turns an empty sum into 0; the UNION ALL therefore gives exactly two rows,
                    // plan then sales.
                    mysql =
                          " select '总计划数' as product_name, isnull(sum(companyplan_num),'0') as deliver_weight from v_companyplan where datediff(year,companyplan_year,getdate())='0' "
                          + " union all select  '总销售数' as product_name,isnull(sum(deliver_weight),'0') as 'deliver_weight' from v_companysalesum where deliver_date=Year(getdate())"
                            ;

                }

            }
            else
            {
                //个人计划完成图
                if (itype == "total")
                {
                    // The manager id has quotes doubled once, as it sits in literals of a
                    // statement run directly, not through p_page_split.
                    mysql =
                          "select '总计划数' as product_name,isnull(sum(plan_num),'0') as 'deliver_weight' from v_planall where manager_id='" + imanagerid.Replace("'", "''") +
                          "'  union all select '总销售数'as product_name,isnull(sum(deliver_weight),'0') as 'deliver_weight' from v_salesum where datediff(year,convert(varchar(6),deliver_date)+'-01',getdate())=0 and manager_id='" + imanagerid.Replace("'", "''") + "'";
                }

            }


            //判断执行条件是否有数据.
            DataTable dt = new DBConn().getDataSet(mysql).Tables[0];
            // retb is true whenever any row came back; with either total query this always holds.
            if (dt.Rows.Count > 0)
            {
                retb = true;
            }

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                if (dt.Rows[i][0].ToString() != "")
                {
                    // se collects the column 0 labels, skipping blank ones.
                    se = se + "?" + dt.Rows[i][0].ToString();               //se气泡文字
                }
                for (int j = 1; j < dt.Columns.Count; j++)
                {
                    // ev takes row 0's value columns on every pass, not the current row's.
                    ev = ev + "?" + dt.Rows[0][j].ToString();           //ev=横轴信息
                }
            }

            // ev1 lists values column by column and row by row within each column, e.g.
            // ?plan?sales for one value column.
            for (int s = 1; s < dt.Columns.Count; s++)
            {
                for (int u = 0; u < dt.Rows.Count; u++)
                {
                    if (dt.Rows[u][s].ToString() == "")
                    {
                        ev1 += "?0";
                    }
                    else
                    {
                        ev1 = ev1 + "?" + dt.Rows[u][s].ToString();//bar
                    }
                }

            }

            //柱状图集合数
            col = (dt.Columns.Count - 1).ToString();

            chartTitle = txttitle.Trim();
            chartXAxis = txtChartX.Trim();
            chartYAxis = txtChartY.Trim();
            // type 1 turns on 3D; valueflag shows element values with two-decimal axis precision.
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
            // icharttype maps to charttype: 1 to pie (2), 2 to line combo (3), anything else to
            // combo (1).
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
            return retb;
        }
    }
}
