/*
 * Answers the AJAX calls of a sales goods-out page. Page_Load reads the "type" query value, runs
 * one handler that writes a JSON-shaped string, and then ends the response. The read handlers
 * return order lines, production records or delivery notes in a grid shape: page, total, records,
 * then rows of id plus cell array. gettable builds the table of production records that can still
 * be shipped, and three handlers filter it in memory with DataTable.Select. The write handlers
 * create, edit and delete delivery notes and their lines, or close an order line. Approving a note
 * through modiDeliverList also adds a row to the customer's HistoryArrearage records.
 */
using System.Web.UI;

using System; using DBUnitity;

using System.Data;
using System.Web;
using System.Data.SqlClient;
using System.Resources;
using System.Text.RegularExpressions;
namespace BRAVONIA.application
{
    /// <summary>
    /// saleSendOutGoods 的摘要说明。
    /// </summary>
    public partial class saleSendOutGoods : System.Web.UI.Page
    {
        protected System.Web.UI.HtmlControls.HtmlForm form1;

        /// <summary>
        /// Dispatches on the "type" query value. Each case reads its own query keys, and every key
        /// it names must be present: a missing key yields null, and the ToString or Trim call then
        /// throws before the handler runs.
        /// </summary>
        protected void Page_Load(object sender, System.EventArgs e)
        {
            // An absent or unknown type matches no case, so nothing is written and the response is
            // only ended.
            switch (Request.QueryString["type"])
            {
                case "get1":
                    // get1 lists every shippable production record from gettable, with no filter.
                    getOrderList_();
                    break;
                case "get2":
                    GetDeliverList();
                    break;
                case "get3":
                    // get3 expects strid to be a deliver_id and returns that note's lines.
                    GetDeliverDetailByid(Request.QueryString["strid"].ToString());
                    break;
                case "get4":
                    // get4 expects strid to be a comma list of produce_id values to leave out, and
                    // strcustid to be a customer id.
                    getOrderList_condition_(Request.QueryString["strid"].ToString(), Request.QueryString["strcustid"].ToString());
                    break;
                case "get5":
                    // get5 expects deliverlist to be the "orderdetail_id/weight/number/workshop"
                    // lines described on saveDeliverList.
                    saveDeliverList(Request.QueryString["deliverno"].ToString(),Request.QueryString["customerid"].ToString(),Request.QueryString["deliverdate"].ToString(),Request.QueryString["delivertype"].ToString(),Request.QueryString["deliverlist"].ToString());
                    break;
                case "get6":
                    getDeliverType();
                    break;
                case "get7":
                    // get7 passes twelve values. The three lists use the formats described on
                    // modiDeliverList.
                    modiDeliverList(Request.QueryString["deliverid"].ToString(), Request.QueryString["deliverno"].ToString(), Request.QueryString["customerid"].ToString(), Request.QueryString["deliverdate"].ToString(), Request.QueryString["delivertype"].ToString(),Request.QueryString["deliverproval"].ToString(), Request.QueryString["addlist"].ToString(),Request.QueryString["modilist"].ToString(),Request.QueryString["dellist"].ToString(),Request.QueryString["managerid"].ToString(), Request.QueryString["subcount"].ToString(), Request.QueryString["submoney"].ToString());
                    break;
                case "get8":
                    delDeliverList(Request.QueryString["deliverid"].ToString());
                    break;
                case "get9":
                    // get9 filters the gettable rows by customer name and by a produce-date range.
                    // Every value is trimmed, and an empty value means no filter on that field.
                    getOrderListby(Request.QueryString["strcustname"].Trim(), Request.QueryString["startdate"].Trim(), Request.QueryString["enddate"].Trim());
                     break;
                case "get10":
                     GetDeliverListby(Request.QueryString["strcustname"].Trim(), Request.QueryString["startdate"].Trim(), Request.QueryString["enddate"].Trim());
                    break;
                case "changedeliverflag":
                    // Sets deliver_flag on one order line, which takes it out of every list built
                    // on gettable.
                    changedeliverflag(Request.QueryString["orderdetailid"].Trim());
                    break;
            }
            // Ends the response so the client gets only the handler's text and none of the page's
            // own markup.
            Response.End();
        }

        /// <summary>
        /// 获取订单列表 
        /// </summary>
        private void getOrderList()
        {
            // Selects open order lines (order_valid = 0) that have a task quantity above zero.
            // Production number and weight are summed per order line through the left join, so a
            // line with no production shows 0. deliver_weight adds up only deliveries on approved
            // notes (deliver_proval = 1). Style 111 gives yyyy/mm/dd, and Replace turns it into
            // yyyy-mm-dd.
            string strSql = "SELECT order_id,v.orderdetail_id, Replace(CONVERT(varchar,receive_date, 111),'/','-') as receive_date, custom_no, custom_name, order_kp,product_name,product_color,product_size,product_weight,product_uses,Replace(CONVERT(varchar, submitdate, 111),'/','-') as submitdate,isnull(e.produce_number,0) as produce_number,isnull(e.produce_weight,0) as produce_weight, (select isnull(sum(deliver_weight),0) from DeliverDetail a,DeliverList b where a.deliver_id = b.deliver_id and b.deliver_proval=1 and a.orderdetail_id=v.orderdetail_id) as deliver_weight,v.product_saleprice,custom_id from v_orderinfo v left join (select orderdetail_id,sum(produce_number) as produce_number,sum(produce_weight) as produce_weight from produce group by orderdetail_id) e on v.orderdetail_id = e.orderdetail_id where v.order_valid = 0 and (select isnull(sum(task_number),0) from taskdetail where orderdetail_id= v.orderdetail_id)>0 order by receive_date"; 

            DataSet ds =new DBConn().getDataSet(strSql);
            // The whole result is one page, so page and total are both fixed at 1 and records is
            // the row count.
            string strResult = "{\"page\":\"1\",\"total\":1,\"records\":\"" + ds.Tables[0].Rows.Count + "\",\"rows\":[";
            int i = 0;

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                // A comma goes before every row except the first, which keeps the rows array well
                // formed.
                if (i > 0)
                {
                    strResult += ",";
                }
                // order_kp 1 is shown as "K" and any other value as "B". The third cell from the
                // end is produced minus delivered weight, both converted to whole numbers first.
                // For example, 120 produced and 45 delivered gives 75. Convert.ToInt32 rounds
                // fractional values, so 45.5 becomes 46.
                strResult += "{\"id\":\"" + dr["orderdetail_id"]  + "\",\"cell\":[\"" + dr["orderdetail_id"]+ "\",\"" +
                dr["receive_date"] + "\",\"" +
                dr["custom_no"] + "\",\"" +
                dr["custom_name"] + "\",\"" +
                (Convert.ToInt32(dr["order_kp"].ToString()) == 1 ? "K" : "B") + "\",\"" +
                dr["product_name"] + "\",\"" +
                dr["product_color"] + "\",\"" +
                dr["product_size"] + "\",\"" +
                dr["product_weight"] + "\",\"" +
                dr["product_uses"] + "\",\"" +
                dr["submitdate"] + "\",\"" +
                dr["produce_weight"] + "\",\"" +
                dr["deliver_weight"] + "\",\"" +
                (Convert.ToInt32(dr["produce_weight"]) - Convert.ToInt32(dr["deliver_weight"])).ToString() + "\",\"" +
                dr["produce_number"] + "\",\"" +
                dr["product_saleprice"] + "\",\"" +
                dr["custom_id"] + "\"]}";
                i++;
            }
            strResult += "]}";
            Response.Write(strResult);
        }

        /// <summary>
        /// 条件查询
        /// </summary>
        private void getOrderListby(string strcustname,string startdate ,string  edit_enddate )
        {
            string where = string.Empty;
            // Doubling single quotes keeps a name such as O'Neil inside the quoted literal of the
            // Select filter.
            if (strcustname.Length > 0)
            {
                where = where + " custom_name='" + strcustname.Replace("'", "''") + "'";
            }
            // produce_date in gettable is yyyy-mm-dd text, so this is a text comparison. It
            // follows date order only when startdate uses the same zero-padded form.
            if (startdate.Length > 0)
            {
                if (where != string.Empty)
                {
                    where += " and ";
                }
                where = where + " produce_date>='" + startdate.Replace("'", "''") + "'";
            }
            // The end bound is exclusive on the following day. An end of D becomes "< D+1", so
            // every record dated D is still included.
            if (edit_enddate.Length > 0)
            {
                if (where != string.Empty)
                {
                    where += " and ";
                }
                // An end date that cannot be parsed throws here. This method has no catch.
                DateTime dt = Convert.ToDateTime(edit_enddate);
                dt = dt.AddDays(1);
                edit_enddate = dt.ToString("yyyy-MM-dd");
                where = where + " produce_date<'" + edit_enddate + "'";
            }
            // An empty filter string makes Select return every row.
            DataRow[] drs = gettable().Select(where);
            string strResult = string.Empty;
            for (int i = 0; i < drs.Length; i++)
            {

                // An empty strResult marks the first row, so no comma goes in front of it.
                if (strResult != string.Empty)
                {
                    strResult += ",";
                }

                strResult += "{\"id\":\"" + drs[i]["produce_id"] + "\",\"cell\":[\"" + drs[i]["produce_id"]
                    + "\",\"" + drs[i]["custom_no"]
                    + "\",\"" + drs[i]["custom_name"]
                    + "\",\"" + drs[i]["product_name"]
                    + "\",\"" + drs[i]["product_color"]
                    + "\",\"" + drs[i]["product_size"]
                    + "\",\"" + drs[i]["product_weight"]
                    + "\",\"" + drs[i]["product_saleprice"]
                    + "\",\"" + drs[i]["product_price"]
                    + "\",\"" + (Convert.ToInt32(drs[i]["order_kp"].ToString()) == 1 ? "K" : "B")
                    + "\",\"" + drs[i]["product_uses"]
                    + "\",\"" + drs[i]["remark"]
                    + "\",\"" + drs[i]["submitdate"]
                    + "\",\"" + drs[i]["workshop_name"]
                    + "\",\"" + drs[i]["produce_weight"]
                    + "\",\"" + drs[i]["produce_number"]
                    + "\",\"" + drs[i]["produce_date"]
                    + "\",\"" + drs[i]["custom_id"]
                    + "\",\"" + drs[i]["orderdetail_id"]
                    + "\",\"" + drs[i]["workshop_id"]
                    + "\",\"" + drs[i]["deliver_weight"]
                    + "\"]}";
            }
            // The header is built last, because records needs the number of matched rows.
            strResult = "{\"page\":\"1\",\"total\":1,\"records\":\"" + drs.Length + "\",\"rows\":[" + strResult + "]}";
            Response.Write(strResult);
        }
            
        /// <summary>
        /// 获取订单列表 
        /// </summary>
        
        private void getOrderList_condition(string strid, string strcustid)
        {
            // page and rows must be present and numeric. Otherwise the null reference or the
            // Convert call throws.
            int page = Convert.ToInt32(Request.Params["page"].ToString());
            int rows = Convert.ToInt32(Request.Params["rows"].ToString());
            // The whole query is passed as one quoted argument, so its own quotes are written
            // doubled ('' inside the literal).
            string strSql = "exec p_page_split 'SELECT order_id,v.orderdetail_id, Replace(CONVERT(varchar,receive_date, 111),''/'',''-'') as receive_date, custom_no, custom_name, order_kp,product_name,product_color,product_size,product_weight,product_uses,Replace(CONVERT(varchar, submitdate, 111),''/'',''-'') as submitdate,isnull(e.produce_number,0) as produce_number,isnull(e.produce_weight,0) as produce_weight, (select isnull(sum(deliver_weight),0) from DeliverDetail a,DeliverList b where a.deliver_id = b.deliver_id and b.deliver_proval=1 and a.orderdetail_id=v.orderdetail_id) as deliver_weight,v.product_saleprice from v_orderinfo v left join (select orderdetail_id,sum(produce_number) as produce_number,sum(produce_weight) as produce_weight from produce group by orderdetail_id) e on v.orderdetail_id = e.orderdetail_id where v.order_valid = 0 and (select isnull(sum(task_number),0) from taskdetail where orderdetail_id= v.orderdetail_id)>0 ";

            if (strid.Trim() != "")
            {
                // Everything except digits and commas is stripped, so "12, 15x" becomes "12,15"
                // before it goes into the not-in list.
                strSql = strSql + " and v.orderdetail_id not in (" + Regex.Replace(strid, "[^0-9,]", "") + ")";
            }
            // Everything except digits is stripped from the customer id.
            strSql = strSql + "and v.custom_id =" + Regex.Replace(strcustid, "[^0-9]", "") + " order by receive_date";

            // The page number and page size follow the query as the procedure's next two quoted
            // arguments.
            strSql = strSql + "','" + page + "','" + rows + "'"; 

            DataSet ds = new DBConn().getDataSet(strSql);
            // The code reads the total record count from the third result table and the page rows
            // from the second table.
            int intrecord = Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString());
            // A page of 1 or less is reported as "1". total comes from Dictionary.getpage, given
            // the record count and the page size.
            string strResult = "{\"page\":\"" + ((page - 1)<=0?"1":page.ToString()) + "\",\"total\":" + Dictionary.getpage(intrecord, rows) + ",\"records\":\"" + intrecord + "\",\"rows\":[";
            int i = 0;

            foreach (DataRow dr in ds.Tables[1].Rows)
            {
                if (i > 0)
                {
                    strResult += ",";
                }
                // The cells match getOrderList minus custom_id, including the remaining weight
                // computed the same way.
                strResult += "{\"id\":\"" + dr["orderdetail_id"] + "\",\"cell\":[\"" + dr["orderdetail_id"] + "\",\"" +
                dr["receive_date"] + "\",\"" +
                dr["custom_no"] + "\",\"" +
                dr["custom_name"] + "\",\"" +
                (Convert.ToInt32(dr["order_kp"].ToString()) == 1 ? "K" : "B") + "\",\"" +
                dr["product_name"] + "\",\"" +
                dr["product_color"] + "\",\"" +
                dr["product_size"] + "\",\"" +
                dr["product_weight"] + "\",\"" +
                dr["product_uses"] + "\",\"" +
                dr["submitdate"] + "\",\"" +
                dr["produce_weight"] + "\",\"" +
                dr["deliver_weight"] + "\",\"" +
                (Convert.ToInt32(dr["produce_weight"]) - Convert.ToInt32(dr["deliver_weight"])).ToString() + "\",\"" +
                dr["produce_number"] + "\",\"" +
                dr["product_saleprice"] + "\"]}";
                i++;
            }
            strResult += "]}";
            Response.Write(strResult);
        }

        /// <summary>
        /// 获取出库产品列表
        /// </summary>
        private void GetDeliverList()
        {
            string strSql = "SELECT distinct deliver_id,deliver_no,custom_id,custom_no,custom_name, Replace(CONVERT(varchar, deliver_date, 111),'/','-') as deliver_date,delivertype_id,manager_id,deliver_proval FROM v_deliveryinfo where deliver_proval = 0  order by deliver_date desc";

            DataSet ds = new DBConn().getDataSet(strSql);
            int intrecord = ds.Tables[0].Rows.Count;
            // total is sent here as the string "1", while the other lists send the number 1.
            string strResult = "{\"page\":\"1\",\"total\":\"1\",\"records\":\"" + intrecord.ToString() + "\",\"rows\":[";
            int i = 0;

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                if (i > 0)
                {
                    strResult += ",";
                }
                strResult += "{\"id\":\"" + dr["deliver_id"] + "\",\"cell\":[\"" + dr["deliver_id"] + "\",\"" +
                dr["deliver_no"] + "\",\"" +
                dr["custom_no"] + "\",\"" +
                dr["custom_name"] + "\",\"" +
                dr["deliver_date"] + "\",\"" +
                dr["delivertype_id"] + "\",\"" +
                dr["manager_id"] + "\",\"" +
                dr["deliver_proval"] + "\",\"" +
                (Convert.ToInt32(dr["deliver_proval"]) == 1 ? "已审核" : "未审核") + "\",\"" +
                dr["custom_id"] + "\"]}";
                i++;
            }
            strResult += "]}";
            Response.Write(strResult);
        }

        
        /// <summary>
        /// 条件查询出库单
        /// </summary>
        private void GetDeliverListby(string strcustname, string startdate, string enddate)
        {
            string strSql;
            
            // Each filter is added only when its text is not empty. The end date goes through
            // dateadd(d,1,...) with "<", so the whole end day is included.
            strSql = "SELECT a.deliver_id,deliver_no,c.custom_id,c.custom_no,c.custom_name,Replace(CONVERT(varchar, deliver_date, 111),'/','-') as deliver_date,delivertype_id,a.manager_id,a.deliver_proval FROM DeliverList a, (select distinct deliver_id from DeliverDetail ) b,Custom c where a.deliver_id = b.deliver_id and a.custom_id = c.custom_id "
                   + (strcustname.Length>0?" and custom_name='"+strcustname.Replace("'", "''")+"'":"")
                   + (startdate.Length>0?" and deliver_date>='"+startdate.Replace("'", "''")+"'":"")
                   + (enddate.Length>0?" and deliver_date<dateadd(d,1,'"+enddate.Replace("'", "''")+"')":"")
                   + " order by a.deliver_date desc";

            // The whole result is one page.
            DataSet ds = new DBConn().getDataSet(strSql);
            string strResult = "{\"page\":\"1\",\"total\":1,\"records\":\"" + ds.Tables[0].Rows.Count.ToString() + "\",\"rows\":[";
            int i = 0;

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                if (i > 0)
                {
                    strResult += ",";
                }
                strResult += "{\"id\":\"" + dr["deliver_id"] + "\",\"cell\":[\"" + dr["deliver_id"] + "\",\"" +
                dr["deliver_no"] + "\",\"" +
                dr["custom_no"] + "\",\"" +
                dr["custom_name"] + "\",\"" +
                dr["deliver_date"] + "\",\"" +
                dr["delivertype_id"] + "\",\"" +
                dr["manager_id"] + "\",\"" +
                dr["deliver_proval"] + "\",\"" +
                (Convert.ToInt32(dr["deliver_proval"]) == 1 ? "已审核" : "未审核") + "\",\"" +
                dr["custom_id"] + "\"]}";
                i++;
            }
            strResult += "]}";
            Response.Write(strResult);
        }

        /// <summary>
        /// Returns the lines of one delivery note. They are inner-joined to order and workshop
        /// data, so a line whose order line or workshop has no match is not returned.
        /// </summary>
        private void GetDeliverDetailByid(string strid)
        {
            string strSql;
            // The id is put inside quotes with its own quotes doubled.
            strSql = "SELECT a.deliverdetail_id,v.product_name,v.product_color,v.product_size, a.deliver_weight,v.product_saleprice,v.order_kp, w.f_id as workshop_id,w.f_name as workshop_name,a.deliver_num ,a.orderdetail_id FROM DeliverDetail a,v_orderinfo_all v,PWorkshop w  where a.deliver_id = '" + strid.Replace("'", "''") + "' and a.orderdetail_id = v.orderdetail_id and a.deliver_workshop = w.f_id";

            DataSet ds = new DBConn().getDataSet(strSql);
            string strResult = "{\"page\":\"1\",\"total\":1,\"records\":\"" + ds.Tables[0].Rows.Count.ToString() + "\",\"rows\":[";
            int i = 0;

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                if (i > 0)
                {
                    strResult += ",";
                }
                // The tenth cell is the line amount, weight times sale price as double. For
                // example, 12.5 × 8 gives 100. Weight and number are repeated after it, followed
                // by orderdetail_id, workshop_id and a constant "0".
                strResult += "{\"id\":\"" + dr["deliverdetail_id"] + "\",\"cell\":[\"" + dr["deliverdetail_id"] + "\",\"" +
                dr["product_name"] + "\",\"" +
                dr["product_color"] + "\",\"" +
                dr["product_size"] + "\",\"" +
                dr["deliver_weight"] + "\",\"" +
                dr["product_saleprice"] + "\",\"" +
                (Convert.ToInt32(dr["order_kp"].ToString()) == 1 ? "K" : "B") + "\",\"" +
                dr["workshop_name"] + "\",\"" +
                dr["deliver_num"] + "\",\"" +
                (Convert.ToDouble(dr["deliver_weight"])*Convert.ToDouble(dr["product_saleprice"])) + "\",\"" +
                dr["deliver_weight"] + "\",\"" +
                dr["deliver_num"] + "\",\"" +
                dr["orderdetail_id"] + "\",\"" +
                dr["workshop_id"] + "\",\"0\"]}";
                i++;
            }
            strResult += "]}";
            Response.Write(strResult);
        }
        /// <summary>
        /// 获取订单类型
        /// </summary>
        private void getDeliverType()
        {
            string strResult = "";
            try
            {
                string strSql = "SELECT f_id, f_name FROM DeliverType WHERE f_delete = 0";

                DataSet ds = new DBConn().getDataSet(strSql);
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    strResult += "<option value='" + dr["f_id"] + "'>" + dr["f_name"] + "</option>";
                }
                // On success result is "1" and returnval holds the options. The keys are unquoted,
                // so the text is a JavaScript object literal rather than strict JSON.
                Response.Write("{result :\"1\",returnval :\"" + strResult + "\"}");
            }
            catch (Exception err)
            {
                // Any failure reports result "-1" with the exception message as returnval.
                Response.Write("{result :\"-1\",returnval :\"" + err.Message.ToString() + "\"}");

            }
        }

        /// <summary>
        /// 删除未审核出库单
        /// </summary>
        /// <param name="deliverid"></param>
        private void delDeliverList(string deliverid)
        {
            // Calls p_delDeliverList with the trimmed id. The count it returns is not checked, so
            // the success text is written whenever no exception is thrown.
            try
            {
                int intl = new DBConn().Insert("exec p_delDeliverList '"
                    + deliverid.Trim().Replace("'", "''") + "'");
                Response.Write("{result :\"1\",returnval :\"" + "删除成功" + "\"}");
            }
            catch (Exception err)
            {
                Response.Write("{result :\"-1\",returnval :\"" + err.Message.ToString() + "\"}");
            }
        }

        /// <summary>
        /// 取订单内容
        /// </summary>
        private void getOrderList_()
        {
            DataTable dt = gettable();
            string strResult = string.Empty;
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                if (strResult != string.Empty)
                {
                    strResult += ",";
                }
                // Text columns go through HttpUtility.JavaScriptStringEncode, which escapes
                // quotes, backslashes and control characters so the value can sit inside a JSON
                // string. Numeric and date columns are written as they are.
                strResult += "{\"id\":\"" + dt.Rows[i]["produce_id"] + "\",\"cell\":[\"" + dt.Rows[i]["produce_id"]
                    + "\",\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i]["custom_no"].ToString())
                    + "\",\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i]["custom_name"].ToString())
                    + "\",\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i]["product_name"].ToString())
                    + "\",\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i]["product_color"].ToString())
                    + "\",\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i]["product_size"].ToString())
                    + "\",\"" + dt.Rows[i]["product_weight"]
                    + "\",\"" + dt.Rows[i]["product_saleprice"]
                    + "\",\"" + dt.Rows[i]["product_price"]
                    + "\",\"" + (Convert.ToInt32(dt.Rows[i]["order_kp"].ToString()) == 1 ? "K" : "B")
                    + "\",\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i]["product_uses"].ToString())
                    + "\",\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i]["remark"].ToString())
                    + "\",\"" + dt.Rows[i]["submitdate"]
                    + "\",\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i]["workshop_name"].ToString())
                    + "\",\"" + dt.Rows[i]["produce_weight"]
                    + "\",\"" + dt.Rows[i]["produce_number"]
                    + "\",\"" + dt.Rows[i]["produce_date"]
                    + "\",\"" + dt.Rows[i]["custom_id"]
                    + "\",\"" + dt.Rows[i]["orderdetail_id"]
                    + "\",\"" + dt.Rows[i]["workshop_id"]
                    + "\",\"" + dt.Rows[i]["deliver_weight"]
                    + "\"]}";
            }
            strResult = "{\"page\":\"1\",\"total\":1,\"records\":\"" + dt.Rows.Count + "\",\"rows\":[" + strResult + "]}";
            Response.Write(strResult);
        }

        /// <summary>
        /// 条件查询订单
        /// </summary>
        /// <param name="strid"></param>
        /// <param name="strcustid"></param>
        private void getOrderList_condition_(string strid, string strcustid)
        {
            // An empty strid and an empty strcustid leave the filter empty, and Select then
            // returns all rows.
            string where = string.Empty;
            if (strid.Trim() != "")
            {
                where = "produce_id not in (" + Regex.Replace(strid, "[^0-9,]", "") + ") ";
            }
            // This check uses the raw customer id, so a value with no digits still adds "custom_id
            // =" with nothing after it.
            if (strcustid != string.Empty)
            {
                if (where != string.Empty)
                {
                    where += " and ";
                }
                where = where + " custom_id =" + Regex.Replace(strcustid, "[^0-9]", "");
            }
            // The conditions are evaluated by DataTable.Select against the in-memory copy, not by
            // SQL Server.
            DataRow[] drs = gettable().Select(where);
            string strResult = string.Empty;
            for (int i = 0; i < drs.Length; i++)
            {
                if (strResult != string.Empty)
                {
                    strResult += ",";
                }
                strResult += "{\"id\":\"" + drs[i]["produce_id"] + "\",\"cell\":[\"" + drs[i]["produce_id"]
                    + "\",\"" + drs[i]["custom_no"]
                    + "\",\"" + drs[i]["custom_name"]
                    + "\",\"" + drs[i]["product_name"]
                    + "\",\"" + drs[i]["product_color"]
                    + "\",\"" + drs[i]["product_size"]
                    + "\",\"" + drs[i]["product_weight"]
                    + "\",\"" + drs[i]["product_saleprice"]
                    + "\",\"" + drs[i]["product_price"]
                    + "\",\"" + (Convert.ToInt32(drs[i]["order_kp"].ToString()) == 1 ? "K" : "B")
                    + "\",\"" + drs[i]["product_uses"]
                    + "\",\"" + drs[i]["remark"]
                    + "\",\"" + drs[i]["submitdate"]
                    + "\",\"" + drs[i]["workshop_name"]
                    + "\",\"" + drs[i]["produce_weight"]
                    + "\",\"" + drs[i]["produce_number"]
                    + "\",\"" + drs[i]["produce_date"]
                    + "\",\"" + drs[i]["orderdetail_id"]
                    + "\",\"" + drs[i]["workshop_id"]
                    + "\"]}";
            }
            strResult = "{\"page\":\"1\",\"total\":1,\"records\":\"" + drs.Length + "\",\"rows\":[" + strResult + "]}";
            Response.Write(strResult);
        }
        /// <summary>
        /// 获取可出库的生产记录
        /// </summary>
        private DataTable gettable()
        {
            // deliver_weight here is what remains for the order line at that workshop: all
            // produced weight minus the weight on approved notes. For example, 300 produced and
            // 120 approved gives 180.
            string strSql = "select order_id,v.orderdetail_id, Replace(CONVERT(varchar,receive_date, 111),'/','-') as receive_date, custom_no, custom_name, order_kp,product_name,product_color,product_size,product_weight,product_uses,Replace(CONVERT(varchar, submitdate, 111),'/','-') as submitdate, "
                        + "order_id,v.orderdetail_id, Replace(CONVERT(varchar,receive_date, 111),'/','-') as receive_date, custom_no, custom_name, order_kp,product_name,product_color,product_size,product_weight,product_uses,remark, Replace(CONVERT(varchar, submitdate, 111),'/','-') as submitdate,  "
                        + "produce_id,w.f_id as workshop_id,w.f_name as workshop_name,Replace(CONVERT(varchar, produce_date, 111),'/','-') as produce_date,produce_weight,produce_number, "
                        + "v.product_saleprice,v.product_price,v.custom_id, (select isnull(sum(produce_weight),0) from produce where orderdetail_id =v.orderdetail_id and produce_workshop = w.f_id) -  (select isnull(sum(deliver_weight),0) from v_deliveryinfo where orderdetail_id =v.orderdetail_id  and deliver_workshop = w.f_id and deliver_proval = 1) as deliver_weight "
                        + "from v_orderinfo_all v ,produce p,PWorkshop w where v.orderdetail_id = p.orderdetail_id and p.produce_workshop = w.f_id and w.f_delete = 0 "
                        + "and v.order_valid = 0 and v.order_visual = 0 and v.order_delivery = 0 and v.deliver_flag = 0 and (select isnull(sum(task_number),0) from taskdetail where orderdetail_id= v.orderdetail_id)>0 order by v.orderdetail_id asc ,produce_workshop asc , produce_id asc "; 

            DataTable dt = new DBConn().getDataSet(strSql).Tables[0];
            // Clone copies only the columns, so newDt starts empty with the same schema.
            DataTable newDt = dt.Clone();
            for (int j = 0; j < dt.Rows.Count; j++)
            {

                // A row is skipped when the next row has the same order line and workshop and this
                // row's produce_weight is 0. A group with weights 0, 50, 0 keeps 50 and the last
                // 0, because that 0 has no next row in the same group.
                if (j + 1 < dt.Rows.Count)
                {
                    if ((dt.Rows[j]["orderdetail_id"].ToString() == dt.Rows[(j + 1)]["orderdetail_id"].ToString())
                        && (dt.Rows[j]["workshop_id"].ToString() == dt.Rows[(j + 1)]["workshop_id"].ToString())
                        && (Convert.ToDouble(dt.Rows[j]["produce_weight"].ToString()) == 0))
                    {
                        continue;
                    }
                }
                DataRow dr = newDt.NewRow();
                // The values are copied by column index, which relies on newDt having the same
                // column order, given by Clone.
                for (int i = 0; i < dt.Columns.Count; i++)
                {
                    dr[i] = dt.Rows[j][i];
                }
                newDt.Rows.Add(dr);
            }
            return newDt; 
        }
        /// <summary>
        /// 更改决算标记
        /// </summary>
        /// <param name="orderdetailid">订单编号</param>
        private void changedeliverflag(string orderdetailid)
        {
            try
            {
                string strSql = "update OrderDetail set deliver_flag = 1 where orderdetail_id='" + orderdetailid.Replace("'", "''") + "'";
                // The number of updated rows is ignored, so an id that matches no row still
                // reports success.
                int intl = new DBConn().Update(strSql);
                Response.Write("{result :\"1\",returnval :\"保存成功\"}");
            }
            catch (Exception err)
            {
                Response.Write("{result :\"-1\",returnval :\"" + err.Message.ToString() + "\"}");
            }
            
        }

        /// <summary>
        /// A new delivery note (unapproved) of a customer with its lines; deliverlist holds one line a
        /// "orderdetail_id/weight/number/workshop", the lines separated by ",".
        /// </summary>
        private void saveDeliverList(string deliverno, string customerid, string deliverdate, string delivertype, string deliverlist)
        {
            try
            {
                string conn = DBUnitity.SQLHelper.txtConnectionString;
                // The insert selects from Custom, so manager_id is copied from the customer's row,
                // and a head row is created only when custom_id matches a Custom row. @@IDENTITY
                // then supplies the new deliver_id that the lines link to.
                object id = DBUnitity.SQLHelper.ExecuteScalar(conn, CommandType.Text,
                    "insert into DeliverList (deliver_no, custom_id, deliver_date, delivertype_id, manager_id, deliver_proval) "
                    + "select @no, custom_id, @date, @type, manager_id, 0 from Custom where custom_id = @custid; select @@IDENTITY",
                    new SqlParameter("@no", deliverno), new SqlParameter("@date", Convert.ToDateTime(deliverdate)),
                    new SqlParameter("@type", delivertype), new SqlParameter("@custid", customerid));
                // The head and the lines run as separate statements with no transaction. If a line
                // fails, the head and any earlier lines stay written and the response reports -1.
                AddDeliverLines(id.ToString(), deliverlist);
                Response.Write("{result :\"1\",returnval :\"" + id + "\"}");
            }
            catch (Exception err)
            {
                Response.Write("{result :\"-1\",returnval :\"" + err.Message.ToString() + "\"}");
            }
        }

        /// <summary>
        /// Inserts one DeliverDetail row per line of the list. Empty entries between commas are
        /// skipped, so an empty list inserts nothing.
        /// </summary>
        private static void AddDeliverLines(string deliverid, string lines)
        {
            foreach (string line in lines.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                // A line such as "15/120.5/3/2" gives orderdetail_id 15, weight 120.5, number 3
                // and workshop 2. A line with fewer than four parts throws
                // IndexOutOfRangeException.
                string[] f = line.Split('/');
                // The parts are sent as string parameters, and SQL Server converts them to the
                // column types. A part that cannot be converted fails the statement.
                DBUnitity.SQLHelper.ExecuteNonQuery(DBUnitity.SQLHelper.txtConnectionString, CommandType.Text,
                    "insert into DeliverDetail (deliver_id, orderdetail_id, deliver_weight, deliver_num, deliver_workshop) values (@id, @detail, @weight, @num, @workshop)",
                    new SqlParameter("@id", deliverid), new SqlParameter("@detail", f[0]), new SqlParameter("@weight", f[1]),
                    new SqlParameter("@num", f[2]), new SqlParameter("@workshop", f[3]));
            }
        }

        /// <summary>
        /// Edits a delivery note: its head, added lines (as for saveDeliverList), changed lines
        /// ("deliverdetail_id/weight/number/workshop") and deleted lines (ids). With deliverproval "1" the note is
        /// approved and the customer's arrears record written: subcount the weight, submoney the money, and the
        /// running arrears after it.
        /// </summary>
        private void modiDeliverList(string deliverid, string deliverno, string customerid, string deliverdate, string delivertype, string deliverproval,
            string addlist, string modilist, string dellist, string managerid, string subcount, string submoney)
        {
            try
            {
                string conn = DBUnitity.SQLHelper.txtConnectionString;
                // The head update leaves manager_id and deliver_proval unchanged. managerid is
                // used only for the arrears record.
                DBUnitity.SQLHelper.ExecuteNonQuery(conn, CommandType.Text,
                    "update DeliverList set deliver_no = @no, custom_id = @custid, deliver_date = @date, delivertype_id = @type where deliver_id = @id",
                    new SqlParameter("@no", deliverno), new SqlParameter("@custid", customerid), new SqlParameter("@date", Convert.ToDateTime(deliverdate)),
                    new SqlParameter("@type", delivertype), new SqlParameter("@id", deliverid));
                AddDeliverLines(deliverid, addlist);
                // Changed lines are matched on both deliverdetail_id and deliver_id, so an id
                // belonging to another note updates nothing.
                foreach (string line in modilist.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    string[] f = line.Split('/');
                    DBUnitity.SQLHelper.ExecuteNonQuery(conn, CommandType.Text,
                        "update DeliverDetail set deliver_weight = @weight, deliver_num = @num, deliver_workshop = @workshop where deliverdetail_id = @detail and deliver_id = @id",
                        new SqlParameter("@weight", f[1]), new SqlParameter("@num", f[2]), new SqlParameter("@workshop", f[3]),
                        new SqlParameter("@detail", f[0]), new SqlParameter("@id", deliverid));
                }
                // Deletions are restricted to this note's own lines in the same way.
                foreach (string detail in dellist.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    DBUnitity.SQLHelper.ExecuteNonQuery(conn, CommandType.Text, "delete from DeliverDetail where deliverdetail_id = @detail and deliver_id = @id",
                        new SqlParameter("@detail", detail), new SqlParameter("@id", deliverid));
                }
                if (deliverproval == "1")
                {
                    // The update matches only while deliver_proval is still 0. Approving the same
                    // note a second time therefore changes 0 rows and writes no second arrears
                    // record.
                    int approved = DBUnitity.SQLHelper.ExecuteNonQuery(conn, CommandType.Text,
                        "update DeliverList set deliver_proval = 1 where deliver_id = @id and deliver_proval = 0", new SqlParameter("@id", deliverid));
                    // subcount and submoney are stored exactly as sent. They are not summed from
                    // the note's lines here.
                    if (approved > 0)
                    {
                        // arrearage_money is the customer's running arrears: the last record's plus this note's money.
                        DBUnitity.SQLHelper.ExecuteNonQuery(conn, CommandType.Text,
                            "insert into HistoryArrearage (custom_id, manager_id, arrearage_money, recorddate, weight, balance) select @custid, @manager, "
                            + "isnull((select arrearage_money from HistoryArrearage where arrearage_id = (select max(arrearage_id) from HistoryArrearage where custom_id = @custid)), 0) + @money, @date, @weight, @money",
                            new SqlParameter("@custid", customerid), new SqlParameter("@manager", managerid), new SqlParameter("@money", submoney),
                            new SqlParameter("@date", Convert.ToDateTime(deliverdate)), new SqlParameter("@weight", subcount));
                    }
                }
                // The success text is written only after every step has run without an exception.
                Response.Write("{result :\"1\",returnval :\"保存成功\"}");
            }
            catch (Exception err)
            {
                // Steps that ran before the failure stay applied, because none of them share a
                // transaction.
                Response.Write("{result :\"-1\",returnval :\"" + err.Message.ToString() + "\"}");
            }
        }
    }
}
