/*
 * Serves AJAX requests for production task sheets, picking a handler from the "action" request
 * parameter and writing its text back as the response. Read handlers run SQL against task and
 * order views and wrap each result row in a "row" element holding one "cell" per column under a
 * "rows" root, the shape a paged grid reads. The save and delete handlers change tasklist and
 * taskdetail, then call updateorderdetail and then updateorderstate for each affected order
 * detail. That order matters: updateorderdetail recomputes each detail's task_flag, and
 * updateorderstate reads those flags to set the order header's order_task. Ids go through SqlIds
 * and free text through SqlText before being joined into SQL strings.
 */
#region Using Directives

using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text.RegularExpressions;
#endregion
namespace BRAVONIA.application
{
    /// <summary>
    /// 生产任务单
    /// </summary>
    public class saleTask :System.Web.UI.Page
    {
        /// <summary>
        /// Each handler stores its output here and also returns it, and Page_Load writes it out; an
        /// unknown action leaves it empty, so the response body is empty.
        /// </summary>
        private string result = string.Empty;
        /// <summary>
        /// Every branch calls ToString on its request parameters, so a missing parameter throws
        /// NullReferenceException before any handler runs.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Dispatch key; it is compared case-sensitively against the fixed case labels below.
            switch (Request.Params["action"].ToString())
            {
                // Paged task list; the session's uservis value decides whether the user sees all
                // tasks or only their own.
                case "main":
                    result = gettasklist(Convert.ToString(Session["userid"]), Convert.ToString(Session["uservis"])
                        , Request.Params["rows"].ToString(), Request.Params["page"].ToString());
                    break;
                case "sub":
                    result = gettaskdetail(Request.Params["id"].ToString());
                    break;
                // Order details that can still be added to a task; ids lists the details already
                // shown on the client, and wsp filters by workshop.
                case "order":
                    result = getorderlist(Convert.ToString(Session["userid"]), Convert.ToString(Session["uservis"])
                        , Request.Params["ids"].ToString(),Request.Params["wsp"].ToString());
                    break;
                // Detail rows of one task, laid out for the edit popup.
                case "task":
                    result = getpoptask(Request.Params["tid"].ToString());
                    break;
                // Task list filtered by customer name and order receive-date range, paged like
                // "main".
                case "tasksearch":
                    result = getsearchtasklist(Request.Params["ctm"].ToString()
                        , Request.Params["begin"].ToString(), Request.Params["end"].ToString()
                        , Request.Params["rows"].ToString(), Request.Params["page"].ToString());
                    break;
                // The save and del branches return brace-delimited result text, not XML, but it is
                // written under the same content type.
                case "save":
                    result = savepoptask(Request.Params["tid"].ToString(), Request.Params["tno"].ToString(),
                        Request.Params["tdate"].ToString(), Request.Params["tasklist"].ToString()
                        , Convert.ToString(Session["userid"]));
                    break;
                case "del":
                    result = deletetask(Request.Params["tid"].ToString());
                    break;

            }
            // Set for every action, including the save and del branches.
            Response.ContentType = "text/xml";
            Response.Write(result);
        }

        #region SQL值处理
        /// <summary>
        /// Doubles every single quote, so the text can sit inside a '...' SQL literal without
        /// ending it. For example, O'Neil becomes O''Neil. Null passes through unchanged.
        /// </summary>
        private static string SqlText(string value)
        {
            return value == null ? value : value.Replace("'", "''");
        }

        /// <summary>
        /// Accepts one integer or a comma-separated list of integers, each optionally negative and
        /// padded with spaces, such as "3" or " 4, -1,7". It returns the value unchanged and throws
        /// FormatException on anything else. Null and empty strings pass without a check.
        /// </summary>
        private static string SqlIds(string value)
        {
            // Does not match "all" or any letters, so callers that use such sentinel values must
            // test for them before calling this.
            if (!string.IsNullOrEmpty(value) && !Regex.IsMatch(value, @"^\s*-?\d+\s*(,\s*-?\d+\s*)*$"))
            {
                throw new FormatException("无效的编号: " + value);
            }
            return value;
        }
        #endregion

        #region 查询生产任务单列表
        /// <summary>
        /// Calls the p_page_split procedure with the select text, page index and page size. It
        /// reads the page's rows from result table 1 and the total row count from table 2, row 0,
        /// column 0.
        /// </summary>
        private string gettasklist(string userid,string visflag,string rows ,string pageindex)
        {
            string sql = string.Empty;
            // A uservis of "1" lists every task; any other value, including an empty session,
            // filters by the session user id.
            if (visflag == "1")
            {
                sql = @"select task_id,task_no ,task_date,workshopid,task_workshoper from v_tasklist ";
                
            }
            else
            {
                // The select has no single quotes, so it can be embedded directly between the
                // quotes of the exec call below.
                sql = @" select task_id,task_no ,task_date ,workshopid,task_workshoper from v_tasklist where User_id=" + SqlIds(userid);
            }
            // The page index and page size are quote-escaped but not checked as numbers. A
            // non-numeric page size throws later, in Convert.ToInt32.
            string splitsql = @"exec p_page_split '"+ sql + @"','"+ SqlText(pageindex) + @"','"+ SqlText(rows) + @"'";
            DBUnitity.DBConn db = new DBUnitity.DBConn();
            DataSet ds = db.getDataSet(splitsql);
            //创建Xml文档对象
            XmlDocument tempxml = new XmlDocument();
            //创建根元素对象
            XmlElement xmlrows = tempxml.CreateElement("rows");
            // With no rows on the page the root stays empty: no page, total or records elements
            // are written.
            if (ds.Tables[1].Rows.Count > 0)
            {
                XmlElement xmlpage = tempxml.CreateElement("page");
                xmlpage.InnerText = pageindex;
                xmlrows.AppendChild(xmlpage);

                XmlElement xmltotal = tempxml.CreateElement("total");
                // Total pages is the ceiling of records divided by page size. For example, 45
                // records at 20 per page gives 45 % 20 = 5 > 0, so 45 / 20 + 1 = 3 pages, while 40
                // records gives exactly 2. A page size of 0 throws DivideByZeroException.
                xmltotal.InnerText = Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()) % Convert.ToInt32(rows) > 0 ? (Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()) / Convert.ToInt32(rows) + 1).ToString()
                    : (Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()) / Convert.ToInt32(rows)).ToString();
                xmlrows.AppendChild(xmltotal);

                XmlElement xmlrecords = tempxml.CreateElement("records");
                xmlrecords.InnerText = ds.Tables[2].Rows[0][0].ToString();
                xmlrows.AppendChild(xmlrecords);
                //遍历数据行
                foreach (DataRow row in ds.Tables[1].Rows)
                {
                    //创建子元素对象
                    XmlElement xmlrow = tempxml.CreateElement("row");
                    // The row id is the task key, and the client uses it to ask for the task's
                    // details ("sub") or to delete it ("del").
                    xmlrow.SetAttribute("id", row["task_id"].ToString());//------------动态

                    //遍历表字段
                    foreach (DataColumn column in ds.Tables[1].Columns)
                    {
                        XmlElement xmlcellele = tempxml.CreateElement("cell");
                        // The date cell is cut to yyyy-MM-dd. The stored value must parse as a
                        // date, because an empty or null value makes Convert.ToDateTime throw.
                        if (column.ColumnName == "task_date")
                        {
                            xmlcellele.InnerText = Convert.ToDateTime(row[column.ColumnName].ToString()).ToString("yyyy-MM-dd");
                        }
                        else
                        {
                            xmlcellele.InnerText = row[column.ColumnName].ToString();
                        }

                        // The paging result may carry a rowstat column. Its cell is built but
                        // never attached, so the grid only sees the selected task columns, in
                        // select order.
                        if (column.ColumnName.ToLower() != "rowstat")
                        {
                            xmlrow.AppendChild(xmlcellele);
                        }
                    }

                    //添加子节点到根节点
                    xmlrows.AppendChild(xmlrow);

                }
                
            }
            //添加根节点到文档
            tempxml.AppendChild(xmlrows);
            // The declaration is written by hand in front of InnerXml, which does not include one.
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += tempxml.InnerXml;
            return result;
        }
        /// <summary>
        /// Unlike gettasklist, this search has no user filter. It finds tasks that have at least
        /// one detail pointing at an order detail whose order matches the customer and date
        /// conditions.
        /// </summary>
        private string getsearchtasklist(string custom ,string begin ,string end,string rows ,string pageindex)
        {
            // The customer text arrives URL-encoded and is decoded before matching; only an
            // exactly empty result skips the customer filter.
            string strcw = Server.UrlDecode(custom);
            string sql = string.Empty;
            // A customer given narrows the orders to those of the customers whose names hold it.
            string customcondition = string.Empty;
            // The name lookup uses a parameter, so the LIKE pattern is "%text%" and matches names
            // that contain the text anywhere.
            if (strcw != string.Empty)
            {
                DataTable customs = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, "select custom_id from custom where custom_name like @name",
                    new SqlParameter("@name", "%" + strcw + "%")).Tables[0];
                // Builds something like "custom_id in (0,12,35) and ". The leading 0 keeps the
                // list well-formed when no customer matches, and Convert.ToInt32 writes every id
                // as plain integer text.
                customcondition = "custom_id in (0" + string.Concat(customs.Rows.Cast<DataRow>().Select(r => "," + Convert.ToInt32(r[0]))) + ") and ";
            }
            // The whole select is passed as a quoted string to exec, so the date literals are
            // written as '' and the dates are escaped twice; after the outer quoting is removed
            // they become normal '...' literals. The two datediff tests keep orders whose
            // receive_date falls on or after begin and on or before end, counted in whole days.
            sql = @"select task_id,task_no,task_date,workshopid,task_workshoper from v_tasklist a where   a.task_id in (select task_id  from taskdetail where orderdetail_id in (select orderdetail_id from orderdetail where orderlist_id in( select order_id from orderlist where " + customcondition + @" datediff(day,receive_date, ''" +
                                                SqlText(SqlText(begin)) + @"'')<=0 and datediff(day,receive_date, ''" + SqlText(SqlText(end)) + @"'')>=0)))";
            // Same paging call as in gettasklist, so the result tables are read the same way
            // below.
            string splitsql = @"exec p_page_split '" + sql + @"','" + SqlText(pageindex) + @"','" + SqlText(rows) + @"'";
            DBUnitity.DBConn db = new DBUnitity.DBConn();
            DataSet ds = db.getDataSet(splitsql);
            //创建Xml文档对象
            XmlDocument tempxml = new XmlDocument();
            //创建根元素对象
            XmlElement xmlrows = tempxml.CreateElement("rows");
            // Builds the same XML as gettasklist: page, total pages, records, then one row per
            // task.
            if (ds.Tables[1].Rows.Count > 0)
            {
                XmlElement xmlpage = tempxml.CreateElement("page");
                xmlpage.InnerText = pageindex;
                xmlrows.AppendChild(xmlpage);

                XmlElement xmltotal = tempxml.CreateElement("total");
                // Same ceiling division as in gettasklist. For example, 7 records at 5 per page
                // gives 2 pages.
                xmltotal.InnerText = Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()) % Convert.ToInt32(rows) > 0 ? (Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()) / Convert.ToInt32(rows) + 1).ToString()
                    : (Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()) / Convert.ToInt32(rows)).ToString();
                xmlrows.AppendChild(xmltotal);

                XmlElement xmlrecords = tempxml.CreateElement("records");
                xmlrecords.InnerText = ds.Tables[2].Rows[0][0].ToString();
                xmlrows.AppendChild(xmlrecords);
                //遍历数据行
                foreach (DataRow row in ds.Tables[1].Rows)
                {
                    //创建子元素对象
                    XmlElement xmlrow = tempxml.CreateElement("row");
                    xmlrow.SetAttribute("id", row["task_id"].ToString());//------------动态

                    //遍历表字段
                    foreach (DataColumn column in ds.Tables[1].Columns)
                    {
                        XmlElement xmlcellele = tempxml.CreateElement("cell");
                        if (column.ColumnName == "task_date")
                        {
                            xmlcellele.InnerText = Convert.ToDateTime(row[column.ColumnName].ToString()).ToString("yyyy-MM-dd");
                        }
                        else
                        {
                            xmlcellele.InnerText = row[column.ColumnName].ToString();
                        }
                        // The rowstat column added by paging is kept out of the row, as in
                        // gettasklist.
                        if (column.ColumnName.ToLower() != "rowstat")
                        {
                            xmlrow.AppendChild(xmlcellele);
                        }
                    }

                    //添加子节点到根节点
                    xmlrows.AppendChild(xmlrow);

                }

            }
            //添加根节点到文档
            tempxml.AppendChild(xmlrows);
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += tempxml.InnerXml;
            return result;
        }
        #endregion

        #region 查询从表
        /// <summary>
        /// Returns every detail of one task in one block, with no page, total or records elements,
        /// because no paging is done.
        /// </summary>
        private string gettaskdetail(string subid)
        {
            string sql = string.Empty;
            // order_kp is turned into a letter: 0 becomes B and any other non-null value becomes
            // K.
            sql = "select taskdetail_id,orderdetail_id,product_id,custom_no,custom_name,product_name,product_color,product_size" +
                @",CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp" +
                @",task_number,product_saleprice,product_price,product_uses,remark,task_postprice,submitdate from v_task " +
                @" where task_id=" + SqlIds(subid);
            DBUnitity.DBConn db = new DBUnitity.DBConn();
            DataSet ds = db.getDataSet(sql);
            //创建Xml文档对象
            XmlDocument tempxml = new XmlDocument();
            //创建根元素对象
            XmlElement xmlrows = tempxml.CreateElement("rows");
            // Cells follow the select list's column order, so changing the select changes the
            // grid's column positions.
            if (ds.Tables[0].Rows.Count > 0)
            {
                //遍历数据行
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    //创建子元素对象
                    XmlElement xmlrow = tempxml.CreateElement("row");
                    xmlrow.SetAttribute("id", row["taskdetail_id"].ToString());//------------动态

                    //遍历表字段
                    foreach (DataColumn column in ds.Tables[0].Columns)
                    {
                        XmlElement xmlcellele = tempxml.CreateElement("cell");
                        if (column.ColumnName == "submitdate")
                        {
                            xmlcellele.InnerText = Convert.ToDateTime(row[column.ColumnName].ToString()).ToString("yyyy-MM-dd");
                        }
                        else
                        {
                            xmlcellele.InnerText = row[column.ColumnName].ToString();
                        }
                        xmlrow.AppendChild(xmlcellele);
                    }

                    //添加子节点到根节点
                    xmlrows.AppendChild(xmlrow);

                }
            }
            //添加根节点到文档
            tempxml.AppendChild(xmlrows);
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += tempxml.InnerXml;
            return result;

        }
        #endregion

        #region 订单列表
        /// <summary>
        /// Lists order details from v_orderfortask. It applies an optional user filter (skipped
        /// when visflag is "1"), an optional workshop filter (skipped when workshopid is "0") and
        /// an optional exclusion list, so eight SQL variants are possible.
        /// </summary>
        private string getorderlist(string userid, string visflag, string ids,string workshopid)
        {
            // Both ids are checked up front, because every variant below may join them into the
            // SQL.
            userid = SqlIds(userid);
            workshopid = SqlIds(workshopid);
            string sql = string.Empty;
            // "all" means nothing is excluded. It is tested before SqlIds, which would reject it.
            if (ids == "all") {
                if (visflag == "1")
                {
                    sql = @"select orderdetail_id,receive_date,order_date,workshopid,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,submitdate,task_num from v_orderfortask ";
                    // A workshopid of "0" means every workshop, so the where clause only gets a
                    // workshop test for other values.
                    if (workshopid != "0")
                    {
                        sql = @"select orderdetail_id,receive_date,order_date,workshopid,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,submitdate,task_num from v_orderfortask where workshopid=" + workshopid;
                    }
                }
                else
                {
                    sql = @"select orderdetail_id,receive_date,order_date,workshopid,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,submitdate,task_num from v_orderfortask  where user_id=" + userid;
                    if (workshopid != "0")
                    {
                        sql = @"select orderdetail_id,receive_date,order_date,workshopid,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,submitdate,task_num from v_orderfortask where user_id=" + userid + "  and workshopid=" + workshopid;
                    }
                }
            }
            else {
                // Any value other than "all" must be an integer list. It becomes a "not in" list,
                // so details the client already holds are not offered again.
                ids = SqlIds(ids);
                if (visflag == "1")
                {
                    sql = @"select orderdetail_id,receive_date,order_date,workshopid,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,submitdate,task_num from v_orderfortask  where orderdetail_id not in (" + ids + ")";
                    if (workshopid != "0")
                    {
                        sql = @"select orderdetail_id,receive_date,order_date,workshopid,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,submitdate,task_num from v_orderfortask  where orderdetail_id not in (" + ids + ")  and workshopid=" + workshopid;
                    }
                }
                else
                {
                    sql = @"select orderdetail_id,receive_date,order_date,workshopid,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,submitdate,task_num from v_orderfortask  where user_id=" + userid +" and   orderdetail_id not in (" + ids + ")";
                    if (workshopid != "0")
                    {
                        sql = @"select orderdetail_id,receive_date,order_date,workshopid,product_workshop,custom_no,custom_name,product_id,product_name,product_color,product_size,product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,submitdate,task_num from v_orderfortask  where user_id=" + userid + " and   orderdetail_id not in (" + ids + ")  and workshopid=" + workshopid;
                     }
                }
            }
           
            DBUnitity.DBConn db = new DBUnitity.DBConn();
            DataSet ds = db.getDataSet(sql);
            //创建Xml文档对象
            XmlDocument tempxml = new XmlDocument();
            //创建根元素对象
            XmlElement xmlrows = tempxml.CreateElement("rows");
            // All matching rows are sent as one page, so page and total are fixed at 1 and records
            // is the row count.
            if (ds.Tables[0].Rows.Count > 0)
            {
                XmlElement xmlpage = tempxml.CreateElement("page");
                xmlpage.InnerText = "1";
                xmlrows.AppendChild(xmlpage);

                // A constant 1, because no paging is applied to this query.
                XmlElement xmltotal = tempxml.CreateElement("total");
                xmltotal.InnerText = "1";
                xmlrows.AppendChild(xmltotal);

                XmlElement xmlrecords = tempxml.CreateElement("records");
                xmlrecords.InnerText = ds.Tables[0].Rows.Count.ToString();
                xmlrows.AppendChild(xmlrecords);
                //遍历数据行
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    //创建子元素对象
                    XmlElement xmlrow = tempxml.CreateElement("row");
                    xmlrow.SetAttribute("id", row["orderdetail_id"].ToString());//------------动态

                    //遍历表字段
                    foreach (DataColumn column in ds.Tables[0].Columns)
                    {
                        XmlElement xmlcellele = tempxml.CreateElement("cell");
                        // All three date columns are cut to yyyy-MM-dd, and each must hold a value
                        // that parses as a date.
                        if (column.ColumnName == "submitdate" || column.ColumnName == "receive_date" || column.ColumnName == "order_date")
                        {
                            xmlcellele.InnerText = Convert.ToDateTime(row[column.ColumnName].ToString()).ToString("yyyy-MM-dd");
                        }
                        else
                        {
                            xmlcellele.InnerText = row[column.ColumnName].ToString();
                        }
                        xmlrow.AppendChild(xmlcellele);
                    }

                    //添加子节点到根节点
                    xmlrows.AppendChild(xmlrow);

                }
            }
            //添加根节点到文档
            tempxml.AppendChild(xmlrows);
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += tempxml.InnerXml;
            return result;

        }
        #endregion

        #region 弹窗数据
        /// <summary>
        /// Returns a task's details for the edit popup; unlike gettaskdetail, it gives no customer
        /// name and adds one extra cell per row.
        /// </summary>
        private string getpoptask(string taskid) { 
            string sql = string.Empty;
            // task_number is read under the alias product_weight, so that cell is labelled with
            // the same column name the order list uses for its quantity.
            sql = @"select taskdetail_id,orderdetail_id,custom_no,product_id,product_name,product_color,product_size,task_number as product_weight,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,task_postprice,submitdate" +
                " from v_task " +
                        @" where task_id=" + SqlIds(taskid);

            DBUnitity.DBConn db = new DBUnitity.DBConn();
            DataSet ds = db.getDataSet(sql);
            //创建Xml文档对象
            XmlDocument tempxml = new XmlDocument();
            //创建根元素对象
            XmlElement xmlrows = tempxml.CreateElement("rows");
            if (ds.Tables[0].Rows.Count > 0)
            {
                //遍历数据行
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    //创建子元素对象
                    XmlElement xmlrow = tempxml.CreateElement("row");
                    xmlrow.SetAttribute("id", row["taskdetail_id"].ToString());

                    //遍历表字段
                    foreach (DataColumn column in ds.Tables[0].Columns)
                    {
                        XmlElement xmlcellele = tempxml.CreateElement("cell");
                        if (column.ColumnName == "submitdate")
                        {
                            xmlcellele.InnerText = Convert.ToDateTime(row[column.ColumnName].ToString()).ToString("yyyy-MM-dd");
                        }
                        else
                        {
                            xmlcellele.InnerText = row[column.ColumnName].ToString();
                        }
                        xmlrow.AppendChild(xmlcellele);
                    }
                    // A constant "0" cell goes after the column cells in every row, so each row
                    // has one more cell than the select has columns.
                    XmlElement xmlcellela = tempxml.CreateElement("cell");
                    xmlcellela.InnerText = "0";
                    xmlrow.AppendChild(xmlcellela);
                    //添加子节点到根节点
                    xmlrows.AppendChild(xmlrow);

                }
            }
            //添加根节点到文档
            tempxml.AppendChild(xmlrows);
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += tempxml.InnerXml;
            return result;
        }
        #endregion

        #region 保存生产任务单
        /// <summary>
        /// Saves a task header and its detail changes, returning brace-delimited text: result 0 for
        /// a duplicate task number, 1 for success and -1 if any step throws. The header is written
        /// first, so tid holds a real task id before any detail row is inserted.
        /// </summary>
        public string savepoptask(string tid, string tno, string tdate, string tasklist,string userid)
        {
            try
            {
                // The ids of detail rows to remove come from the "del" request value, not from a
                // parameter; "0" means there is nothing to remove.
                string dlist = SqlIds(Request["del"]);
                tid = SqlIds(tid);
                userid = SqlIds(userid);
                tno = SqlText(tno);
                tdate = SqlText(tdate);
                string sql = string.Empty;
                string sqlsub = string.Empty;
                //生产任务单名称检测
                if (tid != "0")
                {
                    // When editing, the task's own row is left out, so keeping the current number
                    // is not reported as a duplicate.
                    sql = "select task_id from tasklist where task_no='" + tno + "' and task_id!=" + tid;
                }
                else
                {
                    sql = "select task_id from tasklist where task_no='" + tno + "'";
                }
                // Any other task with the same number stops the save before anything is written.
                int cnts = new DBUnitity.DBConn().getDataSet(sql).Tables[0].Rows.Count;
                if (cnts > 0)
                {
                    // An early return: no header or detail changes are made.
                    return "{result :\"0\",returnval :\"任务单号已经存在！\"}";
                }
                // A tid of "0" means a new task; any other value updates the existing header's
                // number and date.
                if (tid != "0")
                {
                    sql = "update tasklist set task_no='" + tno + "',task_date='" + tdate + @"'  where task_id=" + tid;
                    new DBUnitity.DBConn().Update(sql);

                }
                else
                {//插入类型
                    // The insert and SELECT @@identity run in one batch, so the new key comes back
                    // in the same result set.
                    sql = "insert into  tasklist (task_no,task_date,user_id) values('" + tno + @"','" + tdate +
                    @"'," + userid + ") SELECT @@identity as taskid";
                    DataSet ds = new DBUnitity.DBConn().getDataSet(sql);
                    // tid is replaced by the new key, so the detail inserts below attach to the
                    // new task.
                    tid = ds.Tables[0].Rows[0]["taskid"].ToString();

                }
                if (dlist != "0") { 
                   //子表删除ids
                    sqlsub = "select orderdetail_id from taskdetail where taskdetail_id in (" + dlist + ")";
                    // The order detail ids are read before the delete, because afterwards the
                    // deleted rows no longer lead to their order details.
                    DataTable dt = new DBUnitity.DBConn().getDataSet(sqlsub).Tables[0];
                    string dids = "";
                    if (dt.Rows.Count > 0)
                    {
                        foreach (DataRow row in dt.Rows)
                        {
                            dids = dids + row["orderdetail_id"].ToString() + ",";
                        }
                        dids = dids.TrimEnd(',');
                    }
                    else {
                        // With no matching rows the list falls back to "0", which keeps it
                        // well-formed.
                        dids = "0";
                    }
                    // cnts is reused to hold the number of deleted rows; it is above 0 only when
                    // rows existed, so dids then holds real order detail ids.
                    sql = "delete from taskdetail where taskdetail_id in ("+ dlist + ")";
                    cnts=new DBUnitity.DBConn().Delete(sql);
                    //更新字表数据
                    if (cnts > 0)
                    {
                        // Flags are recomputed after the delete, so the removed quantities no
                        // longer count toward their order details.
                        updateorderdetail(dids, "del");
                        updateorderstate(dids, "del");
                    }
               }

                //子表数据
                if (tasklist.Length > 0)
                {
                    // Entries are joined with commas, and each has the form id/number/op. For
                    // example, "15/200/1,8/50/2" inserts a detail for order detail 15 with
                    // quantity 200 and sets existing detail 8 to 50.
                    if (tasklist.IndexOf(',') > 0)
                    {
                        //多数据
                        string[] arraystr = tasklist.Split(',');
                        // Each entry is handled and its flags recomputed before the next one, so
                        // later entries see the earlier writes.
                        foreach (string s in arraystr)
                        {
                            // An entry with fewer than three parts throws
                            // IndexOutOfRangeException, which the catch turns into result -1.
                            string[] detailstr = s.Split('/');
                            // Op "1" inserts, and its id is an order detail id; op "2" updates,
                            // and its id is a task detail id; any other op is skipped.
                            if (detailstr[2].ToString() == "1")
                            {
                                sql = "insert into taskdetail (task_id,orderdetail_id,task_number) values(" + tid + @"," +
                                    SqlIds(detailstr[0].ToString()) + @",'" + SqlText(detailstr[1].ToString()) + "')";
                                new DBUnitity.DBConn().Insert(sql);
                                updateorderdetail(detailstr[0].ToString(),"add");
                                updateorderstate(detailstr[0].ToString(), "add");
                            }
                            else if (detailstr[2].ToString() == "2")
                            {
                                // For an update, the id is a task detail id, so the recalculation
                                // below is called with "edit" to find the order detail through
                                // taskdetail.
                                sql = "update taskdetail set task_number='" + SqlText(detailstr[1].ToString()) + "' where taskdetail_id=" + SqlIds(detailstr[0].ToString());
                                new DBUnitity.DBConn().Update(sql);
                                updateorderdetail(detailstr[0].ToString(), "edit");
                                updateorderstate(detailstr[0].ToString(), "edit");
                            }
                        }
                    }
                    else {
                        // A single entry without a comma takes the same steps as one entry of the
                        // loop above.
                        string[] detailstr = tasklist.Split('/');
                        if (detailstr[2].ToString() == "1")
                        {
                            sql = "insert into taskdetail (task_id,orderdetail_id,task_number) values(" + tid + @"," +
                                SqlIds(detailstr[0].ToString()) + @",'" + SqlText(detailstr[1].ToString()) + "')";
                            new DBUnitity.DBConn().Insert(sql);
                            updateorderdetail(detailstr[0].ToString(), "add");
                            updateorderstate(detailstr[0].ToString(), "add");
                        }
                        else if (detailstr[2].ToString() == "2")
                        {
                            sql = "update taskdetail set task_number='" + SqlText(detailstr[1].ToString()) + "' where taskdetail_id=" + SqlIds(detailstr[0].ToString());
                            new DBUnitity.DBConn().Update(sql);
                            updateorderdetail(detailstr[0].ToString(), "edit");
                            updateorderstate(detailstr[0].ToString(), "edit");
                        }
                    }
                }
                // Reached after all header, delete and detail steps have run without an exception.
                return "{result :\"1\",returnval :\"生产任务单修改成功\"}";
            }
            catch (Exception)
            {
                // Any exception ends in this reply, including FormatException from SqlIds; steps
                // that ran before the exception stay written.
                return "{result :\"-1\",returnval :\"操作异常可能光标未离开,编辑框\"}";
            }
         }
        #endregion

        #region 删除生产任务单主从表
        /// <summary>
        /// Deletes a task's details, then its header, and if the header delete hit a row,
        /// recomputes flags for every order detail the task used.
        /// </summary>
        private string deletetask(string taskid)
        {
            taskid = SqlIds(taskid);
            string sql = string.Empty;
            string sqlsub = string.Empty;
            // The order detail ids are read before any delete, because afterwards they can no
            // longer be found by task.
            sqlsub = "select orderdetail_id from taskdetail where task_id=" + taskid;
            DataTable dt = new DBUnitity.DBConn().getDataSet(sqlsub).Tables[0];
            string dids = "";
            if (dt.Rows.Count > 0)
            {
                foreach (DataRow row in dt.Rows)
                {
                    dids = dids + row["orderdetail_id"].ToString() + ",";
                }
                dids = dids.TrimEnd(',');
            }
            else {
                dids = "0";
            }
            // Details are deleted before the header, so no detail row is left pointing at a
            // removed task.
            sql = "delete  from taskdetail where task_id=" + taskid;
            new DBUnitity.DBConn().Delete(sql);
            sql = "delete from tasklist where task_id=" + taskid;
            int xh = new DBUnitity.DBConn().Delete(sql);
            // The flags are only recomputed when the header row was really deleted.
            if (xh > 0)
            {
                updateorderdetail(dids, "del");
                updateorderstate(dids, "del");
                return "{result :\"1\",returnval :\"生产任务单删除成功\"}";
            }
            else
            {
                // Both outcomes report result 1; only the returnval text tells success from
                // failure.
                return "{result :\"1\",returnval :\"生产任务单删除失败\"}";
            }
        }
        #endregion

        #region 更改订单详细数据状态
        /// <summary>
        /// Sets task_flag on order details by comparing the summed task_number in taskdetail with
        /// the ordered product_weight. A comma list is always read as order detail ids, while a
        /// single id is read as a task detail id when oper is "edit" and as an order detail id
        /// otherwise.
        /// </summary>
        private void updateorderdetail(string olist,string oper) { 
            string sql = string.Empty;
            // A comma after the first character takes the list path, which ignores oper.
            if (olist.IndexOf(',') > 0)
            {
                string[] opid = olist.Split(',');
                for (int i = 0; i < opid.Length; i++)
                {
                    // The difference is assigned quantity minus ordered weight; with no task rows
                    // the sum is 0, so the result is minus the weight. For example, a weight of
                    // 100 with tasks of 60 and 30 gives -10.
                    sql = "select (isnull(sum(task_number),0) - (select isnull(product_weight,0) from orderdetail where orderdetail_id=" + opid[i].ToString() + ") )as pweight from taskdetail where  orderdetail_id =" + opid[i];
                    DataTable dt = new DBUnitity.DBConn().getDataSet(sql).Tables[0];
                    if (dt.Rows.Count > 0) {
                        double pw=Convert.ToDouble(dt.Rows[0][0].ToString());
                        // A negative difference sets task_flag 0, meaning quantity is still
                        // unassigned. Zero or more sets 1: in the example, adding 10 more gives 0
                        // and flag 1.
                        if (pw < 0) {
                            sql = "update orderdetail set task_flag=0 where orderdetail_id=" + opid[i];
                        }else
                        {
                            sql = "update orderdetail set task_flag=1 where orderdetail_id=" + opid[i];
                        }
                        new DBUnitity.DBConn().Update(sql);
                    }
                }

            }
            else {
                // For "add" and "del" the single id is an order detail id, so it is used directly.
                if (oper != "edit")
                {
                    sql = "select (isnull(sum(task_number),0) - (select isnull(product_weight,0) from orderdetail where orderdetail_id=" + olist + ") )as pweight from taskdetail where  orderdetail_id =" + olist;
                    DataTable dt = new DBUnitity.DBConn().getDataSet(sql).Tables[0];
                    if (dt.Rows.Count > 0)
                    {
                        double pw = Convert.ToDouble(dt.Rows[0][0].ToString());
                        if (pw < 0)
                        {
                            sql = "update orderdetail set task_flag=0 where orderdetail_id=" + olist;
                        }
                        else
                        {
                            sql = "update orderdetail set task_flag=1 where orderdetail_id=" + olist;
                        }
                        new DBUnitity.DBConn().Update(sql);
                    }
                }
                else
                {
                    // For "edit" the single id is a task detail id, so every lookup first maps it
                    // to its order detail through taskdetail.
                    sql = "select (isnull(sum(task_number),0) - (select isnull(product_weight,0) from orderdetail where orderdetail_id=(select orderdetail_id from taskdetail where taskdetail_id=" + olist + "))) as pweight from taskdetail where  orderdetail_id =(select orderdetail_id from taskdetail where taskdetail_id=" + olist + ")";
                    DataTable dt = new DBUnitity.DBConn().getDataSet(sql).Tables[0];
                    if (dt.Rows.Count > 0)
                    {
                        double pw = Convert.ToDouble(dt.Rows[0][0].ToString());
                        if (pw < 0)
                        {
                            sql = "update orderdetail set task_flag=0 where orderdetail_id=(select orderdetail_id from taskdetail where taskdetail_id=" + olist + ")";
                        }
                        else
                        {
                            sql = "update orderdetail set task_flag=1 where orderdetail_id=(select orderdetail_id from taskdetail where taskdetail_id=" + olist + ")";
                        }
                        new DBUnitity.DBConn().Update(sql);
                    }
                }
            }
        }
        #endregion 

        #region 更改订单表头状态
        /// <summary>
        /// Sets an order header's order_task to 1 when none of its order details still has
        /// task_flag 0, and to 0 otherwise. It relies on updateorderdetail having already refreshed
        /// those flags, so it must run after that call.
        /// </summary>
        private void updateorderstate(string olist,string oper) { 
            string sql = string.Empty;
            bool visflag = false;
            int dlist;
            if (olist.IndexOf(',') > 0)
            {
                string[] opid = olist.Split(',');
                for (int i = 0; i < opid.Length; i++)
                {
                    //判断是否有未生产任务,如果没有--更改表头状态为已生产
                    sql = "select orderdetail_id from orderdetail where task_flag =0 and orderlist_id =(select orderlist_id from orderdetail where orderdetail_id=" + opid[i].ToString()+")";
                    // This is the number of sibling details in the same order that still have
                    // task_flag 0.
                    dlist = new DBUnitity.DBConn().getDataSet(sql).Tables[0].Rows.Count;
                    // Zero unfinished siblings marks the whole order as tasked; any other count
                    // clears the mark.
                    if (dlist == 0)
                    {
                        sql = @"update orderlist set order_task=1 where order_id=(select b.orderlist_id from orderdetail b where b.orderdetail_id=" + opid[i].ToString() + ")";
                        
                    }else
                    {
                        sql = @"update orderlist set order_task=0 where order_id=(select b.orderlist_id from orderdetail b where b.orderdetail_id=" + opid[i].ToString() + ")";
                    }
                   int a= new DBUnitity.DBConn().Update(sql);
                    
                }

            }
            else
            {
                // As in updateorderdetail, a single "edit" id is a task detail id and is mapped to
                // its order detail before the header lookup.
                if (oper == "edit")
                {
                    // Finds unfinished details of the order that owns this task detail's order
                    // detail.
                    sql = "select orderdetail_id from orderdetail where task_flag =0 and orderlist_id =(select orderlist_id from orderdetail where orderdetail_id=(select orderdetail_id from taskdetail where taskdetail_id=" + olist + "))";
                    dlist = new DBUnitity.DBConn().getDataSet(sql).Tables[0].Rows.Count;
                    if (dlist == 0)
                    {
                        sql = @"update orderlist set order_task=1 where order_id=(select b.orderlist_id from orderdetail b where b.orderdetail_id=(select orderdetail_id from taskdetail where taskdetail_id=" + olist + "))";
                        
                    }
                    else
                    {
                        sql = @"update orderlist set order_task=0 where order_id=(select b.orderlist_id from orderdetail b where b.orderdetail_id=(select orderdetail_id from taskdetail where taskdetail_id=" + olist + "))";
                    }
                }
                else
                {
                    //判断是否有未生产任务,如果没有--更改表头状态为已生产
                    sql = "select orderdetail_id from orderdetail where task_flag =0 and orderlist_id =(select orderlist_id from orderdetail where orderdetail_id=" + olist + ")";
                    dlist = new DBUnitity.DBConn().getDataSet(sql).Tables[0].Rows.Count;
                    if (dlist == 0)
                    {
                        sql = @"update orderlist set order_task=1 where order_id=(select b.orderlist_id from orderdetail b where b.orderdetail_id=" + olist + ")";
                        
                    }
                    else
                    {
                        sql = @"update orderlist set order_task=0 where order_id=(select b.orderlist_id from orderdetail b where b.orderdetail_id=" + olist + ")";
                    }
                }
                // The one update built by either single-id branch runs here.
                int a = new DBUnitity.DBConn().Update(sql);
                
            }
        
        }
        #endregion



    }
}
