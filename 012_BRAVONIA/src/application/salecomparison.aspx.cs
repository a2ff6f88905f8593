/*
 * Returns sales comparison data as grid XML. Action "main" lists, per manager, the delivered
 * weight from v_sale and the payments received over a date range, paged through the p_page_split
 * procedure. Action "sub" breaks one manager's delivered weight down by product over the same
 * range. When begin equals end the queries match a single day; otherwise both bounds are
 * inclusive. Main rows carry manager_id as their id, which is the value the sub request takes as
 * "mid".
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Xml;
using DBUnitity;

namespace BRAVONIA.application
{
    public partial class salecomparison : System.Web.UI.Page
    {
        /// <summary>
        /// Response body, set by whichever action runs; an unknown action leaves it empty.
        /// </summary>
        string result = string.Empty;

        protected void Page_Load(object sender, EventArgs e)
        {
            string action = Request.Params["action"].ToString();
            switch (action)
            {
                case "main":
                    // Each parameter is read with ToString, so every parameter named here must be
                    // present in the request.
                    result = gettotallist(Request.Params["begin"].ToString(), Request.Params["end"].ToString(), Request.Params["rows"].ToString(), Request.Params["page"].ToString());
                    break;
                case "sub":
                    result = gettotaletail(Request.Params["mid"].ToString(), Request.Params["begin"].ToString(), Request.Params["end"].ToString());
                    break;
            }
            Response.ContentType = "text/xml";
            Response.Write(result);
        }

        /// <summary>
        /// 按大区统计销售概况
        /// </summary>
        /// <returns></returns>
        private string gettotallist(string begin, string end, string row, string pageindex)
        {
            string sqlstr = string.Empty;
            string dataQuery;

            // The query text is later embedded as a quoted argument of the exec statement, so its
            // own date literals are written with doubled quotes. A quote inside begin or end is
            // quadrupled so that it is still doubled after that outer literal is read. row and
            // pageindex go straight into the exec literal and are doubled only once.
            begin = begin.Replace("'", "''''");
            end = end.Replace("'", "''''");
            row = row.Replace("'", "''");
            pageindex = pageindex.Replace("'", "''");

            if (begin == end)
            {
                // datediff(day, date, begin) = 0 keeps rows from the same calendar day as begin,
                // and a correlated subquery sums that manager's payments for the same day.
                sqlstr =
                            @"select a.manager_id, a.manager_name,isnull(sum(product_weight),0) as totalweight,(select isnull(sum(payment_money),0) from payment b where datediff(day,b.payment_date,''" + begin + @"'')=0 and b.manager_id=a.manager_id) as totalreback from v_sale a  where datediff(day,a.deliver_date,''" + begin + @"'')=0 group by a.manager_id,a.manager_name";
            }
            else
            {
                // A day difference to begin of at most 0 means on or after begin, and a difference
                // to end of at least 0 means on or before end, so both boundary days are included.
                sqlstr = @"select a.manager_id,a.manager_name,isnull(sum(product_weight),0) as totalweight,(select isnull(sum(payment_money),0) from payment b where datediff(day,b.payment_date,''" + begin + @"'')<=0 and datediff(day,b.payment_date,''" + end + @"'')>=0 and  b.manager_id=a.manager_id)  as totalreback from v_sale a  where datediff(day,a.deliver_date,''" + begin + @"'')<=0 and datediff(day,a.deliver_date,''" + end + @"'')>=0 group by a.manager_id,a.manager_name";
            }

            // The result sets are used by position: table 0 supplies the column list, table 1 the
            // rows of the requested page, and table 2 the total record count in its first cell.
            dataQuery = @"exec p_page_split '" + sqlstr + @"','" + pageindex + @"','" + row + @"'";
            DataSet dsAll = new DBConn().getDataSet(dataQuery);
            XmlDocument xmlDoc1 = new XmlDocument();
            XmlElement root = xmlDoc1.CreateElement("rows");
            // With no rows on the page, only an empty rows element is returned, without page,
            // total or records.
            if (dsAll.Tables[1].Rows.Count > 0)
            {
                XmlElement res = xmlDoc1.CreateElement("page");
                res.InnerText = pageindex;
                root.AppendChild(res);

                res = xmlDoc1.CreateElement("total");
                // The page count is the ceiling of records over page size. For 45 records at 20
                // per page, 45 % 20 = 5 > 0, so the count is 45 / 20 + 1 = 3; 40 records give
                // exactly 2.
                res.InnerText = (Convert.ToInt32(dsAll.Tables[2].Rows[0][0].ToString())) % Convert.ToInt32(row) > 0 ? (Convert.ToInt32(dsAll.Tables[2].Rows[0][0].ToString()) / Convert.ToInt32(row) + 1).ToString() : (Convert.ToInt32(dsAll.Tables[2].Rows[0][0].ToString()) / Convert.ToInt32(row)).ToString();
                root.AppendChild(res);

                res = xmlDoc1.CreateElement("records");
                res.InnerText = dsAll.Tables[2].Rows[0][0].ToString();
                root.AppendChild(res);

                foreach (DataRow dr in dsAll.Tables[1].Rows)
                {
                    XmlElement res1 = xmlDoc1.CreateElement("row");
                    res1.SetAttribute("id", dr["manager_id"].ToString());
                    foreach (DataColumn col in dsAll.Tables[0].Columns)
                    {
                        XmlElement res2 = xmlDoc1.CreateElement("cell");
                        res2.InnerText = dr[col.ColumnName].ToString();
                        // A column named rowstat, in any letter case, is left out of the cells.
                        if (col.ColumnName.ToLower() != "rowstat")
                            res1.AppendChild(res2);

                    }
                    root.AppendChild(res1);
                }
            }
            xmlDoc1.AppendChild(root);
            result = @"<?xml version=""1.0"" encoding=""UTF-8""?>";
            result += xmlDoc1.InnerXml;
            return result;
        }

        /// <summary>
        /// 分经理销售了解
        /// </summary>
        /// <returns></returns>
        private string gettotaletail(string subid, string begin, string end)
        {
            string sqlstr = string.Empty;
            string dataQuery;

            begin = begin.Replace("'", "''");
            end = end.Replace("'", "''");
            // int.Parse accepts only an integer manager id, so a non-numeric mid throws before any
            // query is built.
            subid = int.Parse(subid).ToString();

            if (begin == end)
            {
                // The payment subquery is tied to the manager only, not the product, so every
                // product row of that manager repeats the same totalreback.
                sqlstr =
                  @"select a.product_id,a.product_name,isnull(sum(product_weight),0) as totalweight,(select isnull(sum(payment_money),0) from payment b where b.manager_id=a.manager_id and datediff(day,b.payment_date,'" + begin + @"')=0) as totalreback  from v_sale a  where datediff(day,a.deliver_date,'" + begin + @"')=0 and manager_id=" + subid + " group by a.manager_id,a.manager_name,a.product_id,a.product_name";
            }
            else
            {
                sqlstr = @"select a.product_id,a.product_name,isnull(sum(product_weight),0) as totalweight,(select isnull(sum(payment_money),0) from payment b where b.manager_id=a.manager_id and datediff(day,b.payment_date,'" + begin + @"')<=0 and datediff(day,b.payment_date,'" + end + @"')>=0) as totalreback  from v_sale a  where datediff(day,a.deliver_date,'" + begin + @"')<=0  and datediff(day,a.deliver_date,'" + end + @"')>=0 and  manager_id=" + subid + " group by a.manager_id,a.manager_name,a.product_id,a.product_name";
            }

            // This query runs directly without paging, and every column becomes a cell of a row
            // keyed by product_id.
            dataQuery = sqlstr;
            DataSet dsAll = new DBConn().getDataSet(dataQuery);
            XmlDocument xmlDoc1 = new XmlDocument();
            XmlElement root = xmlDoc1.CreateElement("rows");
            if (dsAll.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow dr in dsAll.Tables[0].Rows)
                {
                    XmlElement res = xmlDoc1.CreateElement("row");
                    res.SetAttribute("id", dr["product_id"].ToString());
                    foreach (DataColumn col in dsAll.Tables[0].Columns)
                    {
                        XmlElement res1 = xmlDoc1.CreateElement("cell");
                        res1.InnerText = dr[col.ColumnName].ToString();
                        res.AppendChild(res1);

                    }
                    root.AppendChild(res);
                }
            }
            xmlDoc1.AppendChild(root);
            result = @"<?xml version=""1.0"" encoding=""UTF-8""?>";
            result += xmlDoc1.InnerXml;
            return result;
        }
    }
}
