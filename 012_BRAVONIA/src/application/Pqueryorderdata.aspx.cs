/*
 * Serves order-detail rows for a query page. Page_Load picks WHERE and ORDER BY clauses from the
 * query string, appends them to one fixed five-table join, and passes the SQL to getdata. getdata
 * runs it and writes each row as an object with keys data1 to data13. getdata reads columns by
 * position, so it must follow the SELECT list built here.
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
    public partial class Pqueryorderdata : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

            #region
            // customname must be present, since ToString on a missing value throws. The value
            // getall ignores every other parameter and returns all rows, newest receive date
            // first.
            string strcustname = escapesql(Request.QueryString["customname"].ToString().Trim());

            // getdata reads these columns by index 0 to 12, so inserting or moving a column shifts
            // every data key after it.
            string sql = "SELECT l.receive_date, l.order_date, c.custom_no,c.custom_name, p.product_name, " +
                            " d.product_color,d.product_size, d.product_weight,d.product_saleprice, d.product_price, " +
                            "l.order_kp, d.product_uses, w.f_name FROM Orderlist as l " +
                            "inner join OrderDetail as d  on l.order_id=d.orderlist_id inner join " +
                            "Product as p on p.product_id=d.product_id " +
                            " inner join Custom as c on c.custom_id=l.custom_id " +
                            "inner join workshop as w on w.f_id= d.product_workshop ";
            #endregion
            if (strcustname == "getall")
            {
                this.getdata(sql + " ORDER BY l.receive_date desc");
            }

            else
            {
                // These three parameters are read only on this path. Only startdate decides
                // whether a date filter is applied, so a set startdate with an empty enddate still
                // builds a BETWEEN clause.
                string strproductname = escapesql(Request.QueryString["productname"].ToString().Trim());
                string startdate = escapesql(Request.QueryString["startdate"].ToString());
                string enddate = escapesql(Request.QueryString["enddate"].ToString());

                // The five blocks below test disjoint combinations of an empty customer name, an
                // empty startdate and the product value 全部, which means no product filter. Exactly
                // one getdata call therefore runs per request. For example, an empty customer with
                // startdate set and 全部 reaches only this block's else branch: a date-range query
                // alone.
                if (strcustname == "" && startdate != "")
                {

                    if (strproductname != "全部")
                    {
                        this.getdata(sql + " WHERE  p.product_name='" + strproductname + "' AND l.receive_date BETWEEN '" + startdate + "' and '" + enddate + "' ORDER BY l.receive_date desc");
                    }

                    else
                    {
                        this.getdata(sql + " WHERE   l.receive_date BETWEEN '" + startdate + "' and '" + enddate + "' ORDER BY l.receive_date desc");

                    }
                }
                if (strcustname == "" && startdate == "" && strproductname != "全部")
                {

                    this.getdata(sql + " WHERE  p.product_name='" + strproductname + "' ORDER BY l.receive_date desc");

                }
                if (strcustname == "" && strproductname == "全部" && startdate == "")
                {
                    this.getdata(sql + " ORDER BY l.receive_date desc");
                }
                // Customer names match with LIKE and a wildcard on both sides, while product_name
                // needs an exact match.
                if (startdate != "" && strcustname != "")
                {
                    if (strproductname != "全部")
                    {

                        this.getdata(sql + " WHERE c.custom_name like '%" + strcustname + "%' and p.product_name='" + strproductname + "' AND l.receive_date BETWEEN '" + startdate + "' and '" + enddate + "' ORDER BY l.receive_date desc");
                    }
                    else
                    {

                        this.getdata(sql + " WHERE c.custom_name like '%" + strcustname + "%' AND l.receive_date BETWEEN '" + startdate + "' and '" + enddate + "' ORDER BY l.receive_date desc");
                    }
                }
                if (startdate == "" && strcustname != "")
                {
                    if (strproductname != "全部")
                    {

                        this.getdata(sql + " WHERE c.custom_name like '%" + strcustname + "%' and p.product_name='" + strproductname + "' ORDER BY l.receive_date desc");
                    }
                    else
                    {

                        this.getdata(sql + " WHERE c.custom_name like '%" + strcustname + "%' ORDER BY l.receive_date desc");
                    }
                }
            }
        }

        /// <summary>
        /// Doubles each single quote so the value fits inside a quoted SQL literal, e.g. a'b
        /// becomes a''b; null stays null.
        /// </summary>
        private static string escapesql(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// Writes {flag:'false'} when no rows return, otherwise flag "true" with one object per row
        /// in returnval. Keys are unquoted, so the client must read the text as a JavaScript object
        /// literal rather than strict JSON.
        /// </summary>
        private void getdata(string sql)
        {
            string strresult = "{flag:\"true\",returnval:[";
            int i;
            string checkk;
            //查询数据库

            DataTable dt = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
            if (dt.Rows.Count == 0)
            {
                Response.Write("{flag:'false'}");
                return;
            }
            for (i = 0; i < dt.Rows.Count; i++)
            {
                // The first two columns are dates cut to yyyy-MM-dd. Text columns go through
                // JavaScriptStringEncode so quotes cannot end the string early, and the two price
                // columns go through Dictionary.Precision.
                strresult = strresult + "{data1:\"" + convertdate(dt.Rows[i][0].ToString().Trim()) + "\",";
                strresult = strresult + "data2:\"" + convertdate(dt.Rows[i][1].ToString().Trim()) + "\",";
                strresult = strresult + "data3:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][2].ToString().Trim()) + "\",";
                strresult = strresult + "data4:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][3].ToString().Trim()) + "\",";
                strresult = strresult + "data5:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][4].ToString().Trim()) + "\",";
                strresult = strresult + "data6:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][5].ToString().Trim()) + "\",";
                strresult = strresult + "data7:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][6].ToString().Trim()) + "\",";
                strresult = strresult + "data8:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][7].ToString().Trim()) + "\",";
                strresult = strresult + "data9:\"" + Dictionary.Precision(dt.Rows[i][8].ToString().Trim()) + "\",";
                strresult = strresult + "data10:\"" + Dictionary.Precision(dt.Rows[i][9].ToString().Trim()) + "\",";
                checkk = string.Empty;
                // order_kp of exactly "0" shows B; any other value, including empty, shows K.
                if (dt.Rows[i][10].ToString().Trim() == "0")
                { checkk = "B"; }
                else
                { checkk = "K"; }
                strresult = strresult + "data11:\"" + checkk + "\",";
                strresult = strresult + "data12:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][11].ToString().Trim()) + "\",";

                strresult = strresult + "data13:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][12].ToString().Trim()) + "\"";
                strresult = strresult + "},";
            }
            // Each row object ended with a comma; trimming removes the last one, and at least one
            // row exists because the empty case returned earlier.
            strresult = strresult.TrimEnd(',');
            strresult = strresult + "]}";
            Response.Write(strresult);
        }
        /// <summary>
        /// Parses under the current culture and drops the time part; an empty string from a null
        /// column throws a FormatException.
        /// </summary>
        private string convertdate(string datestr)
        {
            return Convert.ToDateTime(datestr).ToString("yyyy-MM-dd");
        }
    }
}
