/*
 * Returns the sales and arrears rows recorded on one day as grid JSON when type is get1, followed
 * by a totals row; any other type writes nothing. Each row pairs that day's balance with the
 * customer's arrears from the latest earlier record and with the day's payments, per customer and
 * manager.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using DBUnitity;

namespace BRAVONIA.application
{
    public class saledailyreport : System.Web.UI.Page
    {
        protected System.Web.UI.HtmlControls.HtmlForm form1;

        protected void Page_Load(object sender, EventArgs e)
        {
            switch (Request.QueryString["type"])
            { 
                case "get1":
                    GetDeliverList(Request.QueryString["strdate"].ToString());
                    break;
                default:
                    break;
            }
            
            
            Response.End();
        }

        private void GetDeliverList(string strdate)
        {
            // Doubling quotes keeps strdate inside the three literals it is placed in below.
            strdate = strdate.Replace("'", "''");

            string sql = "select arrearage_id,c.custom_name,weight,balance,isnull((select top 1 arrearage_money from HistoryArrearage b where recorddate < '" + strdate + "' and b.custom_id = a.custom_id and b.manager_id = a.manager_id order by recorddate desc),0.00) as _arrearage,isnull ((select sum (payment_money) from PayMent where payment_date='" + strdate + "' and custom_id=a.custom_id and manager_id =a.manager_id),0.00) as payment,arrearage_money from HistoryArrearage a, Custom c where datediff(day,recorddate,'" + strdate + "')=0 and c.custom_id = a.custom_id";

            DBConn dbconn = new DBConn();

            DataSet ds = dbconn.getDataSet(sql);

            // page and total are fixed at 1 and 2, and records is the row count; every row of the
            // day is returned with no paging.
            String result = "{\"page\":\"1\",\"total\":2,\"records\":\""
                            + ds.Tables[0].Rows.Count.ToString()
                            + "\",\"rows\":[";

            int rows = 0;

            double __arrearage = 0.00;
            double __weight = 0.00;
            double __balance = 0.00;
            double __payment = 0.00;
            double __arrearage_money = 0.00;
            

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                __arrearage = __arrearage + Convert.ToDouble(dr["_arrearage"].ToString());
                __weight = __weight + Convert.ToDouble(dr["weight"].ToString());
                __balance = __balance + Convert.ToDouble(dr["balance"].ToString());
                __payment = __payment + Convert.ToDouble(dr["payment"].ToString());
                __arrearage_money = __arrearage_money + Convert.ToDouble(dr["arrearage_money"].ToString());

                // A comma goes before every row except the first.
                if (rows > 0)
                {
                    result = result + ",";
                }

                // Each row has 8 cells, the last an empty string; the totals row below keeps the
                // same count.
                result = result + "{\"id\":\"" + dr["arrearage_id"] + "\",\"cell\":[\"" + dr["arrearage_id"] + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_name"].ToString()) + "\",\"" + Dictionary.Precision(dr["_arrearage"].ToString()) + "\",\"" + dr["weight"] + "\",\"" + Dictionary.Precision(dr["balance"].ToString()) + "\",\"" + Dictionary.Precision(dr["payment"].ToString()) + "\",\"" + Dictionary.Precision(dr["arrearage_money"].ToString()) + "\",\"\"]}";

                rows = rows + 1;
            }

            // Separates the totals row from the data rows; with no rows the array holds only the
            // totals row, all zeros.
            if (rows > 0)
            { 
                result = result + ","; 
            }

            result = result + "{\"id\":\"-1\",\"cell\":[";

            result = result + "\"-1\",\"合计\",";

            // Here the weight total is formatted by Dictionary.Precision, while data-row weights
            // are written raw.
            result = result + "\"" + Dictionary.Precision(__arrearage.ToString()) + "\",\"" + Dictionary.Precision(__weight.ToString()) + "\",";
            result = result + "\"" + Dictionary.Precision(__balance.ToString()) + "\",\"";
            result = result + Dictionary.Precision(__payment.ToString()) + "\",\"";
            result = result + Dictionary.Precision(__arrearage_money.ToString()) + "\",\"\"]}";

            result = result + "]}";

            Response.Write(result);
            
        }
    }
}
