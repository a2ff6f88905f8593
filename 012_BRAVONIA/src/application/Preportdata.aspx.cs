/*
 * Produces a monthly per-customer account report for one manager. Both handlers call
 * p_custominfobymanager with three values: the last day of the chosen month, the last day of the
 * month before, and the manager id. getreportdatabymanager then writes one object per customer
 * plus a closing totals row. getreportbymanager uses the current month and lookupbymanager the
 * month of a supplied date.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using DBUnitity;



namespace BRAVONIA.application
{
    public partial class Preportdata : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // type must be present, or ToString throws; a value matching no case writes nothing.
            string strrequest = Request.QueryString["type"].ToString().Trim();

            switch (strrequest)
            {
                case "getreportbymanager":
                    {
                        this.getreportbymanager();
                        break;
                    }
                case "lookupbymanager":
                    {
                        this.lookupbymanager();
                        break;
                    }

                default:
                    break;
            }
        }

        private static string escapesql(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        //查看客户往来账单
        private void lookupbymanager()
        {


            // lookupbymanager only uses the month and year of lookupdate, so any day in a month
            // gives the same two boundary dates.
            DateTime thismonth = Convert.ToDateTime(Request.QueryString["lookupdate"].ToString().Trim());
            // The second date is the first of the month moved back one day. A day in March sends
            // the last day of March and the last day of February. The yyyy-MM-dd format drops the
            // time of day the helpers carry over.
            string strsql = "exec p_custominfobymanager '" + GetLastDayOfMonth(thismonth).ToString("yyyy-MM-dd") + "','" + GetFirstDayOfMonth(thismonth).AddDays(-1).ToString("yyyy-MM-dd") + "','" + escapesql(Request.QueryString["managerid"].ToString().Trim()) + "'";
            DateTime dt = GetLastDayOfMonth(thismonth);
            this.getreportdatabymanager(dt.ToString("yyyy-MM-dd"), strsql);

        }
        //获取客户往来数据
        private void getreportbymanager()
        {


            //查询数据库
            string strsql = "exec p_custominfobymanager '" + GetLastDayOfMonth().ToString("yyyy-MM-dd") + "','" + GetFirstDayOfMonth().AddDays(-1).ToString("yyyy-MM-dd") + "','" + escapesql(Request.QueryString["managerid"].ToString().Trim()) + "'";
            // getreportbymanager builds the same call from DateTime.Now; this last-day string
            // becomes the response flag.
            DateTime dt = GetLastDayOfMonth();
            this.getreportdatabymanager(dt.ToString("yyyy-MM-dd"), strsql);

        }
        //获取客户往来数据
        private void getreportdatabymanager(string lookdate, string sql)
        {
            //定义返回值
            string strresult = "{flag:\"" + lookdate + "\",returnval:[";
            //前面月欠款
            int ik;
            // getreportdatabymanager writes {flag:'false'} when no rows return. Otherwise the flag
            // carries lookdate in place of true. These eleven sums feed the totals row, one per
            // numeric column.
            double balance1 = 0.00;
            double weight2 = 0.00;
            double balance2 = 0.00;
            double paymoney2 = 0.00;
            double balance3 = 0.00;
            double sumweight1 = 0.00;
            double sumweight2 = 0.00;
            double sumbalance1 = 0.00;
            double sumbalance2 = 0.00;
            double sumpaymoney1 = 0.00;
            double sumpaymoney2 = 0.00;

            //查询数据库
            DataTable dt = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
            if (dt.Rows.Count == 0)
            {
                Response.Write("{flag:'false'}");
                return;
            }
            for (ik = 0; ik < dt.Rows.Count; ik++)
            {
                balance1 = balance1 + Convert.ToDouble(dt.Rows[ik]["lastarrearage_money"].ToString());
                weight2 = weight2 + Convert.ToDouble(dt.Rows[ik]["thismonthweight"].ToString());
                balance2 = balance2 + Convert.ToDouble(dt.Rows[ik]["thismonthbalance"].ToString());
                paymoney2 = paymoney2 + Convert.ToDouble(dt.Rows[ik]["thispaymoney"].ToString());
                balance3 = balance3 + Convert.ToDouble(dt.Rows[ik]["thisarrearage_money"].ToString());
                sumweight1 = sumweight1 + Convert.ToDouble(dt.Rows[ik]["lastsumweight"].ToString());
                sumweight2 = sumweight2 + Convert.ToDouble(dt.Rows[ik]["thissumweight"].ToString());
                sumbalance1 = sumbalance1 + Convert.ToDouble(dt.Rows[ik]["lastsumbalance"].ToString());
                sumbalance2 = sumbalance2 + Convert.ToDouble(dt.Rows[ik]["thissumbalance"].ToString());
                sumpaymoney1 = sumpaymoney1 + Convert.ToDouble(dt.Rows[ik]["lastsumpaymoney"].ToString());
                sumpaymoney2 = sumpaymoney2 + Convert.ToDouble(dt.Rows[ik]["thissumpaymoney"].ToString());
                // data1 is a 1-based row number. The weight columns data4, data8 and data9 are
                // written as returned, money columns through Dictionary.Precision, and only
                // custom_name is escaped.
                strresult = strresult + "{data1:\"" + (ik + 1).ToString() + "\",";
                strresult = strresult + "data2:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[ik]["custom_name"].ToString()) + "\",";
                strresult = strresult + "data3:\"" + Dictionary.Precision(dt.Rows[ik]["lastarrearage_money"].ToString()) + "\",";
                strresult = strresult + "data4:\"" + dt.Rows[ik]["thismonthweight"].ToString() + "\",";
                strresult = strresult + "data5:\"" + Dictionary.Precision(dt.Rows[ik]["thismonthbalance"].ToString()) + "\",";
                strresult = strresult + "data6:\"" + Dictionary.Precision(dt.Rows[ik]["thispaymoney"].ToString()) + "\",";
                strresult = strresult + "data7:\"" + Dictionary.Precision(dt.Rows[ik]["thisarrearage_money"].ToString()) + "\",";

                strresult = strresult + "data8:\"" + dt.Rows[ik]["lastsumweight"].ToString() + "\",";
                strresult = strresult + "data9:\"" + dt.Rows[ik]["thissumweight"].ToString() + "\",";
                strresult = strresult + "data10:\"" + Dictionary.Precision(dt.Rows[ik]["lastsumbalance"].ToString()) + "\",";
                strresult = strresult + "data11:\"" + Dictionary.Precision(dt.Rows[ik]["thissumbalance"].ToString()) + "\",";
                strresult = strresult + "data12:\"" + Dictionary.Precision(dt.Rows[ik]["lastsumpaymoney"].ToString()) + "\",";
                strresult = strresult + "data13:\"" + Dictionary.Precision(dt.Rows[ik]["thissumpaymoney"].ToString()) + "\"";

                strresult = strresult + "},";
            }
            // After the loop ik equals the row count, so with three customers the totals row is
            // numbered 4 and labelled 合计. Its weight totals do pass through Dictionary.Precision.
            strresult = strresult + "{data1:\"" + (ik + 1).ToString() + "\",";
            strresult = strresult + "data2:\"合计\",";
            strresult = strresult + "data3:\"" + Dictionary.Precision(balance1.ToString()) + "\",";
            strresult = strresult + "data4:\"" + Dictionary.Precision(weight2.ToString()) + "\",";
            strresult = strresult + "data5:\"" + Dictionary.Precision(balance2.ToString()) + "\",";
            strresult = strresult + "data6:\"" + Dictionary.Precision(paymoney2.ToString()) + "\",";
            strresult = strresult + "data7:\"" + Dictionary.Precision(balance3.ToString()) + "\",";
            strresult = strresult + "data8:\"" + Dictionary.Precision(sumweight1.ToString()) + "\",";
            strresult = strresult + "data9:\"" + Dictionary.Precision(sumweight2.ToString()) + "\",";
            strresult = strresult + "data10:\"" + Dictionary.Precision(sumbalance1.ToString()) + "\",";
            strresult = strresult + "data11:\"" + Dictionary.Precision(sumbalance2.ToString()) + "\",";
            strresult = strresult + "data12:\"" + Dictionary.Precision(sumpaymoney1.ToString()) + "\",";
            strresult = strresult + "data13:\"" + Dictionary.Precision(sumpaymoney2.ToString()) + "\"";

            strresult = strresult + "},";
            // Every row, the totals row included, ended with a comma; trimming the last keeps the
            // array well formed.
            strresult = strresult.TrimEnd(',');
            strresult = strresult + "]}";
            Response.Write(strresult);

        }

        /// <summary>
        /// These overloads apply the helpers to DateTime.Now, time of day included.
        /// </summary>
        public static DateTime GetFirstDayOfMonth()
        {

            return GetFirstDayOfMonth(DateTime.Now);
        }
        public static DateTime GetLastDayOfMonth()
        {

            return GetLastDayOfMonth(DateTime.Now);
        }

        //得到第一天
        public static DateTime GetFirstDayOfMonth(DateTime someday)
        {
            // Moves back Day - 1 days and keeps the time: day 17 becomes day 1 via AddDays(-16).
            return someday.AddDays(1 - someday.Day);
        }
        //得到最后一天
        public static DateTime GetLastDayOfMonth(DateTime someday)
        {
            // DaysInMonth covers leap years. For day 17 of a 30-day month this adds 13 days,
            // reaching day 30.
            int dayCount = System.DateTime.DaysInMonth(someday.Year, someday.Month);
            return someday.AddDays(dayCount - someday.Day);
        }
    }
}
