/*
 * Draws a delivered-weight comparison by year and product as a JPG image and places it in the
 * chartdiv element. Page_Load resets the private fields, then InitDate queries deliveries between
 * the begin and end parameters. InitDate builds a table with one row per year and one column per
 * product and flattens it into the ?-separated strings se, ev and ev1, plus the product count col.
 * Only when that table has a year row does ceatechart run: it configures the chart, clears old
 * temp images and calls getRandomData, which splits those strings back into one series per
 * product.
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
using System.IO;
using DBUnitity;
using dotnetCHARTING;

namespace BRAVONIA.pages
{
    public partial class comptimechart : System.Web.UI.Page
    {
        /// <summary>
        /// Year labels as ?-separated text with a leading ?, filled by InitDate and split in
        /// getRandomData. Index 0 of every split is the empty text before the first ?.
        /// </summary>
        private string se = "";
        /// <summary>
        /// Holds the product names once for every year row, so its entry count divided by col gives
        /// the year count.
        /// </summary>
        private string ev = ""; //量化标题
        /// <summary>
        /// Weights in column-major order: all years of the first product, then all years of the
        /// next product.
        /// </summary>
        private string ev1 = ""; //量化数据
        private string col = ""; //产品分类数量
        private string chart3D = ""; //3D图
        private string chartTitle = ""; //大标题
        private string chartXAxis = ""; //横坐标
        private string chartYAxis = ""; //纵坐标
        private string showvalue = "";
        /// <summary>
        /// ceatechart acts only on the values "1", "2" and "3". InitDate rewrites this field from
        /// its icharttype argument.
        /// </summary>
        private string charttype = "1"; //图例类型
        private string itype = string.Empty; //产品对比方式
        private string imanagerid = string.Empty;
        protected void Page_Load(object sender, EventArgs e)
        {
            // The fields are reset at each load so the ?-strings start empty before InitDate
            // appends to them.
            se = "";
            ev = "";
            ev1 = "";
            col = "";
            chart3D = "";
            chartTitle = "";
            chartXAxis = "";
            chartYAxis = "";
            showvalue = "";
            this.charttype = "0";
            
            // The type and mid parameters must both be in the request, since a missing one throws
            // on ToString. Only the type "comptime" builds a query.
            this.itype = Request.Params["type"].ToString();

            if (this.itype == "comptime")
            {
                // InitDate maps this value once more: "2" becomes "3", so a comptime chart is
                // drawn as a combo chart with area series, and any other type ends as "1".
                charttype = "2";
            }

            this.imanagerid = Request.Params["mid"].ToString();

            string txtTitle = "销售同期对比表";
            string txtX = "时间";
            string txtY = "单位：吨";

            // Passing "0" and false leaves 3D and value labels off.
            bool ff = this.InitDate("0", txtTitle, txtX, txtY, charttype, false);

            // InitDate returns true only when the table has at least one year row below the
            // product-name row. Otherwise no chart and no image are produced.
            if (ff)
            {
                ceatechart();
            }
        }

        /// <summary>
        /// Reads the fields set by InitDate, so it must run after InitDate. The output is a 480 by
        /// 350 JPG, and that size matches the style written on the img tag.
        /// </summary>
        private void ceatechart()
        {
            Chart chart1 = new Chart();
            if (this.chartTitle != "")
                chart1.Title = this.chartTitle;

            //横坐标名称
            if (this.chartXAxis != "")
                chart1.XAxis.Label.Text = this.chartXAxis;
            if (this.chartYAxis != "")
                chart1.YAxis.Label.Text = this.chartYAxis;

            //图类型
            if (this.charttype == "1")
            {
                chart1.Type = ChartType.Combo;
            }
            else if (this.charttype == "2")
            {
                chart1.Type = ChartType.Pie;
            }
            else if (this.charttype == "3")
            {
                chart1.Type = ChartType.Combo;
                chart1.DefaultSeries.Type = SeriesType.Area;
            }
            chart1.Width = 480;
            chart1.Height = 350;

            //升成图片
            chart1.TempDirectory = Server.MapPath(@"..//application//temp");
            // The temp folder is resolved relative to this page, and Directory.GetFiles throws if
            // it is missing.
            string[] files = System.IO.Directory.GetFiles(chart1.TempDirectory);
            foreach (string f in files)
            {
                // A file that cannot be checked or deleted is skipped, so cleanup does not stop
                // the chart from being drawn.
                try
                {
                    // Images of the last hour may still be fetched by the pages that named them.
                    if (System.IO.File.Exists(f) && System.IO.File.GetLastWriteTime(f) < DateTime.Now.AddHours(-1))
                    {
                        System.IO.File.Delete(f); //删除指定文件
                    }
                }
                catch (Exception)
                {
                }
            }

            if (this.chart3D == "true")
            {
                chart1.Use3D = true;
            }

            if (this.showvalue == "1")
            {
                chart1.YAxis.NumberPrecision = 2;
                chart1.DefaultElement.ShowValue = true;
            }

            chart1.TitleBox.Label.Font = new System.Drawing.Font("Arial", 12, System.Drawing.FontStyle.Bold);
            chart1.TitleBox.Label.Color = System.Drawing.Color.FromArgb(53, 50, 111);
            chart1.TitleBox.ClearColors();
            chart1.Debug = false;
            chart1.Mentor = false;
            chart1.LegendBox.Template = "%icon %name";
            chart1.ImageFormat = ImageFormat.Jpg;
            // getRandomData divides by col, so at least one product must exist.
            chart1.SeriesCollection.Add(this.getRandomData());
            try
            {
                // A GUID in N form gives a name of 32 hex digits, so images from parallel requests
                // do not overwrite each other.
                string _newChartFileName = Guid.NewGuid().ToString("N");
                string _style = string.Empty;

                _style = @"style='width:480px;height:350px;'";
                // The image is saved into the same temp folder that the cleanup above reads, and
                // the img tag uses the matching relative URL. Any failure in this block leaves
                // chartdiv empty.
                chart1.GetChartBitmap().Save(Server.MapPath(@"..//application//temp//" + _newChartFileName + ".jpg"));
                chartdiv.InnerHtml = "<img src='../application/temp/" + _newChartFileName + ".jpg' " + _style + ">";
            }
            catch (Exception)
            {
            }



        }

        private SeriesCollection getRandomData()
        {
            SeriesCollection SC = new SeriesCollection();

            //row数量
            long row = (long)((this.ev.Split(System.Convert.ToChar("?")).Length - 1) / System.Convert.ToInt64(this.col));
            long index = 0;


            for (int m = 1; m <= System.Convert.ToInt64(this.col); m++)
            {
                Series s = new Series();
                // The first col entries of ev are the product names in column order, so series m
                // is product m.
                s.Name = ev.Split(System.Convert.ToChar("?"))[m].ToString();

                for (int n = 1; n <= row; n++)
                {
                    Element e = new Element();
                    e.Name = se.Split(System.Convert.ToChar("?"))[n].ToString();

                    index++;
                    // index keeps counting across series, which matches the column-major order of
                    // ev1. In the example above, product A takes entries 1 to 3 and product B
                    // takes entries 4 to 6.
                    e.YValue = System.Convert.ToDouble(ev1.Split(System.Convert.ToChar("?"))[index]);

                    s.Elements.Add(e);
                }

                SC.Add(s);
            }

            //设置图例颜色
            SC = new application.dotnetCHARTINGManagement().SetSeriesColor(SC);

            return SC;
        }

        /// <summary>
        /// Fills the chart data and label fields and returns whether any year row exists. For any
        /// type other than comptime the SQL stays empty and the table has no rows. In that case col
        /// becomes -1 and false is returned.
        /// </summary>
        private bool InitDate(string type, string txttitle, string txtChartX, string txtChartY, string icharttype, bool valueflag)
        {
            bool isLoop = false;
            string sql = string.Empty;
            string begintime = string.Empty;
            string endtime = string.Empty;
            DataTable dtdb;
            if (itype == "comptime")
            {
                begintime = this.Request.Params["begin"].ToString();
                endtime = this.Request.Params["end"].ToString();
                if (begintime == endtime)
                {
                    // A begin and end of "0" both mean today. Any other equal pair selects that
                    // single day.
                    if (begintime == "0")
                    {
                        begintime = DateTime.Now.ToString("yyyy-MM-dd");
                        endtime = begintime;
                    }
                    // A datediff by day equal to 0 keeps only deliveries on that calendar day.
                    // Weights are summed per product and per delivery year.
                    sql = " select  d.product_name,sum(a.deliver_weight) as deliver_weight,year(c.deliver_date) as deliver_date " +
                            " from deliverdetail a " +
                            " left outer join orderdetail b on a.orderdetail_id=b.orderdetail_id " +
                            " left join deliverlist c on a.deliver_id=c.deliver_id " +
                            " left outer join product d on b.product_id=d.product_id" +
                            " where datediff(day,c.deliver_date,'" + begintime.Replace("'", "''") + "')=0 " +
                            " group by d.product_name, year(c.deliver_date) order by  year(c.deliver_date)";
                }
                else
                {
                    // The two datediff tests keep deliveries from the begin day through the end
                    // day inclusive, ignoring the time of day.
                    sql = " select  d.product_name,sum(a.deliver_weight) as deliver_weight,year(c.deliver_date) as deliver_date " +
                            " from deliverdetail a " +
                            " left outer join orderdetail b on a.orderdetail_id=b.orderdetail_id " +
                            " left join deliverlist c on a.deliver_id=c.deliver_id " +
                            " left outer join product d on b.product_id=d.product_id" +
                            " where datediff(day,c.deliver_date,'" + begintime.Replace("'", "''") + "')<=0 " +
                            " and datediff(day,c.deliver_date,'" + endtime.Replace("'", "''") + "')>=0 " +
                            " group by d.product_name,year(c.deliver_date) order by  year(c.deliver_date)";
                }
            }
            DataTable result = new DataTable();
            if (this.itype == "comptime")
            {
                int begindate;
                int enddate;
                //dt中存放产品名称
                DataTable dtName = new DBUnitity.DBConn().getDataSet("select product_id ,product_name from product where product_delete=0").Tables[0];
                //dtdb中存放查询数据库的数据
                dtdb = new DBUnitity.DBConn().getDataSet(sql).Tables[0];
                // Column 0 holds the year, followed by one column per non-deleted product. Product
                // names must be distinct, because DataTable rejects a duplicate column name.
                result.Columns.Add("statitics_year");
                //datatble添加列,
                foreach (DataRow drname in dtName.Rows)
                {
                    result.Columns.Add(drname["product_name"].ToString());
                }
                DataRow drs;
                DataRow drsname;
                drsname = result.NewRow();
                // Row 0 repeats the product names under their own columns. Later steps take the
                // series names from this row.
                drsname["statitics_year"] = "";
                foreach (DataRow drname in dtName.Rows)
                {
                    drsname[drname["product_name"].ToString()] = drname["product_name"].ToString();
                }
                result.Rows.Add(drsname);
                // Both begin and end must start with a four-digit year. One row is made for each
                // year from begin to end, and an end year before the begin year yields no year
                // rows.
                begindate = Convert.ToInt32(begintime.Substring(0, 4));
                enddate = Convert.ToInt32(endtime.Substring(0, 4));
                for (int j = begindate; j <= enddate; j++)
                {
                    drs = result.NewRow();
                    drs["statitics_year"] = j;
                    foreach (DataRow drname in dtName.Rows)
                    {
                        bool check = false;
                        foreach (DataRow drdb in dtdb.Rows)
                        {
                            // A product with no delivery in a year gets "0", so each year row has
                            // a value for every product.
                            if ((drname["product_name"].ToString() == drdb["product_name"].ToString() && j.ToString() == drdb["deliver_date"].ToString()))
                            {
                                drs[drname["product_name"].ToString()] = drdb["deliver_weight"].ToString();
                                check = true;
                            }
                        }
                        if (!check)
                        {
                            drs[drname["product_name"].ToString()] = "0";
                        }
                    }
                    result.Rows.Add(drs);
                }
            }
            else if (sql != string.Empty)
            {
                result = new DBUnitity.DBConn().getDataSet(sql).Tables[0];
            }

            // More than one row means there is at least one year row besides the name row.
            if (result.Rows.Count > 1)
            {
                isLoop = true;
            }

            //行数
            for (int m = 1; m < result.Rows.Count; m++)
            {
                // Row 0 is the name row and is skipped. Year cells are never empty here, so se
                // gets one entry per year.
                if (result.Rows[m][0].ToString() != "")
                {
                    se = se + "?" + result.Rows[m][0].ToString();
                }

                //预备量化的列内容
                for (int n = 1; n < result.Columns.Count; n++)
                {
                    // The names in row 0 are appended again for every year row, so ev ends up with
                    // years times products entries.
                    ev = ev + "?" + result.Rows[0][n];
                }
            }

            //遍历所有属性列
            for (int m = 1; m < result.Columns.Count; m++)
            {
                for (int n = 1; n < result.Rows.Count; n++)
                {
                    // Empty cells count as 0. Values are added column by column, so all years of
                    // one product sit next to each other.
                    if (result.Rows[n][m].ToString() == "")
                    {
                        ev1 = ev1 + "?" + 0;
                    }
                    else
                    {
                        ev1 = ev1 + "?" + result.Rows[n][m].ToString();
                    }
                }
            }

            //col指产品数量
            col = (result.Columns.Count - 1).ToString();

            //表名
            this.chartTitle = txttitle.Trim();
            this.chartXAxis = txtChartX.Trim();
            this.chartYAxis = txtChartY.Trim();

            // A type of "1" would turn on 3D; this page passes "0".
            if (type == "1")
                chart3D = "true";
            else
                chart3D = "false";

            if (valueflag == true)
                showvalue = "1";
            else
                showvalue = "0";

            // Maps the caller's code to the type ceatechart reads: 1 becomes 2 (pie), 2 becomes 3
            // (area combo), and anything else becomes 1 (combo).
            if (icharttype == "1")
                charttype = "2";
            else if (icharttype == "2")
                charttype = "3";
            else
                charttype = "1";
            return isLoop;
        }



    }
}
