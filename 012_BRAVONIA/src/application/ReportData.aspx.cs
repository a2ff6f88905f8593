/*
 * Serves AJAX requests for a customer arrears report grouped by account manager, choosing the
 * action from the type query parameter. Both report actions turn a month into a call of the stored
 * procedure p_custominfobymanager, passing the month's last day and the last day of the month
 * before, and hand that call text to getreportdatabymanager. That method wraps the call in
 * p_page_split with the page and rows parameters. It reads the page rows and the total record
 * count from the returned tables and writes grid XML ending in a totals row. The static date
 * helpers do the month arithmetic for both actions.
 */
using System;
using System.Data;
using System.Security;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using e = dotnetCHARTING;
using System.Data.SqlClient;
using DBUnitity;
namespace BRAVONIA.application
{
    public class ReportData : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // An unrecognised type matches no case, so the response is left empty.
            string type = Request.QueryString["type"].ToString().Trim();
            switch (type)
            {
                case "getManager"://获取所属客户经理
                    getManager();
                    break;

                case "getreportbymanager"://客户欠款报表---所有月份
                    getreportbymanager();
                    break;
                //条件查询客户欠款报表
                case "lookupbymanager":
                    lookupbymanager();
                    break;
                    
                
               
               
            }
           

          
          
        }

        //条件查询客户欠款报表
        private void lookupbymanager()
        {
            // Only the month of lookupdate matters, because the yyyy-MM-dd format drops the time
            // of day that the date helpers keep. If managerid isn't an integer, TryParse leaves it
            // at 0 and 0 is passed to the procedure.
            DateTime curr = Convert.ToDateTime(Request.QueryString["lookupdate"].ToString().Trim());
            int managerid;
            int.TryParse(Request.QueryString["managerid"].ToString().Trim(), out managerid);
            // The date literals use doubled quotes because this whole text is later placed inside
            // a quoted literal of the p_page_split call, where each '' reads as one quote. For any
            // day in a month, the first argument is that month's last day. The second is the last
            // day of the previous month, found by stepping one day back from the first.
            string thismonth = "exec p_custominfobymanager ''" + GetLastDayOfMonth(curr).ToString("yyyy-MM-dd") + "'',''" + GetFirstDayOfMonth(curr).AddDays(-1).ToString("yyyy-MM-dd") + "'',"+managerid+"";
            this.getreportdatabymanager(thismonth);
        }
         //按月获取客户欠款报表
        private void getreportbymanager()
        {
            int managerid;
            int.TryParse(Request.QueryString["managerid"].ToString().Trim(), out managerid);
            // Same call as lookupbymanager, but for the month containing the server's current
            // date.
            string thismonth = "exec p_custominfobymanager ''" + GetLastDayOfMonth().ToString("yyyy-MM-dd") + "'',''" + GetFirstDayOfMonth().AddDays(-1).ToString("yyyy-MM-dd") + "'',"+managerid+"";
            this.getreportdatabymanager(thismonth);
        }

        //获取客户经理数据 填充下拉列表
        private void getManager()
        {
            // The text from Dictionary.GetManager is written as is, with no content type set here.
            Response.Write(Dictionary.GetManager());
        }



        //sql 语句  客户欠款报表-------按月
        private void getreportdatabymanager(string sql)
        {
            // Expects sql to be procedure-call text already escaped for embedding in a quoted
            // literal. p_page_split must return at least three tables: table 1 holds the rows for
            // the requested page, and table 2 holds the total record count in its first cell;
            // table 0 isn't read here.
            String result = string.Empty;
            Response.ContentType = "text/XML";
            // Placeholder grid for an empty page: one row with id 0 and 13 cells, matching the 13
            // cells of a data row.
            string noresultxml = "<?xml version=\"1.0\" encoding=\"UTF-8\"?><rows>"
                                  + "<row id=\"0\">"
                                  + "<cell>0</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell>"
                                  + "<cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell>"
                                  + "</row>"
                                  + "</rows>";
            int i = 0;
            string page = Request.Params["page"].ToString();
            string rows = Request.Params["rows"].ToString();
            // Page and rows are quote-doubled so they stay inside their literals; sql is inserted
            // as given and relies on its own doubled quotes.
            string sqlstr = "exec p_page_split '" + sql + "','" + page.Replace("'", "''") + "','" + rows.Replace("'", "''") + "'";
            DataSet ds = SQLHelper.Query(SQLHelper.txtConnectionString, sqlstr);
            DataTable dt = ds.Tables[1];
            if (dt.Rows.Count == 0)
            {
                Response.Write(noresultxml);
            }
            else
            {
                result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?> ";
                result = result + "<rows><page>" + page + "</page><total>";
                // The total element gets whatever Dictionary.getpage returns for the record count
                // and page size, so rows must be an integer or Convert.ToInt32 throws.
                result = result + Dictionary.getpage(Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()), Convert.ToInt32(rows)) + "</total><records>";
                result = result + ds.Tables[2].Rows[0][0].ToString() + "</records>";

                // Eleven running sums, one per numeric column, are filled only from the rows of
                // this page, so the totals row covers the current page, not every record.
                double __lastarrearage_money = 0.00;
                double __thismonthweight = 0.00;
                double __thismonthbalance = 0.00;
                double __thispaymoney = 0.00;
                double __thisarrearage_money = 0.00;

                double __lastsumweight = 0.00;
                double __thissumweight = 0.00;
                double __lastsumbalance = 0.00;
                double __thissumbalance = 0.00;
                double __lastsumpaymoney = 0.00;
                double __thissumpaymoney = 0.00;
                while (i < dt.Rows.Count)
                {
                    __lastarrearage_money = __lastarrearage_money + Convert.ToDouble(dt.Rows[i]["lastarrearage_money"].ToString());
                    __thismonthweight = __thismonthweight + Convert.ToDouble(dt.Rows[i]["thismonthweight"].ToString());
                    __thismonthbalance = __thismonthbalance + Convert.ToDouble(dt.Rows[i]["thismonthbalance"].ToString());
                    __thispaymoney = __thispaymoney + Convert.ToDouble(dt.Rows[i]["thispaymoney"].ToString());
                    __thisarrearage_money = __thisarrearage_money + Convert.ToDouble(dt.Rows[i]["thisarrearage_money"].ToString());

                    __lastsumweight = __lastsumweight + Convert.ToDouble(dt.Rows[i]["lastsumweight"].ToString());
                    __thissumweight = __thissumweight + Convert.ToDouble(dt.Rows[i]["thissumweight"].ToString());
                    __lastsumbalance = __lastsumbalance + Convert.ToDouble(dt.Rows[i]["lastsumbalance"].ToString());
                    __thissumbalance = __thissumbalance + Convert.ToDouble(dt.Rows[i]["thissumbalance"].ToString());
                    __lastsumpaymoney = __lastsumpaymoney + Convert.ToDouble(dt.Rows[i]["lastsumpaymoney"].ToString());
                    __thissumpaymoney = __thissumpaymoney + Convert.ToDouble(dt.Rows[i]["thissumpaymoney"].ToString());
                    result = result + "<row id=\"" + dt.Rows[i]["custom_id"].ToString() + "\">";
                    // The first cell is a running number that restarts at 1 on every page.
                    result = result + "<cell>" + (i + 1).ToString() + "</cell>";
                    result = result + "<cell>" + SecurityElement.Escape(dt.Rows[i]["custom_name"].ToString()) + "</cell>";

                    result = result + "<cell>" + Dictionary.Precision(dt.Rows[i]["lastarrearage_money"].ToString()) + "</cell>";
                    // Weight columns are written as returned, while money columns go through
                    // Dictionary.Precision.
                    result = result + "<cell>" + dt.Rows[i]["thismonthweight"].ToString() + "</cell>";
                    result = result + "<cell>" + Dictionary.Precision(dt.Rows[i]["thismonthbalance"].ToString()) + "</cell>";
                    result = result + "<cell>" + Dictionary.Precision(dt.Rows[i]["thispaymoney"].ToString()) + "</cell>";
                    result = result + "<cell>" + Dictionary.Precision(dt.Rows[i]["thisarrearage_money"].ToString()) + "</cell>";

                    result = result + "<cell>" + dt.Rows[i]["lastsumweight"].ToString() + "</cell>";
                    result = result + "<cell>" + dt.Rows[i]["thissumweight"].ToString() + "</cell>";
                    result = result + "<cell>" + Dictionary.Precision(dt.Rows[i]["lastsumbalance"].ToString()) + "</cell>";
                    result = result + "<cell>" + Dictionary.Precision(dt.Rows[i]["thissumbalance"].ToString()) + "</cell>";
                    result = result + "<cell>" + Dictionary.Precision(dt.Rows[i]["lastsumpaymoney"].ToString()) + "</cell>";
                    result = result + "<cell>" + Dictionary.Precision(dt.Rows[i]["thissumpaymoney"].ToString()) + "</cell>";
                    result = result + "</row>";
                    i++;
                }
                //获取总和的行
                result = result + "<row id=\"-1 \">";
                // After the loop i equals the row count, so the totals row is numbered one past
                // the last data row; with 3 rows it gets 4.
                result = result + "<cell>" + (i + 1).ToString() + "</cell>";
                result = result + "<cell>合计</cell>";
                result = result + "<cell>" + Dictionary.Precision(__lastarrearage_money.ToString()) + "</cell>";
                // In this row the weight sums also pass through Dictionary.Precision, unlike the
                // weight cells of the data rows.
                result = result + "<cell>" + Dictionary.Precision(__thismonthweight.ToString()) + "</cell>";
                result = result + "<cell>" + Dictionary.Precision(__thismonthbalance.ToString()) + "</cell>";
                result = result + "<cell>" + Dictionary.Precision(__thispaymoney.ToString()) + "</cell>";
                result = result + "<cell>" + Dictionary.Precision(__thisarrearage_money.ToString()) + "</cell>";
                result = result + "<cell>" + Dictionary.Precision(__lastsumweight.ToString()) + "</cell>";
                result = result + "<cell>" + Dictionary.Precision(__thissumweight.ToString()) + "</cell>";
                result = result + "<cell>" + Dictionary.Precision(__lastsumbalance.ToString()) + "</cell>";
                result = result + "<cell>" + Dictionary.Precision(__thissumbalance.ToString()) + "</cell>";
                result = result + "<cell>" + Dictionary.Precision(__lastsumpaymoney.ToString()) + "</cell>";
                result = result + "<cell>" + Dictionary.Precision(__thissumpaymoney.ToString()) + "</cell>";
                result = result + "</row>";
                result = result + "</rows>";
                Response.Write(result);
            }
        }



        //得到当前日期的月初第一天
        public static DateTime GetFirstDayOfMonth()
        {
            // Uses the server's local clock.
            return GetFirstDayOfMonth(System.DateTime.Now);
        }
        //得到当前日期的月尾的最后一天
        public static DateTime GetLastDayOfMonth()
        {
            return GetLastDayOfMonth(System.DateTime.Now);
        }
        //指定日期的月初第一天
        public static DateTime GetFirstDayOfMonth(DateTime someday)
        {
            // Steps back Day - 1 days and keeps the time of day; for day 15 that is AddDays(-14),
            // which lands on day 1.
            return someday.AddDays(1 - someday.Day);
        }
        //指定日期的月尾的最后一天
        public static DateTime GetLastDayOfMonth(DateTime someday)
        {
            int days = DateTime.DaysInMonth(someday.Year, someday.Month);
            // Steps forward to the month's last day and keeps the time of day; day 10 of a 30-day
            // month gives AddDays(20), landing on day 30.
            return someday.AddDays(days - someday.Day);
        }
        
    }

}
