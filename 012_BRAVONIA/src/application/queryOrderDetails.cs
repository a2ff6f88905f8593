/*
 * Serves a filtered, paged list of order-detail rows as XML for a grid. Page_Load picks the filter
 * from the query string (customer name, product name and receive-date range), appends a WHERE and
 * ORDER BY clause to one shared join query, and passes the text to getdata. getdata wraps that
 * text in a call to the p_page_split procedure, then writes either one placeholder row or the
 * page's rows, with page, total-page and record counts. Values go through quote because the SQL
 * text ends up as a literal inside another literal.
 */
using System;
using System.Data;
using System.Security;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using DBUnitity;
namespace BRAVONIA.application
{
    public partial class queryOrderDetails : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // A missing customname parameter makes ToString throw here; "getall" skips every
            // filter and the other parameters.
            string customname = Request.QueryString["customname"].ToString().Trim();
            // The column order here fixes the cell order in getdata, so a column added or moved
            // must be matched there too.
            string sql = @"SELECT l.receive_date, l.order_date, c.custom_no,c.custom_name, p.product_name,  d.product_color,d.product_size, d.product_weight,d.product_saleprice, d.product_price, l.order_kp, d.product_uses, w.f_name FROM Orderlist as l inner join OrderDetail as d  on l.order_id=d.orderlist_id inner join Product as p on p.product_id=d.product_id  inner join Custom as c on c.custom_id=l.custom_id inner join workshop as w on w.f_id= d.product_workshop ";
            if (customname == "getall")
            {
                getdata(sql + " ORDER BY l.receive_date desc");
            }
            else
            {
                // These three are read only on the filtered path, and each must be present or
                // ToString throws.
                string productname = Request.QueryString["productname"].ToString().Trim();
                string startdate = Request.QueryString["startdate"].ToString();
                string enddate = Request.QueryString["enddate"].ToString();
                // An empty startdate means no date filter; enddate is used only alongside it,
                // inside BETWEEN.
                if (customname == "" && startdate != "")
                {
                    // "全部" means any product, so no product_name condition is added.
                    if (productname != "全部") { getdata(sql + "WHERE  p.product_name=''" + quote(productname) + "'' AND l.receive_date BETWEEN ''" + quote(startdate) + "'' and ''" + quote(enddate) + "'' ORDER BY l.receive_date desc"); }
                    else { getdata(sql + "WHERE   l.receive_date BETWEEN ''" + quote(startdate) + "'' and ''" + quote(enddate) + "'' ORDER BY l.receive_date desc"); }
                }
                if (customname == "" && startdate == "" && productname != "全部")
                {
                    sql += "WHERE  p.product_name=''" + quote(productname) + "'' ORDER BY l.receive_date desc"; getdata(sql);
                }
                // With no filter at all, every row comes back, newest receive date first.
                if (customname == "" && productname == "全部" && startdate == "")
                {
                    getdata(sql + "ORDER BY l.receive_date desc");
                }
                else
                {
                    //客户+时间
                    if (startdate != "" && customname != "")
                    {
                        // The customer match is a substring LIKE, while the product match is
                        // exact.
                        if (productname != "全部") { getdata(sql + " WHERE c.custom_name like ''%" + quote(customname) + "%'' and p.product_name=''" + quote(productname) + "'' AND l.receive_date BETWEEN ''" + quote(startdate) + "'' and ''" + quote(enddate) + "'' ORDER BY l.receive_date desc"); }
                        else { getdata(sql + " WHERE c.custom_name like ''%" + quote(customname) + "%'' AND l.receive_date BETWEEN ''" + quote(startdate) + "'' and ''" + quote(enddate) + "'' ORDER BY l.receive_date desc"); }
                    }
                    //客户
                    if (startdate == "" && customname != "")
                    {
                        if (productname != "全部") { getdata(sql + " WHERE c.custom_name like ''%" + quote(customname) + "%'' and p.product_name=''" + quote(productname) + "'' ORDER BY l.receive_date desc"); }
                        else { sql += " WHERE c.custom_name like ''%" + quote(customname) + "%'' ORDER BY l.receive_date desc"; getdata(sql); }
                    }
                }
            }
        }
        /// <summary>
        /// 绑定GRID
        /// </summary>
        private void getdata(String sql)
        {
            string str = string.Empty;
            Response.ContentType = "text/XML";
            str = "<?xml version=\"1.0\" encoding=\"UTF-8\"?> ";
            string str1 = "<?xml version=\"1.0\" encoding=\"UTF-8\"?><rows><row><cell>0</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell></row></rows>";
            int i = 0;
            // The page and rows parameters are required; rows also feeds the total-page count.
            string pageIndex = Request.Params["page"].ToString();
            string pageSize = Request.Params["rows"].ToString();
            // Only the paging values are escaped here; the sql text is embedded as is and relies
            // on its literals having been doubled already.
            string cmdText = "exec p_page_split '" + sql + "','" + pageIndex.Replace("'", "''") + "','" + pageSize.Replace("'", "''") + "'";
            System.Data.DataSet dataset = SQLHelper.Query(SQLHelper.txtConnectionString, cmdText);
            // The procedure's second result set holds the page's rows and its third holds the
            // total record count.
            System.Data.DataTable dt = dataset.Tables[1];
            if (dt.Rows.Count == 0)
            {
                // An empty page is written as a single placeholder row rather than an empty rows
                // element.
                Response.Write(str1);
            }
            else
            {
                str += "<rows><page>" + pageIndex + "</page><total>" + (Dictionary.getpage(Convert.ToInt32(dataset.Tables[2].Rows[0][0].ToString()), Convert.ToInt32(pageSize))) + "</total><records>" + dataset.Tables[2].Rows[0][0].ToString() + "</records>";
                while (i < dt.Rows.Count)
                {
                    // The row id and first cell number rows within this page only, starting at 1.
                    str += "<row id=\"" + ((i + 1).ToString().Trim()) + "\">";
                    str += "<cell>" + ((i + 1).ToString().Trim()) + "</cell>";
                    // Empty or null dates make convertdate throw, because Convert.ToDateTime
                    // cannot parse "".
                    str += "<cell>" + convertdate(dt.Rows[i][0].ToString().Trim()) + "</cell>";
                    str += "<cell>" + convertdate(dt.Rows[i][1].ToString().Trim()) + "</cell>";
                    // Text columns are XML-escaped so that characters such as & or < keep the
                    // document well-formed.
                    str += "<cell>" + SecurityElement.Escape(dt.Rows[i][2].ToString().Trim()) + "</cell>";
                    str += "<cell>" + SecurityElement.Escape(dt.Rows[i][3].ToString().Trim()) + "</cell>";
                    str += "<cell>" + SecurityElement.Escape(dt.Rows[i][4].ToString().Trim()) + "</cell>";
                    str += "<cell>" + SecurityElement.Escape(dt.Rows[i][5].ToString().Trim()) + "</cell>";
                    str += "<cell>" + SecurityElement.Escape(dt.Rows[i][6].ToString().Trim()) + "</cell>";
                    str += "<cell>" + SecurityElement.Escape(dt.Rows[i][7].ToString().Trim()) + "</cell>";
                    str += "<cell>" + Dictionary.Precision(dt.Rows[i][8].ToString().Trim()) + "</cell>";
                    str += "<cell>" + Dictionary.Precision(dt.Rows[i][9].ToString().Trim()) + "</cell>";
                    string s = string.Empty;
                    // An order_kp of "0" shows as B, and any other value, null included, shows as
                    // K.
                    if (dt.Rows[i][10].ToString().Trim() == "0") { s = "B"; } else { s = "K"; }
                    str += "<cell>" + s + "</cell>";
                    str += "<cell>" + SecurityElement.Escape(dt.Rows[i][11].ToString().Trim()) + "</cell>";
                    str += "<cell>" + SecurityElement.Escape(dt.Rows[i][12].ToString().Trim()) + "</cell>";
                    str += "</row>";
                    i++;
                }
                str += "</rows>";
                Response.Write(str);
            }
        }
        private string convertdate(String datestr)
        {
            // The value is parsed with the current culture and reformatted as, for example,
            // 2020-03-05.
            return Convert.ToDateTime(datestr).ToString("yyyy-MM-dd");
        }
        /// <summary>
        /// 转义嵌入分页存储过程参数中的SQL字符串值
        /// </summary>
        private static string quote(string value)
        {
            // Each apostrophe is quadrupled because the value sits inside two nested literals. For
            // example, O'Neil becomes O''''Neil, which the exec literal turns into O''Neil, and
            // the inner query then reads it as O'Neil.
            return value.Replace("'", "''''");
        }
    }
}
