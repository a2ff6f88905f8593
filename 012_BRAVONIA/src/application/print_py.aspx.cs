/*
 * Answers the print requests for two reports, a delivery-detail listing (action get1) and a
 * customer's sales-and-payment ledger (action get2). Page_Load picks the builder from the action
 * parameter. Each builder queries the database, builds an object-literal text (unquoted keys,
 * single-quoted values) in the shared result field, and returns it. Page_Load writes that text and
 * ends the response. The first entry of each returnval array is a header row of column captions;
 * data rows follow under the same data0, data1 … keys.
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

namespace BRAVONIA.application
{
    /// <summary>
    /// 打印凭证的页面
    /// </summary>
    public class print_py : System.Web.UI.Page
    {
        protected HtmlForm form1;
        string result = string.Empty;
        protected void Page_Load(object sender, EventArgs e)
        {
            // The action parameter must be present, or ToString throws. A value other than get1 or
            // get2 leaves result empty, so an empty body is written.
            string action = Request.Params["action"].ToString();
            switch (action)
            {
                case "get1":
                    // Every get1 filter is trimmed here, and all four must be present. A productid
                    // of "0" means no product filter.
                    result = deliverydetailsearch(Request.QueryString["customername"].Trim(), Request.QueryString["productid"].Trim(), Request.QueryString["startdate"].Trim(), Request.QueryString["enddate"].Trim());
                    break;
                case "get2":
                    // get2 values pass through untrimmed, and foot is echoed into the reply
                    // unchanged.
                    result = salePayment(Request.QueryString["strcustname"].ToString(), Request.QueryString["startdate"].ToString(), Request.QueryString["enddate"].ToString(),Request.QueryString["foot"].ToString());
                    break;
            }

            Response.ContentType = "text/xml";
            Response.Write(result);
            // Ending the response here means no page markup follows the written text.
            Response.End();
        }

        /// <summary>
        /// 转义SQL字符串中的单引号
        /// </summary>
        private static string SqlText(string value)
        {
            // Doubles each single quote so the value stays inside a quoted SQL literal. For
            // example, a'b becomes a''b, and null becomes an empty string.
            return (value ?? string.Empty).Replace("'", "''");
        }

        #region 发货明细打印查询

        private string deliverydetailsearch(string customername, string productid, string startdate, string enddate)
        {
            string sql = string.Empty;
            // Gives one row per delivery detail. The left joins keep a detail even when its order,
            // product, customer or list row is missing. Style 111 gives yyyy/mm/dd, and Replace
            // turns it into yyyy-mm-dd. task_date is the earliest task date among tasks that
            // reference the same order detail. Production count and weight fall back to 0 when
            // nothing has been produced. order_kp 0 reads B, and any other value reads K.
            sql = "select Replace(CONVERT(varchar, d.receive_date, 111),'/','-') as receive_date,Replace(CONVERT(varchar, (select min (task_date) from tasklist where task_id in (select task_id from taskdetail where orderdetail_id=a.orderdetail_id)), 111),'/','-') as task_date,e.custom_no,e.custom_name,c.product_name,b.product_color,b.product_size,b.product_weight,b.product_saleprice,b.product_price,CASE WHEN d.order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,b.product_uses,h.f_name as workshop,(select isnull(sum(produce_number),0) from produce where orderdetail_id =a.orderdetail_id) as produce_num,(select isnull(sum(produce_weight),0) from produce where orderdetail_id =a.orderdetail_id) as produce_weight,Replace(CONVERT(varchar,(select min (produce_date) from produce where orderdetail_id=a.orderdetail_id), 111),'/','-') as produce_date,g.f_name as deliver_type,Replace(CONVERT(varchar,f.deliver_date, 111),'/','-') as deliver_date from deliverdetail a left outer join orderdetail b on b.orderdetail_id=a.orderdetail_id left outer join product c on c.product_id=b.product_id left outer join orderlist d on d.order_id=b.orderlist_id left outer join custom e on e.custom_id=d.custom_id left outer join deliverlist f on f.deliver_id=a.deliver_id left outer join delivertype g on g.f_id=f.delivertype_id left outer join workshop h on  h.f_id=b.product_workshop where 1=1 ";
            // Each filter is added only when set. Both date bounds are inclusive and are compared
            // against the text the caller sent.
            sql += productid != "0" ? " and b.product_id='" + SqlText(productid) + "'" : "";
            sql += customername.Length > 0 ? " and e.custom_name='" + SqlText(customername) + "'" : "";
            sql += startdate.Length > 0 ? " and receive_date >='" + SqlText(startdate) + "'" : "";
            sql += enddate.Length > 0 ? " and receive_date <='" + SqlText(enddate) + "'" : "";


            DataTable dt = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];


            if (dt.Rows.Count == 0)
            {//不存在
                // With no rows, result is "0" and returnval is a plain message string rather than
                // an array. cols still comes from the table schema.
                result = "{result:\"0\",flag:\"get1\",title:\"客户：" + (customername.Trim().Length > 0 ? customername : "所有客户") + "&nbsp;时间：" + startdate + "至" + enddate + "&nbsp;发货明细\",cols:\"" + dt.Columns.Count + "\",returnval:'没有数据'}";

            }
            else
            {
                //表头
                result = "{result:\"1\",flag:\"get1\",title:\"客户：" + (customername.Trim().Length > 0 ? customername : "所有客户") + "&nbsp;时间：" + startdate + "至" + enddate + "&nbsp;发货明细\",cols:\"" + dt.Columns.Count + "\",returnval:[";
                // The header captions line up by position with the 18 selected columns, data0
                // through data17.
                result += "{'data0':'接单日期','data1':'下单日期','data2':'编号','data3':'客户名','data4':'品名','data5':'颜色','data6':'规格','data7':'数量','data8':'卖价','data9':'生产价','data10':'KP','data11':'用途','data12':'车间','data13':'卷数','data14':'生产数','data15':'生产日期','data16':'发货方式','data17':'发货日期'},";

                int j;
                foreach (DataRow drw in dt.Rows)
                {
                    result += "{";
                    for (j = 0; j < dt.Columns.Count; j++)
                    {
                        //保证编码为字符串
                        result += "'data" + j.ToString() + "':'" + HttpUtility.JavaScriptStringEncode(drw[j].ToString()) + "&nbsp;',";
                    }
                    // Removes the comma left after the last cell of the row.
                    result = result.TrimEnd(',');
                    result += "},";
                }
                // Removes the comma after the last data row before the array is closed.
                result = result.TrimEnd(',');
                result += "]}";

            }

            return result;
        }
        #endregion


        #region 销售回款明细账打印查询
        /// <summary>
        /// Builds a ledger for one customer that interleaves deliveries and payments in date order.
        /// Both queries are matched by customer name, not by id.
        /// </summary>
        private string salePayment(string strcustname, string startdate, string enddate,string foot)
        {
            string sql;

            //发货表
            sql = "select b.deliver_id,Replace(CONVERT(varchar, a.deliver_date, 111),'/','-') as deliver_date,v.product_name,v.product_color,v.product_size,b.deliver_weight,v.product_saleprice,v.order_kp,(b.deliver_weight*v.product_saleprice) as price from DeliverList a,DeliverDetail b,v_orderinfo_all v where a.deliver_proval=1 and a.deliver_id = b.deliver_id and b.orderdetail_id = v.orderdetail_id and v.order_valid=0 and v.order_visual=0 and v.custom_name = '" + SqlText(strcustname) + "' and deliver_date >= '" + SqlText(startdate) + "' and deliver_date<dateadd(d,1,'" + SqlText(enddate) + "') order by deliver_date";

            DataTable dtList = new DBUnitity.DBConn().getDataSet(sql).Tables[0];

            //回款表
            sql = "select payment_id,payment_money,Replace(CONVERT(varchar, payment_date, 111),'/','-') as payment_date,remark from payment a,custom b where a.custom_id = b.custom_id and b.custom_name = '" + SqlText(strcustname) + "' and payment_date >= '" + SqlText(startdate) + "' and payment_date<dateadd(d,1,'" + SqlText(enddate) + "') order by payment_date";

            DataTable dtPayment = new DBUnitity.DBConn().getDataSet(sql).Tables[0];

            // startdate must parse as a date, or Convert throws. Only its year and month appear in
            // the title.
            DateTime sd = Convert.ToDateTime(startdate);
            if (dtList.Rows.Count == 0 && dtPayment.Rows.Count == 0)
            {//不存在
                // In the empty case, cols is the delivery query's column count, which is 9.
                result = "{result:\"0\",flag:\"get2\",title:\"客户：" + strcustname + "&nbsp;" + sd.Year.ToString() + "年" + sd.Month.ToString() + "月&nbsp;销售回款明细账\",cols:\"" + dtList.Columns.Count + "\",returnval:'没有数据'}";
            }
            else
            {
                //表头
                result = "{result:\"1\",flag:\"get2\",title:\"客户：" + strcustname + "&nbsp;" + sd.Year.ToString() + "年" + sd.Month.ToString() + "月&nbsp;销售回款明细账\",foot:\"" + foot + "\",cols:\"8\",returnval:[";
                result += "{'data0':'日期','data1':'摘要','data2':'发货数量','data3':'单价','data4':'发货金额','data5':'数量','data6':'单价','data7':'回款金额'},";

                int i, ip, tt;
                i = 0;
                ip = 0;
                tt = 1;

                // Merges the two date-sorted tables. Before each delivery, the loop emits every
                // pending payment dated strictly earlier. Example: deliveries on days 3 and 10 and
                // payments on days 1, 10 and 15 come out as pay 1, deliver 3, deliver 10, pay 10,
                // pay 15.
                foreach (DataRow drw in dtList.Rows)
                {
                    // Every delivery after the first needs a separator. Payment rows emitted
                    // inside the loop already end with a comma.
                    if (i > 0)
                    {
                        result += ",";
                    }

                    while (ip < dtPayment.Rows.Count)
                    {
                        // The comparison is strict, so a payment dated the same day as a delivery
                        // is placed after it.
                        if (Convert.ToDateTime(drw["deliver_date"]) > Convert.ToDateTime(dtPayment.Rows[ip]["payment_date"]))
                        {
                            result += "{'data0':'" + dtPayment.Rows[ip]["payment_date"] + "','data1':'" + HttpUtility.JavaScriptStringEncode(dtPayment.Rows[ip]["remark"].ToString()) + "','data2':'&nbsp;','data3':'&nbsp;','data4':'&nbsp;','data5':'&nbsp;','data6':'&nbsp;','data7':'" + dtPayment.Rows[ip]["payment_money"] + "'},";
                            ip++;
                            tt++;
                        }
                        else
                        {
                            break;
                        }
                    }

                    // A delivery row fills the date, product summary, weight, unit price and
                    // amount. The three payment columns are left as &nbsp;.
                    result += "{'data0':'" + drw["deliver_date"] + "','data1':'" + HttpUtility.JavaScriptStringEncode(drw["product_name"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(drw["product_color"].ToString()) + " " + HttpUtility.JavaScriptStringEncode(drw["product_size"].ToString()) + "','data2':'" + drw["deliver_weight"] + "','data3':'" + drw["product_saleprice"] + "','data4':'" + drw["price"] + "','data5':'&nbsp;','data6':'&nbsp;','data7':'&nbsp;'}";

                    i++;
                    tt++;

                } //发货表遍历结束

                // Payments dated after the last delivery, or all payments when there were no
                // deliveries, are appended here. A leading comma is added only if a delivery row
                // came before them.
                if (ip < dtPayment.Rows.Count)
                {
                    if (dtList.Rows.Count > 0)
                    {
                        result += ",";
                    }

                    for (i = ip; i < dtPayment.Rows.Count; i++)
                    {
                        result += "{'data0':'" + dtPayment.Rows[i]["payment_date"] + "','data1':'" + HttpUtility.JavaScriptStringEncode(dtPayment.Rows[i]["remark"].ToString()) + "','data2':'&nbsp;','data3':'&nbsp;','data4':'&nbsp;','data5':'&nbsp;','data6':'&nbsp;','data7':'" + dtPayment.Rows[i]["payment_money"] + "'}";
                        ip++;
                        tt++;
                        // Puts a comma between the trailing payment rows but not after the last
                        // one.
                        if (ip < dtPayment.Rows.Count)
                        {
                            result += ",";
                        }
                    }
                }

                result += "]}";

            }

            return result;
        }

        /// <summary>
        /// Returns the most recent HistoryArrearage amount recorded on or before strdate for the
        /// customer. Ties on recorddate go to the highest arrearage_id. strcustomerid is compared
        /// with custom_name. If nothing matches, the result is "0".
        /// </summary>
        private string getarrearagebydate(string strcustomerid, string strdate)
        {
            string sql;
            DataSet ds;

            sql = "select top 1 isnull(a.arrearage_money,0) from HistoryArrearage a,custom b where a.custom_id = b.custom_id and a.recorddate <='" + SqlText(strdate) + "' and b.custom_name = '" + SqlText(strcustomerid) + "' order by recorddate desc,arrearage_id desc";

            ds = new DBUnitity.DBConn().getDataSet(sql);
            string returnvalue = "0";
            if (ds.Tables[0].Rows.Count > 0)
            {
                returnvalue = ds.Tables[0].Rows[0][0].ToString();
            }

            return returnvalue;

        }
        #endregion

    }



}
