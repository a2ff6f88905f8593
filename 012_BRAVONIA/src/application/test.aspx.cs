/*
 * Writes a per-customer monthly report for business managers as an array literal of data1 to
 * data13 objects. It runs the stored procedure p_custominfobymanager with this month's last day
 * and the previous month's last day. Money columns are formatted to two decimals; weights and
 * names are written as returned. When the procedure returns no rows, the body is {flag:'false'}
 * instead.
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
using System.Data.SqlClient;
using DBUnitity;


namespace BRAVONIA.application
{
    /// <summary>
    /// Ajax test
    /// </summary>
    public class test : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // Runs on every request and needs no query parameters.
            getreportbymanager();
         
        }

        #region 业务经理写实报表
        private void getreportbymanager()
        {
            string sql = "";
            // The procedure gets the last day of the current month, then the day before this
            // month's first day, which is the last day of the previous month, then 1. Both dates
            // are written as yyyy-MM-dd.
            sql = "exec p_custominfobymanager '" + GetLastDayOfMonth().ToString("yyyy-MM-dd") + "','" + (GetFirstDayOfMonth().AddDays(-1)).ToString("yyyy-MM-dd") + "',1";
            getreportdatabymanager(sql);
        }

        private void getreportdatabymanager(string sql)
        {
            string sReturnVal = "[";
            int i = 0;
            DataTable dt = SQLHelper.Query(SQLHelper.txtConnectionString, sql).Tables[0];
            if (dt.Rows.Count == 0)
            {
                //不存在
                Response.Write("{flag:'false'}");
            }
            else
            {
                while (i < dt.Rows.Count)
                {
                    // Values are inserted between double quotes without escaping.
                    sReturnVal += "{data1:\"" + dt.Rows[i]["custom_id"].ToString() + "\",";
                    sReturnVal += "data2:\"" + dt.Rows[i]["custom_name"].ToString() + "\",";
                    sReturnVal += "data3:\"" + Precision(dt.Rows[i]["lastarrearage_money"].ToString()) + "\",";
                    sReturnVal += "data4:\"" + dt.Rows[i]["thismonthweight"].ToString() + "\",";
                    sReturnVal += "data5:\"" + Precision(dt.Rows[i]["thismonthbalance"].ToString()) + "\",";
                    sReturnVal += "data6:\"" + Precision(dt.Rows[i]["thispaymoney"].ToString()) + "\",";
                    sReturnVal += "data7:\"" + Precision(dt.Rows[i]["thisarrearage_money"].ToString()) + "\",";
                    sReturnVal += "data8:\"" + dt.Rows[i]["lastsumweight"].ToString() + "\",";
                    sReturnVal += "data9:\"" + dt.Rows[i]["thissumweight"].ToString() + "\",";
                    sReturnVal += "data10:\"" + Precision(dt.Rows[i]["lastsumbalance"].ToString()) + "\",";
                    sReturnVal += "data11:\"" + Precision(dt.Rows[i]["thissumbalance"].ToString()) + "\",";
                    sReturnVal += "data12:\"" + Precision(dt.Rows[i]["lastsumpaymoney"].ToString()) + "\",";
                    sReturnVal += "data13:\"" + Precision(dt.Rows[i]["thissumpaymoney"].ToString()) + "\"";
                    sReturnVal += "},";

                    i++;
                }
                // Drops the comma after the last object before closing the array.
                sReturnVal = sReturnVal.TrimEnd(',');
                sReturnVal += "]";
                Response.Write(sReturnVal);
            }

        }


        /// <summary>
        /// 获取某月的第一天
        /// </summary>
        /// <returns></returns>
        public static DateTime GetFirstDayOfMonth()
        {
            DateTime someday = DateTime.Now;
            return GetFirstDayOfMonth(someday);
        }

        /// <summary>
        /// 获取某月的最后一天
        /// </summary>
        /// <returns></returns>
        public static DateTime GetLastDayOfMonth()
        {
            DateTime someday = DateTime.Now;
            return GetLastDayOfMonth(someday);
        }

        /// <summary>
        /// 获取某月的第一天
        /// </summary>
        /// <returns></returns>
        public static DateTime GetFirstDayOfMonth(DateTime someday)
        {
            int days = DateTime.DaysInMonth(someday.Year, someday.Month);
            // Steps back Day minus one days and keeps the time of day. For example, the 17th plus
            // (1 - 17) days gives the 1st.
            DateTime firstDay = someday.AddDays(1 - someday.Day);
            return firstDay;
        }

        /// <summary>
        /// 获取某月的最后一天
        /// </summary>
        /// <returns></returns>
        public static DateTime GetLastDayOfMonth(DateTime someday)
        {
            int days = DateTime.DaysInMonth(someday.Year, someday.Month);
            // Steps forward to the month's length. In a 30-day month, the 17th plus (30 - 17) days
            // gives the 30th. The time of day is kept.
            DateTime lastDay = someday.AddDays(days - someday.Day);
            return lastDay;
        }


        private string Precision(string number)
        {
            string returnval = "";
            try
            {
                // Parses the value as decimal and formats it with exactly two decimals, so "3"
                // becomes "3.00" and "1.5" becomes "1.50". Text that does not parse, such as an
                // empty string, is returned unchanged.
                returnval = Convert.ToDecimal(number.Trim()).ToString("0.00");
            }
            catch
            {
                returnval = number;
            }

            return returnval;
        }
        #endregion

    }



}
