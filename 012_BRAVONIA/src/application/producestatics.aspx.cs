/*
 * Backs a production-recording page. It lists orders open for production and recorded production
 * entries, and it adds, edits or deletes entries, dispatching on the action parameter. The list
 * handlers build an inner SELECT, embed it as a quoted literal in a call to p_page_split, and turn
 * the second and third returned tables into paged rows/row/cell XML. The session values userid and
 * uservis scope the lists: uservis "1" sees every row, and anything else sees only rows with a
 * matching user_id. After each successful save or delete, the order detail's produce_flag is
 * recomputed from total produced weight, and updateorderstate then rolls those flags up into the
 * order list's order_produce.
 */
using System;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml;
using DBUnitity;

namespace BRAVONIA.application
{
    public partial class producestatics : System.Web.UI.Page
    {
        /// <summary>
        /// Response text shared with the handlers; saveproduce builds it across several steps.
        /// </summary>
        String result = String.Empty;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Convert.ToString turns a missing session value into an empty string instead of
            // throwing. Request parameters must be present because ToString is called on each.
            String act = Request.Params["action"].ToString();
            switch (act)
            {
                case "order":
                    result = getorderlist(Convert.ToString(Session["userid"]), Convert.ToString(Session["uservis"]), Request.Params["rows"].ToString(), Request.Params["page"].ToString());
                    break;
                case "sorder":
                    result = getsorderlist(Request.Params["custom"].ToString(), Request.Params["model"].ToString(), Convert.ToString(Session["userid"]), Convert.ToString(Session["uservis"]), Request.Params["rows"].ToString(), Request.Params["page"].ToString());
                    break;
                case "produce":
                    result = getproducelist(Convert.ToString(Session["userid"]), Convert.ToString(Session["uservis"]), Request.Params["rows"].ToString(), Request.Params["page"].ToString()); 
                    break;
                case "save":
                    result = saveproduce(Request.Params["oper"].ToString(), Convert.ToString(Session["userid"]));
                    break;
                case "del":
                    result = delproduce();
                    break;
                default:
                    break;
            }
            Response.ContentType = "text/xml";   
            Response.Write(result);
        }

        /// <summary>
        /// Numeric request values are re-printed through decimal parsing before being spliced
        /// unquoted into SQL. Input that does not parse becomes an empty string.
        /// </summary>
        private static String sqlnum(String value)
        {
            decimal number;
            if (decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, out number))
            {
                return number.ToString(CultureInfo.InvariantCulture);
            }
            return String.Empty;
        }

        /// <summary>
        /// Doubles single quotes for a quoted SQL literal. Nested literals need one pass per level,
        /// as getsorderlist does.
        /// </summary>
        private static String sqlstr(String value)
        {
            return value.Replace("'", "''");
        }

        private String getorderlist(String userid,String visflag, String rows, String pageindex)
        {
            String sql = String.Empty;
            if (visflag == "1")
            {
                // The inner query is later wrapped in quotes for p_page_split, so its own literals
                // use doubled quotes: ''B'' reaches the procedure as 'B'. An order_kp of 0 shows
                // as B, and any other value as K.
                sql = "select orderdetail_id,receive_date,order_date,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN ''B'' ELSE ''K'' END AS order_kp,product_uses,remark,submitdate,task_num ,produce_num from v_orderforproduce ";
            }
            else
            {
                sql = "select orderdetail_id,receive_date,order_date,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN ''B'' ELSE ''K'' END AS order_kp,product_uses,remark,submitdate,task_num,produce_num from v_orderforproduce  where user_id=" + sqlnum(userid);
            }
            // p_page_split receives the query text, page index and page size. Its second table
            // (index 1) holds the page's rows, and its third (index 2) holds the total row count
            // in its first cell.
            String SqlSelectOnePageResult = "exec p_page_split '" + sql + "'," + sqlnum(pageindex) + "," + sqlnum(rows);
            DataSet dsSerch = new DBConn().getDataSet(SqlSelectOnePageResult);
            XmlDocument xd = new XmlDocument();
            XmlElement qxel = xd.CreateElement("rows");
            // The header and rows are written only when the page has rows; otherwise the output is
            // an empty rows element.
            if (dsSerch.Tables[1].Rows.Count > 0)
            {
                XmlElement pxel = xd.CreateElement("page");
                // page echoes the request value as given.
                pxel.InnerText = pageindex;
                qxel.AppendChild(pxel);
                XmlElement txel = xd.CreateElement("total");
                // Total pages is the record count divided by the page size, rounded up. With 45
                // records at 20 per page, 45 % 20 = 5 > 0, so 45 / 20 + 1 = 3; 40 records give
                // exactly 2. A page size of 0 throws DivideByZeroException.
                txel.InnerText = Convert.ToInt32(dsSerch.Tables[2].Rows[0][0].ToString()) % (Convert.ToInt32(rows)) > 0 ? (Convert.ToInt32(dsSerch.Tables[2].Rows[0][0].ToString()) / (Convert.ToInt32(rows)) + 1).ToString() : (Convert.ToInt32(dsSerch.Tables[2].Rows[0][0].ToString()) / (Convert.ToInt32(rows))).ToString();
                qxel.AppendChild(txel);
                XmlElement nxel = xd.CreateElement("records");
                nxel.InnerText = dsSerch.Tables[2].Rows[0][0].ToString();
                qxel.AppendChild(nxel);

                foreach (DataRow dr in dsSerch.Tables[1].Rows)
                {
                    XmlElement rowxel = xd.CreateElement("row");
                    rowxel.SetAttribute("id", dr["orderdetail_id"].ToString());
                    foreach (DataColumn dc in dsSerch.Tables[1].Columns)
                    {
                        XmlElement cellxel = xd.CreateElement("cell");
                        if (dc.ColumnName == "order_date" || dc.ColumnName == "receive_date" || dc.ColumnName == "submitdate")
                        {
                            // Date columns are reformatted as yyyy-MM-dd after a round trip
                            // through a string in the current culture. A DBNull value becomes an
                            // empty string, which Convert.ToDateTime rejects with a
                            // FormatException.
                            cellxel.InnerText = Convert.ToDateTime(dr[dc.ColumnName].ToString()).ToString("yyyy-MM-dd");
                        }
                        else
                        {
                            cellxel.InnerText = dr[dc.ColumnName].ToString();
                        }
                        // A column named rowstat, in any letter case, is left out of the cells.
                        // All other columns appear in query order.
                        if (dc.ColumnName.ToLower() != "rowstat")
                        {
                            rowxel.AppendChild(cellxel);
                        }
                    }
                    qxel.AppendChild(rowxel);
                }
            }
            xd.AppendChild(qxel);
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += xd.InnerXml;
            return result;
        }

        private String getsorderlist(String custom,String model,String userid, String visflag, String rows, String pageindex)
        {
            String sql = String.Empty;            
            String condition = string.Empty;
            // Each non-empty filter adds an AND clause. The unrestricted query therefore starts
            // with where 1=1 so the clauses have something to attach to.
            if (!custom.Equals(""))
            {
                // sqlstr runs twice because the pattern sits in a literal inside a literal. O'Hara
                // becomes O''Hara, then O''''Hara, which the outer literal unescapes to O''Hara
                // inside the inner query, matching O'Hara. Percent and underscore in the input
                // keep their LIKE meaning.
                condition += "  and custom_name like ''%" + sqlstr(sqlstr(custom)) + "%''";
            }
            if (!model.Equals(""))
            {
                condition += "  and product_size like ''%" + sqlstr(sqlstr(model)) + "%''";
            }
            if (visflag == "1")
            {
                sql = "select orderdetail_id,receive_date,order_date,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN ''B'' ELSE ''K'' END AS order_kp,product_uses,remark,submitdate,task_num ,produce_num from v_orderforproduce where 1=1 "+condition;
            }
            else
            {
                // Restricted users get the user_id filter, and the optional conditions follow it
                // directly.
                sql = "select orderdetail_id,receive_date,order_date,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN ''B'' ELSE ''K'' END AS order_kp,product_uses,remark,submitdate,task_num,produce_num from v_orderforproduce  where user_id=" + sqlnum(userid) + condition;
            }
            // This is the same paging call and result layout as in getorderlist.
            String SqlSelectOnePageResult = "exec p_page_split '" + sql + "'," + sqlnum(pageindex) + "," + sqlnum(rows);
            DataSet dsSerch = new DBConn().getDataSet(SqlSelectOnePageResult);
            XmlDocument xd = new XmlDocument();
            XmlElement qxel = xd.CreateElement("rows");
            if (dsSerch.Tables[1].Rows.Count > 0)
            {
                XmlElement pxel = xd.CreateElement("page");
                pxel.InnerText = pageindex;
                qxel.AppendChild(pxel);
                XmlElement txel = xd.CreateElement("total");
                txel.InnerText = Convert.ToInt32(dsSerch.Tables[2].Rows[0][0].ToString()) % (Convert.ToInt32(rows)) > 0 ? (Convert.ToInt32(dsSerch.Tables[2].Rows[0][0].ToString()) / (Convert.ToInt32(rows)) + 1).ToString() : (Convert.ToInt32(dsSerch.Tables[2].Rows[0][0].ToString()) / (Convert.ToInt32(rows))).ToString();
                qxel.AppendChild(txel);
                XmlElement nxel = xd.CreateElement("records");
                nxel.InnerText = dsSerch.Tables[2].Rows[0][0].ToString();
                qxel.AppendChild(nxel);

                foreach (DataRow dr in dsSerch.Tables[1].Rows)
                {
                    XmlElement rowxel = xd.CreateElement("row");
                    rowxel.SetAttribute("id", dr["orderdetail_id"].ToString());
                    foreach (DataColumn dc in dsSerch.Tables[1].Columns)
                    {
                        XmlElement cellxel = xd.CreateElement("cell");
                        if (dc.ColumnName == "order_date" || dc.ColumnName == "receive_date" || dc.ColumnName == "submitdate")
                        {
                            cellxel.InnerText = Convert.ToDateTime(dr[dc.ColumnName].ToString()).ToString("yyyy-MM-dd");
                        }
                        else
                        {
                            cellxel.InnerText = dr[dc.ColumnName].ToString();
                        }
                        if (dc.ColumnName.ToLower() != "rowstat")
                        {
                            rowxel.AppendChild(cellxel);
                        }

                    }
                    qxel.AppendChild(rowxel);
                }
            }
            xd.AppendChild(qxel);
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += xd.InnerXml;
            return result;
        }

        private String getproducelist(String userid, String visflag, String rows, String pageindex)
        {
            String sql = String.Empty;
            if (visflag == "1")
            {
                // Dates are formatted inside the query (style 111 with slashes swapped for dashes,
                // quotes doubled for the outer literal), so this list does no date conversion in
                // C#.
                sql = "select produce_id,orderdetail_id,Replace(CONVERT(varchar, receive_date, 111),''/'',''-'') as receive_date,custom_no,custom_name,product_name,product_color,product_size,product_weight,CASE WHEN order_kp=0 THEN ''B'' ELSE ''K'' END AS order_kp,product_uses,Replace(CONVERT(varchar, submitdate, 111),''/'',''-'') as submitdate,workshop_id,produce_workshop,produce_weight,produce_number,Replace(CONVERT(varchar, produce_date, 111),''/'',''-'') as produce_date from v_producelist ";
            }
            else
            {
                sql = "select produce_id,orderdetail_id,Replace(CONVERT(varchar, receive_date, 111),''/'',''-'') as receive_date,custom_no,custom_name,product_name,product_color,product_size,product_weight,CASE WHEN order_kp=0 THEN ''B'' ELSE ''K'' END AS order_kp,product_uses,Replace(CONVERT(varchar, submitdate, 111),''/'',''-'') as submitdate,workshop_id,produce_workshop,produce_weight,produce_number,Replace(CONVERT(varchar, produce_date, 111),''/'',''-'') as produce_date from v_producelist where user_id=" + sqlnum(userid);
            }
            String SqlSelectOnePageResult = "exec p_page_split '" + sql + "'," + sqlnum(pageindex) + "," + sqlnum(rows);
            DataSet dsSerch = new DBConn().getDataSet(SqlSelectOnePageResult);
            XmlDocument xd = new XmlDocument();
            XmlElement qxel = xd.CreateElement("rows");
            if (dsSerch.Tables[1].Rows.Count > 0)
            {
                XmlElement pxel = xd.CreateElement("page");
                pxel.InnerText = pageindex;
                qxel.AppendChild(pxel);
                XmlElement txel = xd.CreateElement("total");
                txel.InnerText = Convert.ToInt32(dsSerch.Tables[2].Rows[0][0].ToString()) % (Convert.ToInt32(rows)) > 0 ? (Convert.ToInt32(dsSerch.Tables[2].Rows[0][0].ToString()) / (Convert.ToInt32(rows)) + 1).ToString() : (Convert.ToInt32(dsSerch.Tables[2].Rows[0][0].ToString()) / (Convert.ToInt32(rows))).ToString();
                qxel.AppendChild(txel);
                XmlElement nxel = xd.CreateElement("records");
                nxel.InnerText = dsSerch.Tables[2].Rows[0][0].ToString();
                qxel.AppendChild(nxel);

                foreach (DataRow dr in dsSerch.Tables[1].Rows)
                {
                    XmlElement rowxel = xd.CreateElement("row");
                    // Rows here are keyed by produce_id, not orderdetail_id.
                    rowxel.SetAttribute("id", dr["produce_id"].ToString());
                    foreach (DataColumn dc in dsSerch.Tables[1].Columns)
                    {
                        XmlElement cellxel = xd.CreateElement("cell");
                        cellxel.InnerText = dr[dc.ColumnName].ToString();
                        if (dc.ColumnName.ToLower() != "rowstat")
                        {
                            rowxel.AppendChild(cellxel);
                        }

                    }
                    qxel.AppendChild(rowxel);
                }
            }
            xd.AppendChild(qxel);
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += xd.InnerXml;
            return result;
        }

        private String saveproduce(String oper, String userid)
        {
            // weight and pdate are quote-escaped and stored as quoted strings, while rowid, oid
            // and pshop pass through sqlnum. num is quote-escaped on insert but normalized by
            // sqlnum on update.
            String weight = sqlstr(Request["pw"].ToString());
            String num = Request["pnum"].ToString();
            String pdate = sqlstr(Request["pdate"].ToString());
            String rowid = sqlnum(Request["rowid"].ToString());
            String oid = sqlnum(Request["oid"].ToString());
            String pshop = sqlnum(Request["pshop"].ToString());
            String sql = string.Empty;
            int ret = 0;
            if (oper == "add")
            {
                // The insert and SELECT @@identity run as one batch, so the new produce_id comes
                // back in the same call and is read from the first result table.
                sql = "insert into produce(orderdetail_id,produce_weight,produce_number,produce_workshop,produce_date,user_id) values(" + oid + ",'" + weight + "','" + sqlstr(num) + "'," + pshop + ",'" + pdate + "'," + sqlnum(userid) + ") SELECT @@identity as produceid";
                DataSet dstmp = new DataSet();

                // Any exception from the insert sets ret to 0, which yields result "-1" and skips
                // the flag updates.
                try
                {
                    dstmp = new DBConn().getDataSet(sql);
                    ret = 1;
                }
                catch (Exception ex)
                {
                    ret = 0;
                }
                if (ret > 0)
                {
                    String pid = dstmp.Tables[0].Rows[0]["produceid"].ToString();
                    result = "{result :\"1\",returnval :\"生产统计添加成功\",id:\"" + pid.ToString() + "\"}";
                }
                else
                {
                    result = "{result :\"-1\",returnval :\"插入失败\"}";
                }
            }
            else
            {
                // The edit sets the success text regardless of ret. ret only decides whether the
                // flag recalculation below runs, and a zero-row update keeps that text.
                sql = "update produce set produce_weight='" + weight + "',produce_number=" + sqlnum(num) + ",produce_workshop=" + pshop + ",produce_date='" + pdate + "' where produce_id=" + rowid;
                ret = new DBConn().Update(sql);
                result = "{result :\"1\",returnval :\"生产统计修改成功\"}";
            }
            // This runs after a successful insert or an update that touched at least one row. oid
            // must be sent in both cases, because the flags are keyed on it.
            if (ret > 0)
                {
                //update orderdetail production freg
                sql = "select (isnull(sum(produce_weight),0) - (select isnull(product_weight,0) from orderdetail where orderdetail_id=" + oid + ") )as pweight from produce where produce_weight>0 and orderdetail_id =" + oid;
                DataTable worktmp = new DBConn().getDataSet(sql).Tables[0];
                if (worktmp.Rows.Count > 0)
                    {
                        double proweight = Convert.ToDouble(worktmp.Rows[0][0].ToString());
                        // pweight of 100 or more sets produce_flag 1 and returns result "0" with
                        // the excess in the message. From -50 up to 100 the flag is also 1, and
                        // below -50 it is 0. With 1000 ordered, producing 1120 gives 120
                        // (overrun), 960 gives -40 (flag 1), and 900 gives -100 (flag 0).
                        if (proweight >= 100)
                        {
                            // The entry is already saved at this point; result "0" only carries
                            // the overrun warning.
                            result = "{result :\"0\",returnval :\"操作成功,总计生产数量超过订货数量(" + proweight.ToString() + ")\"}";
                            new DBConn().Update("update orderdetail set produce_flag=1 where orderdetail_id=" + oid);
                        }
                        else
                        {
                            if (proweight >= -50)
                            {
                                new DBConn().Update("update orderdetail set produce_flag=1 where orderdetail_id=" + oid);
                                result = "{result :\"1\",returnval :\"生产统计修改成功\"}";
                            }
                            else
                            { 
                                result = "{result :\"1\",returnval :\"生产统计修改成功\"}";
                                new DBConn().Update("update orderdetail set produce_flag=0 where orderdetail_id=" + oid);
                            }
                        }
                    }
                    // This must come after produce_flag is written, because the roll-up counts the
                    // flags just set.
                    updateorderstate(oid, oper);
                }
            return result;
}

        private String delproduce()
        {
            // The delete uses only rowid, but oid must still be supplied so the order detail's
            // flag can be recomputed.
            String rowid = sqlnum(Request["rowid"].ToString());
            String sql = String.Empty;
            sql = "delete  from produce where produce_id=" + rowid;
            int ret = new DBConn().Delete(sql);
            String oid = sqlnum(Request["oid"].ToString());
            if (ret > 0)
            {
                // This uses the same pweight calculation and thresholds as saveproduce, without
                // the overrun message. With no positive entries left the sum is 0, so 1000 ordered
                // gives -1000 and flag 0.
                sql = "select (isnull(sum(produce_weight),0) - (select isnull(product_weight,0) from orderdetail where orderdetail_id=" + oid + ")) as pweight from produce where produce_weight>0 and orderdetail_id=" + oid;
                DataTable worktmp = new DBConn().getDataSet(sql).Tables[0];
                if (worktmp.Rows.Count > 0)
                {
                    double proweight = Convert.ToDouble(worktmp.Rows[0][0].ToString());
                    if (proweight >= 100)
                    {
                        new DBConn().Update("update orderdetail set produce_flag=1 where orderdetail_id=" + oid);
                    }
                    else
                    {
                        if (proweight >= -50)
                        {
                            new DBConn().Update("update orderdetail set produce_flag=1 where orderdetail_id=" + oid);
                        }
                        else
                        {
                            new DBConn().Update("update orderdetail set produce_flag=0 where orderdetail_id=" + oid);
                        }
                    }
                }
                // The updated flag is rolled up to the order list before success is reported.
                updateorderstate(oid, "del");
                return "{result :\"1\",returnval :\"生产统计删除成功\"}";
            }
            else
            {
                // A delete that matched no row skips every flag update.
                return "{result :\"-1\",returnval :\"生产统计删除出错\"}";
            }
        }

        /// <summary>
        /// update order status
        /// </summary>
        /// <param name="oid">orderdetail id</param>
        /// <param name="oper">operator(add,edit,del)</param>
        private void updateorderstate(String oid,String oper)
        {
            String sql = string.Empty;
            // oid is normalized again; a value that already went through sqlnum comes back
            // unchanged.
            oid = sqlnum(oid);

            //update orderlist produce flag
            sql = "select orderdetail_id from orderdetail where produce_flag =0 and orderlist_id =(select orderlist_id from orderdetail where orderdetail_id=" + oid + ")";
            // yy counts the details in the same order list whose produce_flag is still 0,
            // including this detail. With flags 1, 1 and 0, yy is 1 and order_produce becomes 0;
            // it becomes 1 only when no 0 flag remains.
            int yy = new DBConn().getDataSet(sql).Tables[0].Rows.Count;
            if (yy == 0)
            {
                sql = "update orderlist set order_produce=1 where order_id=(select b.orderlist_id from orderdetail b where b.orderdetail_id=" + oid + ")";
            }
            else
            {
                sql = "update orderlist set order_produce=0 where order_id=(select b.orderlist_id from orderdetail b where b.orderdetail_id=" + oid + ")";
            }
            int ret = new DBConn().Update(sql);
        }

    }
}
