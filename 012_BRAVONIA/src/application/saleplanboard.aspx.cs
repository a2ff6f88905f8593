/*
 * Supplies the XML behind a sales plan board: a manager tree, this year's delivered weight per
 * product, and this month's delivered weight per product. Manager id "0" selects company-wide
 * figures; any other id is parsed as an integer and filters to one manager. In both product lists
 * the product name cell holds an HTML link to saledetail.htm carrying the product and manager ids.
 * Setting it through InnerText escapes the markup inside the XML, so the client receives the link
 * as text.
 */
using System;
using System.Xml;
using System.Linq;
using System.Web;
using System.Data;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using DBUnitity;

namespace BRAVONIA.application
{
    public partial class saleplanboard : System.Web.UI.Page
    {
        /// <summary>
        /// Response body; each handler sets it to the XML declaration and appends its document.
        /// </summary>
        string result = string.Empty;
        #region 加载数据
        protected void Page_Load(object sender, EventArgs e)
        {
            string action = Request.Params["action"].ToString();
            switch (action)
            {
                case "tree":
                    result = gettree();
                    break;
                case "total":
                    result = getsaletotal(Request.Params["mid"].ToString());
                    break;
                case "month":
                    result = getsalemonth(Request.Params["mid"].ToString());
                    break;
            }
            Response.ContentType = "text/xml";
            Response.Write(result);
        }

        private string gettree()
        {
            string sqlstr = string.Empty;
            DataSet ds = new DBConn().getDataSet("select * from v_manager order by manager_id");
            XmlDocument xmlDoc1 = new XmlDocument();
            XmlElement root = xmlDoc1.CreateElement("root");
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    // The manager with id 0 becomes the root itself: its id and name are set as
                    // root attributes along with a fixed icon path, and each other manager becomes
                    // an item under it. Without an id-0 row the root carries no attributes.
                    if (dr["manager_id"].ToString() == "0")
                    {
                        root.SetAttribute("id", dr["manager_id"].ToString());
                        root.SetAttribute("classname", dr["manager_name"].ToString());
                        root.SetAttribute("icon", @"..//component//tree//images//JTree/base.gif");
                    }
                    else
                    {
                        XmlElement book1 = xmlDoc1.CreateElement("item");
                        book1.SetAttribute("id", dr["manager_id"].ToString());
                        book1.SetAttribute("classname", dr["manager_name"].ToString());
                        root.AppendChild(book1);
                    }
                }
            }
            result = @"<?xml version=""1.0"" encoding=""UTF-8""?>";
            xmlDoc1.AppendChild(root);
            result += xmlDoc1.InnerXml;
            return result;
        }

        #region 总销量
        private string getsaletotal(string managerid)
        {
            string dataQuery = string.Empty;

            result = @"<?xml version=""1.0"" encoding=""UTF-8""?>";
            // "0" is compared before parsing, so "00" takes the per-manager branch as manager 0.
            if (managerid == "0")
            {
                // The company views are matched on deliver_date equal to the current year number,
                // and their rows are taken as stored, without grouping or summing.
                dataQuery = @"select product_id, product_name,deliver_weight from v_companysalesub where deliver_date=Year(getdate()) union all select product_id,product_name,deliver_weight from v_companysalesum where deliver_date=Year(getdate())";
            }
            else
            {
                managerid = int.Parse(managerid).ToString();
                // The first six characters of deliver_date plus "-01" are converted to get the
                // year. Weight is summed per product within each view, and union all keeps both
                // results, so a product present in both views yields two rows.
                dataQuery = @"(select product_id, product_name,sum(deliver_weight) as 'deliver_weight' from v_salesub where Year(convert(varchar(6),deliver_date)+'-01')=Year(getdate()) and manager_id=" + managerid + " group by  product_id,product_name) union all select product_id,product_name,sum(deliver_weight) as 'deliver_weight' from v_salesum where Year(convert(varchar(6),deliver_date)+'-01')=Year(getdate()) and manager_id=" + managerid + " group by product_id,product_name";
            }

            DataSet ds = new DBConn().getDataSet(dataQuery);
            XmlDocument xmlDoc1 = new XmlDocument();
            XmlElement root = xmlDoc1.CreateElement("rows");
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    XmlElement row = xmlDoc1.CreateElement("row");
                    // Row ids are product names, so those two rows for one product share the same
                    // id.
                    row.SetAttribute("id", dr["product_name"].ToString());
                    foreach (DataColumn col in ds.Tables[0].Columns)
                    {
                        XmlElement cell = xmlDoc1.CreateElement("cell");
                        // "date=all" marks the yearly link; the monthly list below passes today's
                        // date instead.
                        if (col.ColumnName == "product_name")
                            cell.InnerText = "<a href='../pages/saledetail.htm?date=all&pid=" + dr["product_id"].ToString() + "&mid=" + managerid + "'>" + dr[col.ColumnName].ToString() + "</a>";
                        else cell.InnerText = dr[col.ColumnName].ToString();
                        row.AppendChild(cell);
                    }
                    root.AppendChild(row);
                }
            }
            xmlDoc1.AppendChild(root);
            result += xmlDoc1.InnerXml;
            return result;
        }
        #endregion

        #region 各月销量
        private string getsalemonth(string managerid)
        {
            string dataQuery = string.Empty;
            result = @"<?xml version=""1.0"" encoding=""UTF-8""?>";

            if (managerid == "0")
            {
                // Months are matched against the year, a dash and the month number without zero
                // padding, since convert(varchar(2), Month(...)) gives one digit for the first
                // nine months. Company figures are summed per product, while the per-manager
                // branch lists view rows as they are.
                dataQuery = "(select product_id, product_name,sum(deliver_weight) from v_salesub where deliver_date= convert(varchar(4),Year(getdate()))+'-'+convert(varchar(2),Month(getdate()))  group by product_id,product_name)  union all  select product_id,product_name,sum(deliver_weight) from v_salesum where deliver_date=convert(varchar(4),Year(getdate()))+'-'+convert(varchar(2),Month(getdate()))  group by product_id, product_name";
            }
            else
            {
                managerid = int.Parse(managerid).ToString();
                dataQuery = "select product_id,product_name,deliver_weight from v_salesub where deliver_date=convert (varchar(4),Year(getdate()))+'-'+convert(varchar(2),Month(getdate())) and manager_id=" + managerid +
                    "  union all  select product_id,product_name,deliver_weight from v_salesum where deliver_date=convert (varchar(4),Year(getdate()))+'-'+convert(varchar(2),Month(getdate())) and manager_id=" + managerid;
            }

            DataSet ds = new DBConn().getDataSet(dataQuery);
            XmlDocument xmlDoc1 = new XmlDocument();
            XmlElement root = xmlDoc1.CreateElement("rows");
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    XmlElement row = xmlDoc1.CreateElement("row");
                    row.SetAttribute("id", dr["product_name"].ToString());
                    foreach (DataColumn col in ds.Tables[0].Columns)
                    {
                        XmlElement cell = xmlDoc1.CreateElement("cell");
                        // The link date is the web server's current date in yyyy-MM-dd form, while
                        // the query used the database server's current month.
                        if (col.ColumnName == "product_name")
                            cell.InnerText = "<a href='../pages/saledetail.htm?date=" + System.DateTime.Now.ToString("yyyy-MM-dd") + "&pid=" + dr["product_id"].ToString() + "&mid=" + managerid + "'>" + dr[col.ColumnName].ToString() + "</a>";
                        else cell.InnerText = dr[col.ColumnName].ToString();
                        row.AppendChild(cell);
                    }
                    root.AppendChild(row);
                }
            }
            xmlDoc1.AppendChild(root);
            result += xmlDoc1.InnerXml;
            return result;
        }
        #endregion
        #endregion
    }
}
