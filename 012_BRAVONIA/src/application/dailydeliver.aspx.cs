/*
 * Serves a daily delivery report and a workshop pick list, chosen by the action request parameter.
 * For "daily", the filter values are normalized by sqlnum or quote-escaped by sqlstr, built into a
 * WHERE clause over v_dailydeliver, and the matching rows plus one summed row are rendered as
 * single-page rows/row/cell XML. For "bind", active workshops are returned as an object literal
 * whose first entry has id -1, the same value getdailydeliver reads as no workshop filter. Both
 * handlers write the shared result field, which Page_Load sends as the response body.
 */
using System;
using System.Data;
using System.Globalization;
using System.Xml;
using DBUnitity;

namespace BRAVONIA.application
{
    public partial class dailydeliver : System.Web.UI.Page
    {
        /// <summary>
        /// Response text shared by the handlers; it stays empty when action matches no case, so the
        /// page then sends an empty body.
        /// </summary>
        String result = String.Empty;
        protected void Page_Load(object sender, EventArgs e)
        {
            // Every parameter read in the chosen case must be present, because ToString is called
            // on each Request.Params value.
            String act = Request.Params["action"].ToString();
            switch (act)
            {
                case "daily":
                    result = getdailydeliver(Request.Params["begin"].ToString(), Request.Params["end"].ToString(), Request.Params["kb"].ToString(), Request.Params["workshop"].ToString(), Request.Params["pricelist"].ToString(), Request.Params["price"].ToString());
                    break;
                case "bind":
                    result = getbind();
                    break;
                default:
                    break;
            }
            // The content type is text/xml for both actions, although bind produces a
            // brace-delimited object literal rather than XML.
            Response.ContentType = "text/xml";
            Response.Write(result);
        }

        /// <summary>
        /// Reduces a value to a plain invariant-culture decimal so it can be spliced unquoted into
        /// SQL: " 1,250.5" prints as "1250.5". Input that does not parse, such as "abc" or an empty
        /// string, comes back empty, so nothing follows the operator it was meant to complete.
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
        /// Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. O'Neil
        /// becomes O''Neil.
        /// </summary>
        private static String sqlstr(String value)
        {
            return value.Replace("'", "''");
        }

        private String getdailydeliver(String begin, String end, String kp, String workshop, String pricelist, String price)
        {
            String sql = String.Empty;
            String strwhere = String.Empty;
            String  security=String.Empty;
            // Price is normalized once here. pricelist picks the comparison: "0" keeps sale prices
            // at or above price, "1" keeps those at or below, and any other value leaves security
            // empty.
            price = sqlnum(price);
            if (pricelist=="0")
            {
                security = ">=";
            }
            else if (pricelist=="1")
            {
                security = "<=";
            }
            // The two date branches differ only in the date test. In both, every inner branch
            // appends the same price filter when pricelist is not "-1", so kp, workshop and
            // pricelist act as three independent filters, with "-1" meaning skip. begin and end
            // are compared as strings, so the same day written two ways takes the range branch,
            // which still selects that one day.
            if (begin == end)
            {
                // datediff(day, deliver_date, begin) = 0 keeps rows delivered on that calendar
                // day, whatever their time of day.
                strwhere = " Where datediff(day,a.deliver_date,'" + sqlstr(begin) + "')=0";
                if (kp != "-1")
                {
                    strwhere += " and order_kpid=" + sqlnum(kp);
                    if (workshop != "-1")
                    {
                        strwhere += " and deliver_workshop=" + sqlnum(workshop);
                        if (pricelist != "-1")
                        {
                            strwhere += " and product_saleprice" + security + price;
                        }
                    }
                    else
                    {
                        if (pricelist != "-1")
                        {
                            strwhere += " and product_saleprice" + security + price;
                        }
                    }
                }
                else
                {
                    if (workshop != "-1")
                    {
                        strwhere += " and deliver_workshop=" + sqlnum(workshop);
                        if (pricelist != "-1")
                        {
                            strwhere += " and product_saleprice" + security + price;
                        }
                    }
                    else
                    {
                        if (pricelist != "-1")
                        {
                            strwhere += " and product_saleprice" + security + price;
                        }
                    }
                }
            }
            else
            {
                // This is an inclusive day range: the first test needs deliver_date on or after
                // begin, the second on or before end. With begin on day 3 and end on day 5,
                // deliveries on days 3, 4 and 5 pass.
                strwhere = " Where datediff(day,a.deliver_date,'" + sqlstr(begin) + "')<=0 and datediff(day,a.deliver_date,'" + sqlstr(end) + "')>=0 ";
                if (kp != "-1")
                {
                    strwhere += " and order_kpid=" + sqlnum(kp);
                    if (workshop != "-1")
                    {
                        strwhere += " and deliver_workshop=" + sqlnum(workshop);
                        if (pricelist != "-1")
                        {
                            strwhere += " and product_saleprice" + security + price;
                        }
                    }
                    else
                    {
                        if (pricelist != "-1")
                        {
                            strwhere += " and product_saleprice" + security + price;
                        }
                    }
                }
                else
                {
                    if (workshop != "-1")
                    {
                        strwhere += " and deliver_workshop=" + sqlnum(workshop);
                        if (pricelist != "-1")
                        {
                            strwhere += " and product_saleprice" + security + price;
                        }
                    }
                    else
                    {
                        if (pricelist != "-1")
                        {
                            strwhere += " and product_saleprice" + security + price;
                        }
                    }
                }
            }
            // Dates use SQL Server style 111 (yyyy/mm/dd) with the slashes replaced, giving
            // yyyy-mm-dd.
            sql = "select deliverdetail_id,Replace(CONVERT(varchar, a.receive_date, 111),'/','-') as receive_date,Replace(CONVERT(varchar, a.task_date, 111),'/','-') as task_date,custom_no,custom_name,product_name,product_color,product_size,product_weight,convert( varchar,product_saleprice,8) as product_saleprice,product_price, order_kb,product_uses, workshop, produce_num, produce_weight, Replace(CONVERT(varchar, a.produce_date, 111),'/','-') as produce_date, deliver_balance,deliver_weight,Replace(CONVERT(varchar, a.deliver_date, 111),'/','-') as deliver_date, deliver_type from v_dailydeliver a" + strwhere;
            //total
            String strsql = "select '0' as deliverdetail_id,'合计' as receive_date,' ' as task_date,' ' as custom_no,' ' as custom_name,' ' as product_name, ' ' as product_color,' ' as product_size,' ' as product_weight,' ' as product_saleprice,' ' as product_price, ' ' as order_kb, ' ' as product_uses, ' ' as workshop, ' ' as produce_num, ' ' as produce_weight, ' ' as produce_date,sum(deliver_balance) as deliver_balance,sum(deliver_weight) as deliver_weight,' ' as deliver_date, ' ' as deliver_type from v_dailydeliver a" + strwhere + " ";
            // The summary query matches all 21 columns by position, as UNION ALL requires. It has
            // no GROUP BY, so it yields exactly one row, with id 0 and sums that are NULL when
            // nothing matches.
            sql = sql + " union all " + strsql;
            DataSet dsSerch = new DBConn().getDataSet(sql);
            XmlDocument xd = new XmlDocument();
            XmlElement qxel = xd.CreateElement("rows");
            // Because of the summary row, this count is at least 1 whenever the query runs, so the
            // header is written and records includes that row. page and total are fixed at 1
            // because no paging is applied.
            if (dsSerch.Tables[0].Rows.Count > 0)
            {
                XmlElement pxel = xd.CreateElement("page");
                pxel.InnerText = "1";
                qxel.AppendChild(pxel);
                XmlElement txel = xd.CreateElement("total");
                txel.InnerText = "1";
                qxel.AppendChild(txel);
                XmlElement nxel = xd.CreateElement("records");
                nxel.InnerText = dsSerch.Tables[0].Rows.Count.ToString();
                qxel.AppendChild(nxel);

                foreach (DataRow dr in dsSerch.Tables[0].Rows)
                {
                    XmlElement rowxel = xd.CreateElement("row");
                    rowxel.SetAttribute("id", dr["deliverdetail_id"].ToString());
                    foreach (DataColumn dc in dsSerch.Tables[0].Columns)
                    {
                        XmlElement cellxel = xd.CreateElement("cell");
                        String celltmp = String.Empty;
                        switch (dc.ColumnName)
                        {
                            // These three columns pass through Dictionary.Precision. Every other
                            // column is written as its raw string, one cell per column in query
                            // order.
                            case "product_saleprice":
                            case "product_price":
                            case "deliver_balance":
                                celltmp = Dictionary.Precision(dr[dc.ColumnName].ToString());
                                break;
                            default:
                                celltmp = dr[dc.ColumnName].ToString();
                                break;
                        }
                        cellxel.InnerText = celltmp;
                        rowxel.AppendChild(cellxel);
                    }
                    qxel.AppendChild(rowxel);
                }
            }
            xd.AppendChild(qxel);
            // The declaration is prepended as text because the document holds no declaration node
            // and InnerXml would omit it.
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += xd.InnerXml;
            return result;
        }

        private String getbind()
        {
            // Only workshops with f_delete=0 are listed, in f_id order.
            DataSet ds = new DBConn().getDataSet("select f_id,f_name from pworkshop where f_delete=0 order by f_id");
            result = "{result:";
            if (ds.Tables[0].Rows.Count > 0)
            {
                // The placeholder entry comes first, and its id -1 is the value getdailydeliver
                // treats as no workshop filter.
                result += "\"1\",returnval:[{'id':'-1','val':'请选择'}";
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    // Keys are unquoted at the top level and values are single-quoted, so this is
                    // an object literal, not strict JSON. Names are inserted as stored.
                    result += ",{'id':'" + dr["f_id"].ToString() + "','val':'" + dr["f_name"].ToString() + "'}";
                }
                result += "]}";
            }
            else
            {
                // With no workshops, result is "-1" and returnval holds a message string instead
                // of an array.
                result += "\"-1\",returnval:\"字典为空请添加字典\"}";
            }
            return result;
        }
    }
}
