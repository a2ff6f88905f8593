/*
 * Serves the sales-plan screen over one endpoint keyed by the action parameter. Some branches read
 * grids and trees: a product list, a manager tree, per-manager and company plan grids, and sales
 * grids by month. The others write plans: company plans, a manager's product and monthly plans,
 * and single grid-cell edits. Every handler returns a string through the shared result field, and
 * Page_Load writes it. Read handlers emit XML with rows made of cell elements. Write handlers emit
 * object-literal text with result and returnval keys. Plan grids and sales grids share one shape:
 * a name cell, twelve month cells and a total cell, with a synthetic first row whose id is -1.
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
using System.Xml;
using System.Data.SqlClient;

namespace BRAVONIA.application
{
    public partial class saleplan : System.Web.UI.Page
    {

        protected void Page_Load(object sender, EventArgs e)
        {
            // The action parameter must be present. An unknown action writes an empty body. Each
            // case that reads further parameters needs them present too, since ToString is called
            // on them.
            switch (Request.Params["action"].ToString())
            { 
                case "bind":
                    result = getbind(); 
                    break;
                case "tree":
                    result = gettree();
                    break;
                case "sale":
                    result = getsalehistory(Request.Params["date"].ToString(), Request.Params["mid"].ToString());
                    break;
                case "plan":
                    result = getsaleplan(Request.Params["mid"].ToString());
                    break;
                case "csale":
                    result = getcsalehistory(Request.Params["date"].ToString());
                    break;
                case "cplan":
                    result = getcsaleplan();
                    break;
                case "company":
                    result = savecompany(Request.Params["oper"].ToString());
                    break;
                case "cdel":
                    result = deletecompany();
                    break;
                case "person":
                    result = saveperson(Request.Params["oper"].ToString());
                    break;
                case "cell":
                    result = editpersonplan(Request.Params["rowid"].ToString(), Request.Params["mid"].ToString(), Request.Params["icol"].ToString(), Request.Params["value"].ToString());
                    break;
            }
            Response.ContentType = "text/xml";
            Response.Write(result);
        }

        /// <summary>
        /// 转义SQL字符串中的单引号
        /// </summary>
        private static string SqlText(string value)
        {
            return (value ?? string.Empty).Replace("'", "''");
        }
      
        #region
        /// <summary>
        /// Builds the product dropdown. Products not flagged deleted are listed in product_id order
        /// after a placeholder entry with id 0. Names are inserted without escaping. With no
        /// products, the result is "-1" with a message.
        /// </summary>
        private string getbind()
        {
            DataSet ds = new DBUnitity.DBConn().getDataSet("select product_id,product_name from product where product_delete=0 order by product_id");
            result = "{result:";
            if (ds.Tables[0].Rows.Count > 0)
            {
                result += "\"1\",returnval:[{'id':'0','val':'请选择'}";
                foreach (DataRow row in ds.Tables[0].Rows)
                { result += ",{'id':'" + row["product_id"].ToString() + "','val':'" + row["product_name"].ToString() + "'}"; }
                result += "]}";
            }
            else
            {
                result += "\"-1\",returnval:\"字典为空请添加字典\"}";
            }
            return result;
        }
        /// <summary>
        /// Builds a manager's yearly plan grid. There is one row per live product, plus a first row
        /// with id -1 for the overall plan. The rows come from dsRaw, and the cell values come from
        /// the union of v_planall and v_plansub for the manager.
        /// </summary>
        private string getsaleplan(string managerid)
        {
            string sql = string.Empty;
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlroot = xmlDoc.CreateElement("rows");
            // The literal '-1' row is placed ahead of the products and takes id -1. That is the id
            // editpersonplan treats as the manager's monthly total plan.
            DataSet dsRaw = new DBUnitity.DBConn().getDataSet("select '-1' as product_id ,'总计划' as product_name union all select product_id,product_name  from product where product_delete=0 order by product_id");
            sql = "(select * from v_planall where manager_id='" + SqlText(managerid) + "' ) union all (select * from v_plansub where manager_id='" + SqlText(managerid) + "')";
            DataSet ds = new DBUnitity.DBConn().getDataSet(sql);
            // Paging elements are written only when the manager has plan rows. Otherwise every row
            // is blank (below).
            if (ds.Tables[0].Rows.Count > 0)
            {

                XmlElement xmlpage = xmlDoc.CreateElement("page");
                xmlpage.InnerText = "1";
                xmlroot.AppendChild(xmlpage);

                XmlElement xmltotal = xmlDoc.CreateElement("total");
                xmltotal.InnerText = "1";
                xmlroot.AppendChild(xmltotal);

                XmlElement xmlrecords = xmlDoc.CreateElement("records");
                // records counts every grid row, including the -1 row, whether or not a product
                // has a plan.
                xmlrecords.InnerText = dsRaw.Tables[0].Rows.Count.ToString();
                xmlroot.AppendChild(xmlrecords);

                foreach (DataRow rdr in dsRaw.Tables[0].Rows)
                {

                    double amount = 0;
                    XmlElement xmlrow = xmlDoc.CreateElement("row");
                    xmlrow.SetAttribute("id", rdr["product_id"].ToString());

                    XmlElement xmlcellcname = xmlDoc.CreateElement("cell");
                    xmlcellcname.InnerText = rdr["product_name"].ToString();
                    xmlrow.AppendChild(xmlcellcname);

                    // Months 1 through 12 are scanned against every plan row. A month with no
                    // matching row gets one blank cell. Each matching row appends its own cell, so
                    // a row has exactly 14 cells only when each month matches at most once. The -1
                    // row is filled only by plan rows whose product_id reads -1.
                    for (int i = 1; i < 13; i++)
                    {
                        bool a = false;

                        foreach (DataRow row in ds.Tables[0].Rows)
                        {

                            if (i.ToString() == row["plan_month"].ToString() && row["product_id"].ToString() == rdr["product_id"].ToString())
                            {
                                a = true;
                                XmlElement xmlcell = xmlDoc.CreateElement("cell");
                                xmlcell.InnerText = row["plan_num"].ToString();
                                // amount sums the plan numbers of the row and feeds the trailing
                                // total cell.
                                amount += Convert.ToDouble(row["plan_num"].ToString());
                                xmlrow.AppendChild(xmlcell);
                            }
                        }
                        if (a == false)
                        {
                            XmlElement xmlcell = xmlDoc.CreateElement("cell");
                            xmlcell.InnerText = " ";
                            xmlrow.AppendChild(xmlcell);
                        }
                    }
                    XmlElement xmlca = xmlDoc.CreateElement("cell");
                    // A total of zero or below is shown blank rather than formatted.
                    if (amount > 0)
                    {
                        xmlca.InnerText = Dictionary.Precision(amount.ToString());
                    }
                    else
                    {
                        xmlca.InnerText = " ";
                    }
                    xmlrow.AppendChild(xmlca);
                    xmlroot.AppendChild(xmlrow);
                }
            }
            else
            {
                foreach (DataRow rdr in dsRaw.Tables[0].Rows)
                {
                    XmlElement xmlrow = xmlDoc.CreateElement("row");
                    xmlrow.SetAttribute("id", rdr["product_id"].ToString());
                    XmlElement xmlcellcname = xmlDoc.CreateElement("cell");
                    xmlcellcname.InnerText = rdr["product_name"].ToString();
                    xmlrow.AppendChild(xmlcellcname);
                    // Thirteen blank cells, twelve months and the total, keep the empty grid the
                    // same width as a filled one.
                    for (int j = 1; j < 14; j++)
                    {
                        XmlElement xmlcell = xmlDoc.CreateElement("cell");
                        xmlcell.InnerText = " ";
                        xmlrow.AppendChild(xmlcell);
                    }
                    xmlroot.AppendChild(xmlrow);
                }
            }
            xmlDoc.AppendChild(xmlroot);
            // The declaration is prefixed as text because the XmlDocument has none of its own.
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += xmlDoc.InnerXml;
            return result;
        }
        /// <summary>
        /// 经理某年各月各产品的销量（v_salesub、v_salesum），表格同计划
        /// </summary>
        private string getsalehistory(string date, string managerid)
        {
            // Only the year of date is used. The like pattern "year-%" assumes the views expose
            // deliver_date as text beginning with the four-digit year.
            string year = Convert.ToDateTime(date).Year.ToString();
            DataSet ds = SQLHelper.Query(SQLHelper.txtConnectionString,
                "select product_id,deliver_weight,deliver_date from v_salesub where manager_id=@mid and deliver_date like @year" +
                " union all select product_id,deliver_weight,deliver_date from v_salesum where manager_id=@mid and deliver_date like @year",
                new SqlParameter("@mid", managerid), new SqlParameter("@year", year + "-%"));
            // The manager rows are not summed per month here. salegrid adds them into the row
            // total.
            return salegrid(ds, year);
        }
        /// <summary>
        /// 公司某年各月各产品的销量
        /// </summary>
        private string getcsalehistory(string date)
        {
            string year = Convert.ToDateTime(date).Year.ToString();
            // Company-wide figures are grouped per product and deliver_date. The v_salesum totals
            // are returned under product_id -1, so they land in the grid's first row.
            DataSet ds = SQLHelper.Query(SQLHelper.txtConnectionString,
                "select product_id,sum(deliver_weight) as deliver_weight,deliver_date from v_salesub where deliver_date like @year group by product_id,deliver_date" +
                " union all select -1,sum(deliver_weight),deliver_date from v_salesum where deliver_date like @year group by deliver_date",
                new SqlParameter("@year", year + "-%"));
            return salegrid(ds, year);
        }
        /// <summary>
        /// Lays out sales figures in the same 14-cell shape as the plan grid, with a first row
        /// whose id is -1 for total sales. Unlike getsaleplan, it always writes exactly one cell
        /// per month and no paging elements.
        /// </summary>
        private string salegrid(DataSet ds, string year)
        {
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlroot = xmlDoc.CreateElement("rows");
            DataSet dsRaw = new DBUnitity.DBConn().getDataSet("select '-1' as product_id ,'总销售' as product_name union all select product_id,product_name  from product where product_delete=0 order by product_id");
            foreach (DataRow rdr in dsRaw.Tables[0].Rows)
            {
                double amount = 0;
                XmlElement xmlrow = xmlDoc.CreateElement("row");
                xmlrow.SetAttribute("id", rdr["product_id"].ToString());
                XmlElement xmlcellcname = xmlDoc.CreateElement("cell");
                xmlcellcname.InnerText = rdr["product_name"].ToString();
                xmlrow.AppendChild(xmlcellcname);
                for (int i = 1; i < 13; i++)
                {
                    XmlElement xmlcell = xmlDoc.CreateElement("cell");
                    xmlcell.InnerText = " ";
                    foreach (DataRow row in ds.Tables[0].Rows)
                    {
                        // The key is year, a dash and the unpadded month. For month 3 of year Y it
                        // is "Y-3", so a zero-padded "Y-03" would never match. When several rows
                        // match, the cell keeps the last value while amount adds all of them:
                        // matches of 5 and 7 show 7 in the cell and add 12 to the total.
                        if (row["deliver_date"].ToString() == year + "-" + i && row["product_id"].ToString() == rdr["product_id"].ToString())
                        {
                            xmlcell.InnerText = row["deliver_weight"].ToString();
                            amount += Convert.ToDouble(row["deliver_weight"].ToString());
                        }
                    }
                    xmlrow.AppendChild(xmlcell);
                }
                XmlElement xmlca = xmlDoc.CreateElement("cell");
                xmlca.InnerText = amount > 0 ? Dictionary.Precision(amount.ToString()) : " ";
                xmlrow.AppendChild(xmlca);
                xmlroot.AppendChild(xmlrow);
            }
            xmlDoc.AppendChild(xmlroot);
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += xmlDoc.InnerXml;
            return result;
        }
        /// <summary>
        /// Builds the manager tree. The manager whose id is "0" becomes the root, through the id,
        /// classname and icon attributes. Every other manager becomes a flat item child under it.
        /// If no id-0 row exists, the root has no attributes.
        /// </summary>
        private string gettree()
        {
            string sql = string.Empty;
            DataSet ds = new DBUnitity.DBConn().getDataSet("select * from v_manager order by manager_id");
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlroot = xmlDoc.CreateElement("root");

            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow rdr in ds.Tables[0].Rows)
                {
                    if (rdr["manager_id"].ToString() == "0")
                    {
                        xmlroot.SetAttribute("id", rdr["manager_id"].ToString());
                        xmlroot.SetAttribute("classname", rdr["manager_name"].ToString());
                        xmlroot.SetAttribute("icon", "..\\component\\tree\\images\\JTree/base.gif");
                    }
                    else
                    {
                        XmlElement xmlitem = xmlDoc.CreateElement("item");
                        xmlitem.SetAttribute("id", rdr["manager_id"].ToString());
                        xmlitem.SetAttribute("classname", rdr["manager_name"].ToString());
                        xmlroot.AppendChild(xmlitem);
                    }

                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlroot);
            result += xmlDoc.InnerXml;
            return result;
        }
        /// <summary>
        /// Lists the company plans whose companyplan_year falls in the current calendar year. Each
        /// view column becomes one cell in the view's column order, and the row id is
        /// companyplan_id.
        /// </summary>
        private string getcsaleplan()
        {
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlroot = xmlDoc.CreateElement("rows");
            DataSet ds = new DBUnitity.DBConn().getDataSet("select * from v_companyplan where datedIFF(Year, getDate(),companyplan_year )='0'");
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow rdr in ds.Tables[0].Rows)
                {
                    XmlElement xmlrow = xmlDoc.CreateElement("row");
                    xmlrow.SetAttribute("id", rdr["companyplan_id"].ToString());
                    foreach (DataColumn column in ds.Tables[0].Columns)
                    {
                        XmlElement xmlcell = xmlDoc.CreateElement("cell");
                        if (column.ColumnName == "companyplan_year")
                        {
                            // The plan year is shown as a full yyyy-MM-dd date. The value must
                            // parse as a date, or Convert throws.
                            xmlcell.InnerText = Convert.ToDateTime(rdr[column.ColumnName].ToString()).ToString("yyyy-MM-dd");
                        }
                        else
                        {
                            xmlcell.InnerText = rdr[column.ColumnName].ToString();
                        }
                        xmlrow.AppendChild(xmlcell);
                    }
                    xmlroot.AppendChild(xmlrow);
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlroot);
            result += xmlDoc.InnerXml;
            return result;
        }
        /// <summary>
        /// Adds or updates a company plan from the pid, pnum, pdate and rowid request values. All
        /// four must be present for either operation.
        /// </summary>
        private string savecompany(string oper)
        {
            string pid = Request["pid"].ToString();
            string pnum = Request["pnum"].ToString();
            string pdate = Request["pdate"].ToString();
            string rowid = Request["rowid"].ToString();
            string sql = string.Empty;
            DataSet ds;
            string s;
            // With pcadd, the insert is skipped when the product already has a plan in the same
            // year as pdate. That keeps at most one company plan per product and year through this
            // path.
            if (oper == "pcadd")
            {
                sql = "select product_id from companyplan where product_id='" + SqlText(pid) + "' and datediff(Year,companyplan_year,'" + SqlText(pdate) + "')='0'";
                if (new DBUnitity.DBConn().getDataSet(sql).Tables[0].Rows.Count <= 0)
                {

                    // The SELECT @@identity in the same batch returns the new companyplan_id,
                    // which is sent back so the client can key the new row.
                    sql = "insert into CompanyPlan(product_id,companyplan_num,companyplan_year,companyplan_date) values('" + SqlText(pid) + "','" + SqlText(pnum) + "','" + SqlText(pdate) + "',getdate()) SELECT @@identity as cplanid";

                    ds = new DBUnitity.DBConn().getDataSet(sql);
                    s = ds.Tables[0].Rows[0]["cplanid"].ToString();
                    return "{result :\"1\",returnval :\"公司计划添加成功\",id:\"" + s.ToString() + "\"}";

                }
                else
                {
                    return "{result :\"0\",returnval :\"计划已经存在\"}";
                }

            }
            else
            {
                // Any oper other than pcadd rewrites the row named by rowid. The reply is the same
                // success text whatever Update returns.
                sql = "update CompanyPlan set product_id='" + SqlText(pid) + "',companyplan_num='" + SqlText(pnum) + "',companyplan_year='" + SqlText(pdate) + "' where companyplan_id='" + SqlText(rowid) + "'";
                new DBUnitity.DBConn().Update(sql);
                return "{result :\"1\",returnval :\"公司计划修改成功\"}";
            }
        }
        /// <summary>
        /// The reply depends on Delete's return. A positive value gives result "1", and anything
        /// else gives "0".
        /// </summary>
        private string deletecompany()
        {
            string rowid = Request["rowid"].ToString();
            string sql = "delete from companyplan where companyplan_id='" + SqlText(rowid) + "'";
            int i = new DBUnitity.DBConn().Delete(sql);
            if (i > 0)
            {
                return "{result :\"1\",returnval :\"删除公司计划成功\"}";
            }
            else
            {
                return "{result :\"0\",returnval :\"删除公司计划失败\"}";
            }
        }
        /// <summary>
        /// Adds a manager's plan. With padd, it adds a per-product plan to PersonPlan. With
        /// pdetail, it adds a monthly overall plan to PersonallPlan.
        /// </summary>
        private string saveperson(string oper)
        {
            string pid = Request["pid"].ToString();
            string pnum = Request["pnum"].ToString();
            string pdate = Request["pdate"].ToString();
            // The plan belongs to the manager chosen in the tree, as for the plan grid's cells.
            string mid = Request["mid"].ToString();
            string sql = string.Empty;
            DataSet ds;
            string s;
            if (oper == "padd")
            {
                // A product plan is unique per product, manager and month. datediff on Month is 0
                // only when the stored month and pdate fall in the same year and month.
                sql = "select product_id from PersonPlan where product_id='" + SqlText(pid) + "' and manager_id='" + SqlText(mid) + "' and datediff(Month,personplan_month,'" + SqlText(pdate) + "')='0'";
                if (new DBUnitity.DBConn().getDataSet(sql).Tables[0].Rows.Count <= 0)
                {

                    // The column name perlsonplan_date must be kept as written here and in
                    // editpersonplan.
                    sql = "insert into PersonPlan(product_id,manager_id,personplan_num,personplan_month,perlsonplan_date) values('" + SqlText(pid) + "','" + SqlText(mid) + "','" + SqlText(pnum) + "','" + SqlText(pdate) + "',getdate()) SELECT @@identity as planid";

                    ds = new DBUnitity.DBConn().getDataSet(sql);
                    s = ds.Tables[0].Rows[0]["planid"].ToString();
                    return "{result :\"1\",returnval :\"公司计划添加成功\",id:\"" + s.ToString() + "\"}";

                }
                else
                {
                    return "{result :\"0\",returnval :\"计划已经存在\"}";
                }
            }
            else if (oper == "pdetail")
            {
                // The overall plan is unique per manager and month, with no product involved.
                sql = "select product_id from PersonallPlan where manager_id='" + SqlText(mid) + "' and datediff(Month,personallplan_month,'" + SqlText(pdate) + "')='0'";
                if (new DBUnitity.DBConn().getDataSet(sql).Tables[0].Rows.Count <= 0)
                {

                    sql = "insert into PersonallPlan(manager_id,personallplan_num,personallplan_month,personallplan_date) values('" + SqlText(mid) + "','" + SqlText(pnum) + "','" + SqlText(pdate) + "',getdate()) SELECT @@identity as planid";

                    ds = new DBUnitity.DBConn().getDataSet(sql);
                    s = ds.Tables[0].Rows[0]["planid"].ToString();
                    return "{result :\"1\",returnval :\"公司计划添加成功\",id:\"" + s.ToString() + "\"}";

                }
                else
                {
                    return "{result :\"0\",returnval :\"月份总计划已经存在\"}";
                }
            }
            else
            {
                // Any other oper writes nothing and returns the update-success reply.
                return "{result :\"1\",returnval :\"公司计划修改成功\"}";
            }

        }
        /// <summary>
        /// Saves one edited cell of the plan grid. The plan row is chosen by rowid, the month by
        /// icol, and the year is always the current one. An existing record is updated in place;
        /// otherwise a new one is inserted.
        /// </summary>
        private string editpersonplan(string rowid, string mid, string icol, string value)
        {
            string sql = string.Empty;
            string month = string.Empty;
            // The month is icol minus one, so icol "4" edits month 3. icol must be an integer, or
            // Convert throws.
            month = (Convert.ToInt32(icol) - 1).ToString();
            // This local result shadows the class field and holds the count returned by Update or
            // Insert.
            int result = 0;
            DataSet ds;
            // The -1 row of the grid is the manager's monthly total, stored in personallplan. Any
            // other rowid is a product_id in personplan.
            if (rowid == "-1")
            {
                sql = "select product_id from personallplan where datediff(year,getdate(),personallplan_month)=0 and manager_id='" + SqlText(mid) + "' and month(personallplan_month)=" + month;
                ds = new DBUnitity.DBConn().getDataSet(sql);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    sql = "update personallplan set personallplan_num='" + SqlText(value) + "' where datediff(year,getdate(),personallplan_month)=0 and manager_id='" + SqlText(mid) + "' and month(personallplan_month)=" + month;
                    result = new DBUnitity.DBConn().Update(sql);
                }
                else
                {
                    // The month date is built as the current year, a dash, the month and "-01".
                    // For month 3 of year Y, the stored text is "Y-3-01".
                    sql = "insert into personallplan (manager_id,personallplan_num,personallplan_month,personallplan_date) values ('" + SqlText(mid) + "','" + SqlText(value) + "',convert(varchar(4),year(getdate()))+'-'+'" + month + "'+'-01',getdate())";
                    result = new DBUnitity.DBConn().Insert(sql);
                }
            }
            else
            {
                sql = "select product_id from personplan where datediff(year,getdate(),personplan_month)=0 and manager_id='" + SqlText(mid) + "' and month(personplan_month)=" + month + " and product_id='" + SqlText(rowid) + "'";
                ds = new DBUnitity.DBConn().getDataSet(sql);
                if (ds.Tables[0].Rows.Count > 0)
                {
                    sql = "update personplan set personplan_num='" + SqlText(value) + "' where datediff(year,getdate(),personplan_month)=0 and manager_id='" + SqlText(mid) + "' and month(personplan_month)=" + month + " and product_id='" + SqlText(rowid) + "'";
                    result = new DBUnitity.DBConn().Update(sql);
                }
                else
                {
                    sql = "insert into personplan (product_id,manager_id,personplan_num,personplan_month,perlsonplan_date) values ('" + SqlText(rowid) + "','" + SqlText(mid) + "','" + SqlText(value) + "',convert(varchar(4),year(getdate()))+'-'+'" + month + "'+'-01',getdate())";
                    result = new DBUnitity.DBConn().Insert(sql);
                }
            }
            // Both replies carry result "1", so only the returnval text distinguishes a saved edit
            // from one that changed nothing.
            if (result > 0)
            {
                return "{result :\"1\",returnval :\"个人计划修改成功\"}";
            }
            else
            {
                return "{result :\"1\",returnval :\"个人计划修改不成功\"}";
            }
        }
        #endregion
        /// <summary>
        /// Shared by Page_Load and every handler, which assign to it and return it. It lives on the
        /// page instance created for each request.
        /// </summary>
        string result = string.Empty;
    }
}
