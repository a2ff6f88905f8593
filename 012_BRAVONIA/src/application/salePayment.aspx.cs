/*
 * Backs a payment screen with endpoints chosen by the type query parameter. get1 merges a
 * customer's approved deliveries, payments and returns in a date range into one date-ordered grid
 * list, each row carrying the balance as of its date. get2 returns customer and manager option
 * lists, get3 records a payment through p_savepayment, get4 and get5 return one balance, and
 * delpayment calls p_delpayment. Balances come from HistoryArrearage, using the latest record per
 * manager and customer up to a given day. Every handler except getPaymentList catches exceptions
 * and replies with result -1.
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
using DBUnitity;
using System.Data.SqlClient;

namespace BRAVONIA.application
{
    /// <summary>
    /// 收款信息
    /// </summary>

    public partial class salePayment : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // A missing or unmatched type writes nothing before Response.End.
            switch (Request.QueryString["type"])
            {
                //最初获取记录
                case "get1":
                    {
                        this.getPaymentList(Request.QueryString["strcustname"].ToString(), Request.QueryString["startdate"].ToString(), Request.QueryString["enddate"].ToString());

                        break;
                    }
                //获取所有用户和管理员下拉框
                case "get2":
                    {
                        this.getdictionary();
                        break;
                    }
                //付款数据保存
                case "get3":
                    {
                        // savepayment treats the value sent as customerid as a customer name and
                        // resolves the id itself.
                        this.savepayment(Request.QueryString["customerid"].ToString(), Request.QueryString["managerid"].ToString(), Request.QueryString["paydate"].ToString(), Request.QueryString["payamount"].ToString(), Request.QueryString["remark"].ToString());
                        break;
                    }
                //得到到某天为止的所有欠款
                case "get4":
                    {
                        this.getarrearage(Request.QueryString["strcustname"].ToString(), Request.QueryString["enddate"].ToString());
                        break;
                    }
                case "get5":
                    {
                        // Unlike get4, get5 passes ids and asks for the balance of one customer
                        // with one manager.
                        this.getnowarrearage(Request.QueryString["strcustomerid"].ToString(), Request.QueryString["strmanagerid"].ToString());
                        break;
                    }
                case "delpayment":
                    {
                        this.delpayment(Request.QueryString["strid"].Trim());
                        break;
                    }


            }
            // Ending the response here keeps the page's own markup from being appended after the
            // handler's text.
            Response.End();
        }

        /// <summary>
        /// Doubles each single quote so the value fits inside a quoted SQL literal; null stays
        /// null.
        /// </summary>
        private static string escapesql(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        private void getPaymentList(string strcustname, string startdate, string enddate)
        {
            string sql;
            // Only approved delivery lists count, for order rows with order_valid and order_visual
            // both 0. Style 111 with slashes replaced gives yyyy-MM-dd text, which the merge
            // parses back. The bound dateadd(d,1,enddate) with a strict less-than includes the
            // whole end day.
            sql =
                 "select b.deliver_id,Replace(CONVERT(varchar, a.deliver_date, 111),'/','-') as deliver_date,v.product_name,v.product_color,v.product_size,b.deliver_weight," +
                 "v.product_saleprice,v.order_kp,(b.deliver_weight*v.product_saleprice) as price " +
                 "from DeliverList a,DeliverDetail b,v_orderinfo_all v " +
                 "where a.deliver_proval=1 and a.deliver_id = b.deliver_id and b.orderdetail_id = v.orderdetail_id and v.order_valid=0 " +
                 "and v.order_visual=0 and v.custom_name = '" + escapesql(strcustname) + "' " +
                 "and deliver_date >= '" + escapesql(startdate) + "' and deliver_date<dateadd(d,1,'" + escapesql(enddate) + "') order by deliver_date";
            // Each table is sorted by its own date; the merge relies on this because it reads each
            // table forward only once.
            DataTable detailTable = new DBUnitity.DBConn().getDataSet(sql).Tables[0];

            sql =
                "select payment_id,payment_money,Replace(CONVERT(varchar, payment_date, 111),'/','-') as payment_date,remark from payment a,custom b " +
                "where a.custom_id = b.custom_id " +
                "and b.custom_name = '" + escapesql(strcustname) + "' " +
                "and payment_date >= '" + escapesql(startdate) + "' and payment_date<dateadd(d,1,'" + escapesql(enddate) + "') order by payment_date";
            DataTable payTable = new DBUnitity.DBConn().getDataSet(sql).Tables[0];

            // Return amounts use the ReturnDetail price, and only lists with list_visual = 0
            // count.
            sql =
                 "select b.detail_id,Replace(CONVERT(varchar, a.list_date, 111),'/','-') as return_date,v.product_name,b.product_color,b.product_size,b.product_weight," +
                 "b.product_price,a.return_kp,(b.product_weight*b.product_price) as price " +
                 "from Returnlist a,ReturnDetail b,Product v,Custom c " +
                 "where  a.list_visual = 0 and a.list_id = b.returnlist_id and b.product_id = v.product_id and a.custom_id = c.custom_id " +
                 "and c.custom_name = '" + escapesql(strcustname) + "' " +
                 "and list_date >= '" + escapesql(startdate) + "' and list_date<dateadd(d,1,'" + escapesql(enddate) + "') order by list_date";
            DataTable returnTable = new DBUnitity.DBConn().getDataSet(sql).Tables[0];

            // i counts deliveries written, j and k index the next unread payment and return, and m
            // is the 1-based id of the next grid row.
            string rows = "";
            int i = 0;
            int j = 0;
            int k = 0;
            int m = 1;
            foreach (DataRow row in detailTable.Rows)
            {
                if (i > 0)
                {
                    rows += ",";
                }
                // Before each delivery, payments dated strictly earlier are written, then returns
                // dated strictly earlier. With a delivery on day 5 and payments on days 3 and 5,
                // the day-3 payment comes first and the day-5 one follows the delivery. Earlier
                // payments and returns are not interleaved: all such payments precede all such
                // returns.
                while (j < payTable.Rows.Count)
                {
                    if (Convert.ToDateTime(row["deliver_date"]) > Convert.ToDateTime(payTable.Rows[j]["payment_date"]))
                    {
                        // Each row has twelve cells: source id, kind (1 payment, -1 return, 0
                        // delivery), date, description, weight, unit price, K or B, amount, then
                        // three fields. Of those three, only the last holds a value,
                        // payment_money, on payment rows. The twelfth cell is the balance as of
                        // that date, costing one more query per row. Rows written here end with a
                        // comma because a delivery row follows.
                        rows += "{\"id\":\"" + m + "\",\"cell\":[\"" + payTable.Rows[j]["payment_id"] + "\",\"1\",\"" + payTable.Rows[j]["payment_date"] +
                         "\",\"" + HttpUtility.JavaScriptStringEncode(payTable.Rows[j]["remark"].ToString()) + "\",\"\",\"\",\"\",\"\",\"\",\"\",\"" + payTable.Rows[j]["payment_money"] + "\",\"" + Dictionary.Precision(getarrearagebydate(strcustname, payTable.Rows[j]["payment_date"].ToString())) + "\"]},";
                        j++;
                        m++;
                    }
                    else
                    {
                        break;
                    }
                }
                while (k < returnTable.Rows.Count)
                {
                    if (Convert.ToDateTime(row["deliver_date"]) > Convert.ToDateTime(returnTable.Rows[k]["return_date"]))
                    {
                        // The description starts with 退货 to mark a return; return_kp of 1 shows K,
                        // anything else B.
                        rows += "{\"id\":\"" + m + "\",\"cell\":[\"" + returnTable.Rows[k]["detail_id"] + "\",\"-1\",\"" + returnTable.Rows[k]["return_date"] +
                         "\",\"退货 " + HttpUtility.JavaScriptStringEncode(returnTable.Rows[k]["product_name"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(returnTable.Rows[k]["product_color"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(returnTable.Rows[k]["product_size"].ToString()) + "\",\"" +
                         returnTable.Rows[k]["product_weight"] + "\",\"" + Dictionary.Precision(returnTable.Rows[k]["product_price"].ToString()) + "\",\"" +
                         (Convert.ToInt32(returnTable.Rows[k]["return_kp"].ToString()) == 1 ? "K" : "B") + "\",\"" + Dictionary.Precision(returnTable.Rows[k]["price"].ToString()) + "\"," +
                         "\"\",\"\",\"\",\"" + Dictionary.Precision(getarrearagebydate(strcustname, returnTable.Rows[k]["return_date"].ToString())) + "\"]},";
                        k++;
                        m++;
                    }
                    else
                    {
                        break;
                    }
                }
                // The delivery row has no trailing comma; the next iteration adds one when i > 0,
                // and the tail sections add their own.
                rows += "{\"id\":\"" + m + "\",\"cell\":[\"" + row["deliver_id"] + "\",\"0\",\"" + row["deliver_date"] +
                  "\",\"" + HttpUtility.JavaScriptStringEncode(row["product_name"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(row["product_color"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(row["product_size"].ToString()) + "\",\"" + row["deliver_weight"] + "\",\"" + Dictionary.Precision(row["product_saleprice"].ToString()) + "\",\"" +
                  (Convert.ToInt32(row["order_kp"].ToString()) == 1 ? "K" : "B") + "\",\"" + Dictionary.Precision(row["price"].ToString()) + "\",\"\",\"\",\"\",\"" + Dictionary.Precision(getarrearagebydate(strcustname, row["deliver_date"].ToString())) + "\"]}";
                i++;
                m++;

            }
            // Payments dated on or after the last delivery go here, each still preceded by returns
            // dated strictly before it.
            if (j < payTable.Rows.Count)
            {
                // A separator is needed only when a delivery row exists, since the last one
                // carried no comma.
                if (detailTable.Rows.Count > 0)
                {
                    rows += ",";
                }
                for (i = j; i < payTable.Rows.Count; i++)
                {
                    while (k < returnTable.Rows.Count)
                    {
                        if (Convert.ToDateTime(payTable.Rows[i]["payment_date"]) > Convert.ToDateTime(returnTable.Rows[k]["return_date"]))
                        {
                            rows += "{\"id\":\"" + m + "\",\"cell\":[\"" + returnTable.Rows[k]["detail_id"] + "\",\"-1\",\"" + returnTable.Rows[k]["return_date"] +
                             "\",\"退货 " + HttpUtility.JavaScriptStringEncode(returnTable.Rows[k]["product_name"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(returnTable.Rows[k]["product_color"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(returnTable.Rows[k]["product_size"].ToString()) + "\",\"" +
                             returnTable.Rows[k]["product_weight"] + "\",\"" + Dictionary.Precision(returnTable.Rows[k]["product_price"].ToString()) + "\",\"" +
                             (Convert.ToInt32(returnTable.Rows[k]["return_kp"].ToString()) == 1 ? "K" : "B") + "\",\"" + Dictionary.Precision(returnTable.Rows[k]["price"].ToString()) + "\"," +
                             "\"\",\"\",\"\",\"" + Dictionary.Precision(getarrearagebydate(strcustname, returnTable.Rows[k]["return_date"].ToString())) + "\"]},";
                            k++;
                            m++;
                        }
                        else
                        {
                            break;
                        }
                    }
                    rows += "{\"id\":\"" + m + "\",\"cell\":[\"" + payTable.Rows[i]["payment_id"] + "\",\"1\",\"" + payTable.Rows[i]["payment_date"] +
                         "\",\"" + HttpUtility.JavaScriptStringEncode(payTable.Rows[i]["remark"].ToString()) + "\",\"\",\"\",\"\",\"\",\"\",\"\",\"" + Dictionary.Precision(payTable.Rows[i]["payment_money"].ToString()) + "\",\"" + Dictionary.Precision(getarrearagebydate(strcustname, payTable.Rows[i]["payment_date"].ToString())) + "\"]}";
                    j++;
                    m++;
                    // A comma follows a payment only if another payment comes next; returns before
                    // it carry their own commas.
                    if (j < payTable.Rows.Count)
                    {
                        rows += ",";
                    }
                }
            }
            // Returns still unread are dated on or after everything written and go last; m > 1
            // means a row precedes them, so a separator is needed.
            if (k < returnTable.Rows.Count)
            {
                if (m > 1)
                {
                    rows += ",";
                }
                // i and k advance together, so the body's use of k reads the row i points to.
                for (i = k; i < returnTable.Rows.Count; i++)
                {
                    rows += "{\"id\":\"" + m + "\",\"cell\":[\"" + returnTable.Rows[k]["detail_id"] + "\",\"-1\",\"" + returnTable.Rows[k]["return_date"] +
                         "\",\"退货 " + HttpUtility.JavaScriptStringEncode(returnTable.Rows[k]["product_name"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(returnTable.Rows[k]["product_color"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(returnTable.Rows[k]["product_size"].ToString()) + "\",\"" +
                         returnTable.Rows[k]["product_weight"] + "\",\"" + Dictionary.Precision(returnTable.Rows[k]["product_price"].ToString()) + "\",\"" +
                         (Convert.ToInt32(returnTable.Rows[k]["return_kp"].ToString()) == 1 ? "K" : "B") + "\",\"" + Dictionary.Precision(returnTable.Rows[k]["price"].ToString()) + "\"," +
                         "\"\",\"\",\"\",\"" + Dictionary.Precision(getarrearagebydate(strcustname, returnTable.Rows[k]["return_date"].ToString())) + "\"]" +
                         "}";
                    k++;
                    m++;
                    if (k < returnTable.Rows.Count)
                    {
                        rows += ",";
                    }
                }
            }

            // records is m - 1, the number of rows written.
            sql = "{\"page\":\"1\",\"total\":1,\"records\":\"" + (m - 1).ToString() + "\",\"rows\":[" + rows + "]}";


            Response.Write(sql);

        }
        //获取用户姓名列表
        private void getdictionary()
        {
            // getdictionary writes both lists in one returnval: customer options, the separator
            // &&, then manager options, so the client must split on && to fill two drop-downs.
            // Only rows with a delete flag of 0 appear, and customer names are HTML-encoded.
            string strcustomer;
            try
            {

                DBConn mydb = new DBConn();
                strcustomer = "";
                string strsql = "SELECT custom_id, custom_name FROM Custom WHERE custom_delete = 0";
                DataSet ds = mydb.getDataSet(strsql);
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    strcustomer += "<option value='" + dr["custom_id"] + "'>" + HttpUtility.HtmlEncode(dr["custom_name"].ToString()) + "</option>";
                }
                strsql = "SELECT manager_id, manager_name FROM Manager WHERE manager_delete = 0";
                ds = mydb.getDataSet(strsql);

                strcustomer += "&&";
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    strcustomer += "<option value='" + dr["manager_id"] + "'>" + dr["manager_name"] + "</option>";
                }
                Response.Write("{result :\"1\",returnval :\"" + strcustomer + "\"}");
            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }
        private void savepayment(string customername, string managerid, string paydate, string payamount, string remark)
        {


            try
            {
                // The customer is found by exact name, taking the first returned row if several
                // match. No match leaves the id at 0, which ends with result -1.
                DataTable dt = new DBConn().getDataSet("select custom_id from Custom where custom_name = '" + escapesql(customername) + "'").Tables[0];
                int customerid = 0;
                if (dt.Rows.Count > 0)
                {
                    customerid = Convert.ToInt32(dt.Rows[0][0]);
                }
                if (customerid == 0)
                {
                    Response.Write("{result :\"-1\",returnval :\"无此用户\"}");
                    return;
                }
                string strsql;
                // Values reach p_savepayment as string SqlParameters, so converting paydate and
                // payamount happens server side. Any conversion or procedure error lands in the
                // catch, which replies with a fixed message and drops the exception.
                strsql = "exec p_savepayment @customerid,@managerid,@paydate,@payamount,@remark";
                SqlParameter[] parms = new SqlParameter[]
                {
                    new SqlParameter("@customerid", customerid.ToString()),
                    new SqlParameter("@managerid", managerid),
                    new SqlParameter("@paydate", paydate),
                    new SqlParameter("@payamount", payamount),
                    new SqlParameter("@remark", remark)
                };

                SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, strsql, parms);

                Response.Write("{result :\"1\",returnval :\"保存成功\"}");
            }
            catch (Exception)
            {
                Response.Write("{result :\"-1\",returnval :\"保存出错\"}");
            }


        }
        private void getarrearage(string strcustname, string strdate)
        {
            try
            {
                string strsql, strbalance;
                // getarrearage sums the named customer's latest HistoryArrearage record per
                // manager as of strdate. The inner query keeps the highest arrearage_id per
                // manager_id and custom_id among records dated on or before that day. Two managers
                // with latest amounts 100 and 50 give 150; none gives 0 through isnull. The name
                // subquery must match at most one customer.
                strsql = "select isnull(sum(arrearage_money),'0')  FROM historyarrearage e where e.custom_id=(select f.custom_id from custom f where f.custom_name='" + escapesql(strcustname) + "') and e.arrearage_id in(select max(arrearage_id) from historyarrearage  where datediff(day,'" + escapesql(strdate) + "',recorddate)<=0 group by manager_id,custom_id)";


                DBConn mydb = new DBConn();
                strbalance = mydb.Scalar(strsql);
                Response.Write("{result :\"1\",returnval :\"" + Dictionary.Precision(strbalance) + "\"}");
            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }

        private void getnowarrearage(string strcustomerid, string strmanagerid)
        {
            try
            {
                string strsql;
                // The cut-off is the first of next month minus 3 ms, turned by style 111 into the
                // current month's last day. Sorting by recorddate, then arrearage_id, both
                // descending, picks the newest record; no record leaves the balance at 0.
                strsql = "select top 1 isnull(arrearage_money,0) from HistoryArrearage where recorddate <=(CONVERT(varchar,dateadd(ms,-3,DATEADD(mm,DATEDIFF(m,0,getdate())+1,0)),111)) and custom_id = '" + escapesql(strcustomerid) + "' and manager_id = '" + escapesql(strmanagerid) + "' order by recorddate desc,arrearage_id desc";

                DBConn mydb = new DBConn();
                DataSet ds = mydb.getDataSet(strsql);
                string lastmonthbalance = "0";
                if (ds.Tables[0].Rows.Count > 0)
                {
                    lastmonthbalance = ds.Tables[0].Rows[0][0].ToString();
                }
                Response.Write("{result :\"1\",returnval :\"" + Dictionary.Precision(lastmonthbalance) + "\"}");
            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }


        /// <summary>
        /// Returns the same total getarrearage writes, unformatted, for each grid row in
        /// getPaymentList. It catches nothing, so a failure here stops the whole list.
        /// </summary>
        private string getarrearagebydate(string strcustomername, string strdate)
        {
            string strsql, strbalance;
            strsql = "select isnull(sum(arrearage_money),'0')  FROM historyarrearage e where e.custom_id=(select f.custom_id from custom f where f.custom_name='" + escapesql(strcustomername) + "') and e.arrearage_id in(select max(arrearage_id) from historyarrearage  where datediff(day,'" + escapesql(strdate) + "',recorddate)<=0 group by manager_id,custom_id)";


            DBConn mydb = new DBConn();
            DataSet ds = mydb.getDataSet(strsql);
            strbalance = "0.00";
            if (ds.Tables[0].Rows.Count > 0)
            {
                strbalance = ds.Tables[0].Rows[0][0].ToString();
            }
            return strbalance;
        }
        private void delpayment(string strid)
        {
            try
            {
                string strsql;
                DBConn mydb = new DBConn();
                // delpayment reports success whenever the procedure call does not throw.
                strsql = "exec p_delpayment '" + escapesql(strid) + "'";
                int id = mydb.Delete(strsql);
                Response.Write("{result :\"1\",returnval :\"删除成功\"}");

            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }
    }
}
