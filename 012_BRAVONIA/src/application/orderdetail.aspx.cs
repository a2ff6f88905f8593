/*
 * Serves one page of order lines as XML, filtered by customer name and receive date. Page_Load
 * dispatches on the action parameter. getorderdetail builds a SQL query string, wraps it in a call
 * to the p_page_split procedure, and turns the three returned tables into a rows document. That
 * document holds page, total and records elements and one row element per order line. ToSqlUnicode
 * and ToSqlDate turn the customer text and the date parameters into literal forms before they are
 * joined into the query.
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
    /// <summary>
    ///orderdetail名称：订单详细分析返回xml
    /// </summary>
    public class orderdetail : System.Web.UI.Page
    {
        /// <summary>
        /// Holds the XML text written to the response; it stays empty when the action is not
        /// handled, so the response is then an empty text/xml body.
        /// </summary>
        private string result = string.Empty;
        protected void Page_Load(object sender, EventArgs e)
        {
            // A missing action parameter makes Request.Params return null and ToString throw, so
            // the request fails before anything is written.
            string ctype = Request.Params["action"].ToString();

            switch (ctype)
            {
                // Only get is handled, and cid, begin, end, rows and page must all be present for
                // the same reason as action.
                case "get":
                    result = getorderdetail(Request.Params["cid"].ToString(), Request.Params["begin"].ToString(), Request.Params["end"].ToString(), Request.Params["rows"].ToString(), Request.Params["page"].ToString());
                    break;
            }

            Response.ContentType = "text/xml";
            Response.Write(result);
        }
        /// <summary>
        /// begin and end are date texts, or both "0" for no date filter; rows and pageindex must be
        /// integer text because Convert.ToInt32 is applied to both before the query runs.
        /// </summary>
        private string getorderdetail(string cid, string begin, string end, string rows, string pageindex)
        {
            string sql = string.Empty;
            string strwhere = string.Empty;

            string scid = Server.UrlDecode(cid);
            // Quotes are doubled because the whole query later sits inside a single-quoted
            // argument to p_page_split. The customer text is matched as a substring, and
            // ToSqlUnicode's hex literal needs no quoting of its own.
            strwhere = " where d.custom_name  like ''%''+" + ToSqlUnicode(scid) + "+''%''";

            // Equal begin and end select one day, and "0" for both means no date filter; otherwise
            // the range is inclusive, since receive_date must fall on or after begin and on or
            // before end.
            if (begin == end)
            {
                if (begin != "0")
                {
                    strwhere = strwhere + " and datediff(day,b.receive_date,''" + ToSqlDate(begin) + "'')=0";
                }

            }
            else
            {
                //日期段
                strwhere = strwhere + " and  datediff(day,b.receive_date,''" + ToSqlDate(begin) + "'')<=0" + "   and datediff(day,b.receive_date,''" + ToSqlDate(end) + "'')>=0 ";

            }


            // Each order line carries three correlated sums, each 0 when nothing matches: tasked
            // quantity, produced weight, and delivered weight counted only from deliver lists
            // whose deliver_proval is 1. The order_visual and order_valid filters follow strwhere,
            // which always starts with where, so the leading and is well formed.
            sql = "select a.orderdetail_id,d.custom_name,c.product_name,a.product_size,a.product_color,a.product_weight, " +
                    " (select isnull(sum(task_number),0)  from taskdetail where  orderdetail_id=a.orderdetail_id) as task_weight, " +
                    " (select isnull(sum(produce_weight),0)  from produce where  orderdetail_id=a.orderdetail_id) as produce_weight, " +
                    " (select isnull(sum(d.deliver_weight),0)  from deliverdetail d where  d.orderdetail_id=a.orderdetail_id and (select e.deliver_proval from deliverlist e where e.deliver_id=d.deliver_id)=1) as deliver_weight, " +
                    " b.submit_date as submitdate  " +
                    " from orderdetail a left outer join orderlist b on b.order_id=a.orderlist_id " +
                    " left outer join product c on c.product_id =a.product_id " +
                    " left outer join custom d on d.custom_id =b.custom_id" + strwhere + "" +
                    " and b.order_visual=0 and b.order_valid=0 ";


            //分页
            string pagesql = "exec p_page_split '" + sql + "','" + Convert.ToInt32(pageindex).ToString(CultureInfo.InvariantCulture) + "','" + Convert.ToInt32(rows).ToString(CultureInfo.InvariantCulture) + "'";

            // Page index and page size pass through Convert.ToInt32 before being joined into the
            // call, so non-numeric text throws here. The code reads Tables[0] for the column list,
            // Tables[1] for this page's rows and Tables[2] cell [0][0] for the total record count.
            DataSet ds0 = new DBUnitity.DBConn().getDataSet(pagesql);
            //创建xml结果集
            XmlDocument xmldoc = new XmlDocument();
            XmlElement xmlRows = xmldoc.CreateElement("rows");

            // With no rows on the page the result is only an empty rows element, with no page,
            // total or records children.
            if (ds0.Tables[1].Rows.Count > 0)
            {
                //page
                XmlElement xmlpage = xmldoc.CreateElement("page");
                // Echoes the page parameter text exactly as received.
                xmlpage.InnerText = pageindex;
                xmlRows.AppendChild(xmlpage);

                //total
                XmlElement xmltotal = xmldoc.CreateElement("total");
                // Page count is a ceiling division of records by page size: 45 records with 20
                // rows gives 45 % 20 = 5 > 0, so 45 / 20 + 1 = 3 pages, while 40 records gives
                // exactly 2.
                xmltotal.InnerText = Convert.ToInt32(ds0.Tables[2].Rows[0][0].ToString()) % Convert.ToInt32(rows) > 0 ? (Convert.ToInt32(ds0.Tables[2].Rows[0][0].ToString()) / Convert.ToInt32(rows) + 1).ToString() : (Convert.ToInt32(ds0.Tables[2].Rows[0][0].ToString()) / Convert.ToInt32(rows)).ToString();
                xmlRows.AppendChild(xmltotal);

                //records
                XmlElement xmlrecords = xmldoc.CreateElement("records");
                xmlrecords.InnerText = ds0.Tables[2].Rows[0][0].ToString();
                xmlRows.AppendChild(xmlrecords);

                //实现行数据
                foreach (DataRow row in ds0.Tables[1].Rows)
                {
                    XmlElement xmlRow = xmldoc.CreateElement("row");
                    // The row id is orderdetail_id, so each XML row is keyed by its order line.
                    xmlRow.SetAttribute("id", row["orderdetail_id"].ToString());
                    // Cells follow the column order of Tables[0] but take values from each
                    // Tables[1] row by column name, so both tables must share column names.
                    foreach (DataColumn col in ds0.Tables[0].Columns)
                    {
                        XmlElement xmlCell = xmldoc.CreateElement("cell");

                        // Only a non-empty submitdate is reformatted to yyyy-MM-dd; an empty one
                        // stays empty.
                        if (col.ColumnName == "submitdate" && row[col.ColumnName].ToString() != "")
                        {
                            xmlCell.InnerText = Convert.ToDateTime(row[col.ColumnName].ToString()).ToString("yyyy-MM-dd");
                        }
                        else
                        {
                            xmlCell.InnerText = row[col.ColumnName].ToString();
                        }
                        // The rowstat column, matched case-insensitively, is read but not appended
                        // to the row.
                        if (col.ColumnName.ToLower() != "rowstat")
                        {
                            xmlRow.AppendChild(xmlCell);
                        }
                    }
                    xmlRows.AppendChild(xmlRow);
                }
            }

            xmldoc.AppendChild(xmlRows);

            // InnerXml carries no XML declaration, so the UTF-8 declaration is prepended by hand.
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += xmldoc.InnerXml;

            return result;
        }

        /// <summary>
        /// Parses with the invariant culture and emits yyyyMMdd, a form SQL Server reads the same
        /// under any language setting; text that is not a date throws FormatException.
        /// </summary>
        private static string ToSqlDate(string value)
        {
            return DateTime.Parse(value, CultureInfo.InvariantCulture).ToString("yyyyMMdd", CultureInfo.InvariantCulture);
        }

        private static string ToSqlUnicode(string value)
        {
            // Encoding.Unicode gives UTF-16 little-endian bytes, the byte layout of nvarchar, so
            // casting the hex literal back yields the original text; for example "A" becomes
            // 0x4100. The result holds only hex digits and needs no quote escaping inside the
            // p_page_split string.
            byte[] bytes = System.Text.Encoding.Unicode.GetBytes(value);
            return "cast(0x" + BitConverter.ToString(bytes).Replace("-", "") + " as nvarchar(4000))";
        }
    }
}
