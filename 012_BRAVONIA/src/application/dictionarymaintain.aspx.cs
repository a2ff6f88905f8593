/*
 * Serves a single HTTP endpoint for the lookup tables Manager, Product, Province, City, Level,
 * workshop, pworkshop, DeliverType and ContractType. Page_Load chooses the work from the type, id
 * and action request parameters. An empty id returns a tree document of a whole list. A non-empty
 * id with an empty action returns one record as a positional object literal built by GetDic. A
 * non-empty id with add, update or del runs a write method that returns a result/returnval
 * literal. Every path stores its output in the result field, which Page_Load writes out at the
 * end; values reach the SQL text only through SqlText for quoted strings or SqlNumber for numbers.
 */
using System;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Security;
using System.Web;
using System.Web.UI.WebControls;
using DBUnitity;
using System.Web.UI.HtmlControls;
using System.Xml;

namespace BRAVONIA.application
{
    /// <summary>
    /// ASP.NET creates a new page instance for each request, so the result field only ever holds
    /// output for the current request.
    /// </summary>
    public class dictionarymaintain : System.Web.UI.Page
    {
        /// <summary>
        /// Response body for this request. The tree builders also reset and assign this field
        /// themselves before returning the same string, and Page_Load writes whatever the field
        /// holds last, so a request that matches no branch gets an empty body.
        /// </summary>
        string result = string.Empty;
        protected void Page_Load(object sender, EventArgs e)
        {
            // All three parameters must be sent, even when empty. Request.Params returns null for
            // a missing key, and calling ToString on that throws before any branch runs.
            string Type = Request.Params["type"].ToString();
            string id = Request.Params["id"].ToString();
            string action = Request.Params["action"].ToString();

            // An empty id selects the whole-list view. Types without a tree case here, such as
            // provice, city and the empty custom case, leave result empty. Every branch below
            // requires a non-empty id, so none of them runs either.
            if (id == "")
            {
                switch (Type)
                {
                    case "manager":
                        result = managerTree();
                        break;
                    case "product"://产品类别
                        result = productTree();
                        break;
                    case "custom":
                        break;
                    // The area tree lists provinces. The cities of one province come from the area
                    // branch further down, which runs when an id is given.
                    case "area":
                        result = areaTree();
                        break;
                    case "contractType":
                        result = contractTree();
                        break;
                    case "level":
                        result = levelTree();
                        break;
                    case "workshopType":
                        result = workshoptypeTree();//车间主任
                        break;
                    case "pworkshopType":
                        result = pworkshoptypeTree();//车间名称
                        break;
                    case "deliverType":
                        result = deliverTypeTree();//发货方式
                        break;
                }
            }
            // Read branches require an empty action, so one request either reads a record or
            // writes one. The ifs are independent, but each tests a different type, so at most one
            // of them fires.
            if (Type == "manager" && id != "" && action == "")
            {
                result = getManager(id);
            }
            if (Type == "product" && id != "" && action == "")
            {
                result = getProduct(id);
            }
            if (Type == "area" && id != "" && action == "")
            {
                result = getArea(id);
            }
            if (Type == "level" && id != "" && action == "")
            {
                result = getLevel(id);
            }
            // contractType is read whenever id is non-empty, whatever the action holds, and there
            // is no contractType write branch in this page.
            if (Type == "contractType" && id != "")
            {
                result = getContractType(id);
            }
            if (Type == "workshopType" && id != "" && action == "")//车间主任
            {
                result = getworkshop(id);
            }
            if (Type == "deliverType" && id != "" && action == "")//发货方式
            {
                result = getDeliver(id);
            }
            if (Type == "pworkshopType" && id != "" && action == "")//车间名称
            {
                result = getpworkshop(id);
            }

            // Write branches. An add still needs a non-empty id to reach its switch, even though
            // most insert methods ignore that id. An action other than add, update or del leaves
            // result empty.
            if (Type == "product" && id != "" && action != "")
            {
                switch (action)
                {
                    case "add":
                        result = insertProduct();
                        break;
                    case "update":
                        result = updateProduct(id);
                        break;
                    case "del":
                        result = deleteProduct(id);
                        break;
                }
            }

            if (Type == "manager" && id != "" && action != "")
            {
                switch (action)
                {
                    case "add":
                        result = insertManager();
                        break;
                    case "update":
                        result = updateManager(id);
                        break;
                    case "del":
                        result = deleteManager(id);
                        break;
                }
            }

            // provice and city have write branches only. Provinces are listed by the area tree,
            // and a province's cities are read through the area type with an id.
            if (Type == "provice" && id != "" && action != "")//省份
            {
                switch (action)
                {
                    case "add":
                        result = insertProvice();
                        break;
                    case "update":
                        result = updateProvice(id);
                        break;
                    case "del":
                        result = deleteProvice(id);
                        break;
                }
            }

            if (Type == "city" && action != "" && id != "")//城市
            {
                switch (action)
                {
                    case "add":
                        // For cities the id is the parent province id that the new city is
                        // attached to, not the id of a city.
                        result = insertCity(id);
                        break;
                    case "update":
                        result = updateCity(id);
                        break;
                    case "del":
                        result = deleteCity(id);
                        break;
                }
            }

            if (Type == "level" && action != "" && id != "")//客户等级
            {
                switch (action)
                {
                    case "add":
                        result = insertLevel();
                        break;
                    case "update":
                        result = updateLevel(id);
                        break;
                    case "del":
                        result = deleteLevel(id);
                        break;
                }
            }

            if (Type == "workshopType" && action != "" && id != "")//车间主任
            {
                switch (action)
                {
                    case "add":
                        result = insertworkshoptype();
                        break;
                    case "update":
                        result = updateworkshoptype(id);
                        break;
                    case "del":
                        result = deleteworkshoptype(id);
                        break;
                }
            }

            if (Type == "pworkshopType" && action != "" && id != "")//车间名称
            {
                switch (action)
                {
                    case "add":
                        result = insertpworkshoptype();
                        break;
                    case "update":
                        result = updatepworkshoptype(id);
                        break;
                    case "del":
                        result = deletepworkshoptype(id);
                        break;
                }
            }

            if (Type == "deliverType" && action != "" && id != "")//发货方式
            {
                switch (action)
                {
                    case "add":
                        result = insertDeliverType();
                        break;
                    case "update":
                        result = updateDeliverType(id);
                        break;
                    case "del":
                        result = deleteDeliverType(id);
                        break;
                }
            }
            // The content type is text/xml for every reply, including the object literals returned
            // by reads and writes. This assignment runs after getAreaInfo, so it replaces the
            // text/XML value set there.
            Response.ContentType = "text/xml";
            Response.Write(result);
        }

        /// <summary>
        /// SQL文本值转义
        /// </summary>
        private static string SqlText(string value)
        {
            // Doubling each single quote keeps the value inside the surrounding '...' literal, so
            // O'Neil becomes O''Neil, and null becomes an empty string. Callers must add the
            // enclosing quotes themselves.
            return (value ?? string.Empty).Replace("'", "''");
        }

        /// <summary>
        /// SQL数值校验，非数字返回NULL
        /// </summary>
        private static string SqlNumber(string value)
        {
            decimal number;
            // NumberStyles.Float accepts surrounding spaces, a leading sign, a decimal point and
            // an exponent, but no thousands separator. So " 12 " gives 12, "1e3" gives 1000, and
            // "1,000" or "" gives NULL. Invariant culture means a comma is never read as a decimal
            // mark.
            if (decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out number))
            {
                // decimal keeps the scale it parsed, so "2.50" is written back as 2.50, not 2.5.
                return number.ToString(CultureInfo.InvariantCulture);
            }
            // The bare keyword NULL is spliced in unquoted. In a WHERE clause such as f_id = NULL
            // it matches no rows under ANSI null comparison, while in an INSERT or SET it stores a
            // database null.
            return "NULL";
        }

        /// <summary>
        /// 发货方式树
        /// </summary>
        /// <returns></returns>
        private string deliverTypeTree()
        {
            result = string.Empty;
            string sqlstr = string.Empty;
            // The UNION ALL adds one synthetic row with id '0' that carries the root label, so the
            // result always has at least one row. Only rows whose f_delete equals '0' are listed,
            // which hides rows that deleteDeliverType has set to -1.
            sqlstr = "SELECT f_id, f_name FROM dbo.DeliverType where f_delete='0' union all select '0' as f_id ,'发货方式' as f_name ";
            DataSet ds = new DBConn().getDataSet(sqlstr);
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlElem = xmlDoc.CreateElement("root");
            // This check always passes because of the synthetic row. With an empty table the
            // output is just the root element with no items.
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow da in ds.Tables[0].Rows)
                {
                    // The root is found by its id, not by position, because UNION ALL without
                    // ORDER BY does not fix where the synthetic row lands. Any row whose id text
                    // is "0" writes the root attributes instead of becoming an item.
                    if (da["f_id"].ToString() == "0")
                    {
                        xmlElem.SetAttribute("id", da["f_id"].ToString());
                        xmlElem.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.SetAttribute("icon", "..\\component\\tree\\images\\JTree/base.gif");
                    }
                    else
                    {
                        // Real rows become item children in query order, e.g. <root id="0"
                        // classname="..." icon="..."><item id="3" classname="..." /></root>.
                        XmlElement xml = xmlDoc.CreateElement("item");
                        xml.SetAttribute("id", da["f_id"].ToString());
                        xml.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.AppendChild(xml);
                    }
                }
            }
            // This XmlDocument has no declaration node, so InnerXml would not include one, and the
            // declaration is prepended as text. Attribute values are escaped when serialized, so
            // names containing & or < still give well-formed XML.
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlElem);
            result += xmlDoc.InnerXml;
            return result;
        }

        /// <summary>
        /// 车间树
        /// </summary>
        /// <returns></returns>
        private string workshoptypeTree()
        {
            result = string.Empty;
            string sqlstr = string.Empty;
            // Builds the same root-plus-items shape over the workshop table. Filtering on
            // f_delete='0' hides the rows that deleteworkshoptype flags with -1.
            sqlstr = "SELECT f_id, f_name FROM dbo.workshop where f_delete='0' union all select '0' as f_id ,'车间主任' as f_name ";
            DataSet ds = new DBConn().getDataSet(sqlstr);
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlElem = xmlDoc.CreateElement("root");
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow da in ds.Tables[0].Rows)
                {
                    if (da["f_id"].ToString() == "0")
                    {
                        xmlElem.SetAttribute("id", da["f_id"].ToString());
                        xmlElem.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.SetAttribute("icon", "..\\component\\tree\\images\\JTree/base.gif");
                    }
                    else
                    {
                        XmlElement xml = xmlDoc.CreateElement("item");
                        xml.SetAttribute("id", da["f_id"].ToString());
                        xml.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.AppendChild(xml);
                    }
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlElem);
            result += xmlDoc.InnerXml;
            return result;
        }

        /// <summary>
        /// 生产车间树
        /// </summary>
        /// <returns></returns>
        private string pworkshoptypeTree()
        {
            result = string.Empty;
            string sqlstr = string.Empty;
            // Builds the same shape over pworkshop. Rows flagged -1 by deletepworkshoptype drop
            // out because only f_delete='0' is listed.
            sqlstr = "SELECT f_id, f_name FROM dbo.pworkshop where f_delete='0' union all select '0' as f_id ,'车间名称' as f_name ";
            DataSet ds = new DBConn().getDataSet(sqlstr);
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlElem = xmlDoc.CreateElement("root");
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow da in ds.Tables[0].Rows)
                {
                    if (da["f_id"].ToString() == "0")
                    {
                        xmlElem.SetAttribute("id", da["f_id"].ToString());
                        xmlElem.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.SetAttribute("icon", "..\\component\\tree\\images\\JTree/base.gif");
                    }
                    else
                    {
                        XmlElement xml = xmlDoc.CreateElement("item");
                        xml.SetAttribute("id", da["f_id"].ToString());
                        xml.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.AppendChild(xml);
                    }
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlElem);
            result += xmlDoc.InnerXml;
            return result;
        }

        private string managerTree()
        {
            result = string.Empty;
            string sqlstr = string.Empty;
            // Unlike the workshop and delivery trees, this filter is manager_delete != '-1'. Any
            // flag value other than -1 stays visible, not just 0, and deleteManager's '-1' is what
            // removes a row.
            sqlstr = "SELECT manager_id, manager_name FROM dbo.Manager where manager_delete!='-1' union all select '0' as manager_id ,'区域经理' as manager_name ";
            DataSet ds = new DBConn().getDataSet(sqlstr);
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlElem = xmlDoc.CreateElement("root");

            //获得数据集
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow da in ds.Tables[0].Rows)
                {
                    if (da["manager_id"].ToString() == "0")
                    {
                        xmlElem.SetAttribute("id", da["manager_id"].ToString());
                        xmlElem.SetAttribute("classname", da["manager_name"].ToString());
                        xmlElem.SetAttribute("icon", "..\\component\\tree\\images\\JTree/base.gif");
                    }
                    else
                    {
                        XmlElement xml = xmlDoc.CreateElement("item");
                        xml.SetAttribute("id", da["manager_id"].ToString());
                        xml.SetAttribute("classname", da["manager_name"].ToString());
                        xmlElem.AppendChild(xml);
                    }
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlElem);
            result += xmlDoc.InnerXml;
            return result;
        }

        /// <summary>
        /// 产品类型树
        /// </summary>
        /// <returns></returns>
        private string productTree()
        {
            result = string.Empty;
            string sqlstr = string.Empty;
            // Hides the categories that deleteProduct flags with -1. New categories are checked
            // against all names, including hidden ones.
            sqlstr = "SELECT [product_id], [product_name] FROM [Product] where product_delete!='-1' union all select '0' as product_id ,'产品类别' as product_name ";
            DataSet ds = new DBConn().getDataSet(sqlstr);
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlElem = xmlDoc.CreateElement("root");
            //获得数据集
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow da in ds.Tables[0].Rows)
                {
                    if (da["product_id"].ToString() == "0")
                    {
                        xmlElem.SetAttribute("id", da["product_id"].ToString());
                        xmlElem.SetAttribute("classname", da["product_name"].ToString());
                        xmlElem.SetAttribute("icon", "..\\component\\tree\\images\\JTree/base.gif");
                    }
                    else
                    {
                        XmlElement xml = xmlDoc.CreateElement("item");
                        xml.SetAttribute("id", da["product_id"].ToString());
                        xml.SetAttribute("classname", da["product_name"].ToString());
                        xmlElem.AppendChild(xml);
                    }
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlElem);
            result += xmlDoc.InnerXml;
            return result;
        }

        /// <summary>
        /// 合同类别树
        /// </summary>
        /// <returns></returns>
        private string contractTree()
        {
            result = string.Empty;
            string sqlstr = string.Empty;
            // This filter tests the id column itself rather than a delete flag. The page has no
            // delete action for this table.
            sqlstr = "SELECT [contracttype_id], [contracttype_name] FROM [contracttype] where [contracttype_id]!='-1' union all select '0' as [contracttype_id] ,'合同类别' as [contracttype_name] ";
            DataSet ds = new DBConn().getDataSet(sqlstr);
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlElem = xmlDoc.CreateElement("root");
            //获得数据集
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow da in ds.Tables[0].Rows)
                {
                    if (da["contracttype_id"].ToString() == "0")
                    {
                        xmlElem.SetAttribute("id", da["contracttype_id"].ToString());
                        xmlElem.SetAttribute("classname", da["contracttype_name"].ToString());
                        xmlElem.SetAttribute("icon", "..\\component\\tree\\images\\JTree/base.gif");
                    }
                    else
                    {
                        XmlElement xml = xmlDoc.CreateElement("item");
                        xml.SetAttribute("id", da["contracttype_id"].ToString());
                        xml.SetAttribute("classname", da["contracttype_name"].ToString());
                        xmlElem.AppendChild(xml);
                    }
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlElem);
            result += xmlDoc.InnerXml;
            return result;
        }

        /// <summary>
        /// 客户等级树
        /// </summary>
        /// <returns></returns>
        private string levelTree()
        {
            result = string.Empty;
            string sqlstr = string.Empty;
            // Hides the levels that deleteLevel flags with -1. Item ids are the values a later
            // level request sends back as id to getLevel.
            sqlstr = " SELECT [f_id],  [f_name] FROM [Level] where [f_delete]!='-1' union all select '0' as [f_id] ,'客户等级' as [f_name] ";
            DataSet ds = new DBConn().getDataSet(sqlstr);
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlElem = xmlDoc.CreateElement("root");
            //获得数据集
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow da in ds.Tables[0].Rows)
                {
                    if (da["f_id"].ToString() == "0")
                    {
                        xmlElem.SetAttribute("id", da["f_id"].ToString());
                        xmlElem.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.SetAttribute("icon", "..\\component\\tree\\images\\JTree/base.gif");
                    }
                    else
                    {
                        XmlElement xml = xmlDoc.CreateElement("item");
                        xml.SetAttribute("id", da["f_id"].ToString());
                        xml.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.AppendChild(xml);
                    }
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlElem);
            result += xmlDoc.InnerXml;
            return result;
        }

        /// <summary>
        /// 区域字典树
        /// </summary>
        private string areaTree()
        {
            result = string.Empty;
            string sqlstr = string.Empty;
            // Lists provinces, hiding those that deleteProvice flags with -1. Each item id is a
            // province id that the client can send back with type area, which calls getArea to
            // list that province's cities.
            sqlstr = "SELECT f_id, f_name FROM Province where f_delete!='-1'union all select '0' as f_id ,'区域字典' as f_name ";
            DataSet ds = new DBConn().getDataSet(sqlstr);
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlElem = xmlDoc.CreateElement("root");

            //获得数据集
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow da in ds.Tables[0].Rows)
                {
                    if (da["f_id"].ToString() == "0")
                    {
                        xmlElem.SetAttribute("id", da["f_id"].ToString());
                        xmlElem.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.SetAttribute("icon", "..\\component\\tree\\images\\JTree/base.gif");
                    }
                    else
                    {
                        XmlElement xml = xmlDoc.CreateElement("item");
                        xml.SetAttribute("id", da["f_id"].ToString());
                        xml.SetAttribute("classname", da["f_name"].ToString());
                        xmlElem.AppendChild(xml);
                    }
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xmlDoc.AppendChild(xmlElem);
            result += xmlDoc.InnerXml;
            return result;
        }

        /// <summary>
        /// 根据省份返回城市
        /// </summary>
        /// <param name="id"></param>
        private string getArea(string id)
        {
            // Returns only cities not flagged -1 that belong to the given province. The province's
            // own flag is not checked. A non-numeric id becomes NULL, the join finds nothing, and
            // getAreaInfo then returns its no-data row.
            string sqlstr = "SELECT City.f_id,City.f_name FROM City INNER JOIN  Province ON City.f_provinceid = Province.f_id WHERE City.f_delete!=-1 and  Province.f_id= " + SqlNumber(id);
            return getAreaInfo(sqlstr);
        }

        /// <summary>
        /// 客户等级
        /// </summary>
        /// <param name="id"></param>
        private static string getLevel(string id)
        {
            // Keys follow the SELECT order: c0 is the name, c1 the money and c2 the weight.
            string sqlstr = "SELECT [f_name], [f_money],[f_weight] FROM [Level] WHERE [f_id]=" + SqlNumber(id);
            return GetDic(sqlstr);
        }

        /// <summary>
        /// 车间主任
        /// </summary>
        /// <param name="id"></param>
        private static string getworkshop(string id)
        {
            // The reply has a single key, c0, holding the name. The query has no flag filter, so
            // an id flagged -1 is still read.
            string sqlstr = "SELECT [f_name] FROM [workshop] WHERE [f_id]=" + SqlNumber(id);
            return GetDic(sqlstr);
        }

        /// <summary>
        /// 发货方式
        /// </summary>
        /// <param name="id"></param>
        private static string getDeliver(string id)
        {
            // The reply has a single key, c0, holding the delivery method name. Soft-deleted ids
            // are still readable here.
            string sqlstr = "SELECT [f_name] FROM [DeliverType] WHERE [f_id]=" + SqlNumber(id);
            return GetDic(sqlstr);
        }

        /// <summary>
        /// 车间名称
        /// </summary>
        /// <param name="id"></param>
        private static string getpworkshop(string id)
        {
            // The reply has a single key, c0, holding the pworkshop name. The read is by id only,
            // with no delete-flag condition.
            string sqlstr = "SELECT [f_name] FROM [pworkshop] WHERE [f_id]=" + SqlNumber(id);
            return GetDic(sqlstr);
        }

        /// <summary>
        /// 获得业务经理
        /// </summary>
        /// <param name="id"></param>
        private static string getManager(string id)
        {
            // Style 23 formats manager_date as yyyy-mm-dd. The converted column has no name, which
            // does not matter because GetDic keys by position: c0 name, c1 no, c2 date, c3
            // address, c4 pid, c5 tell, c6 area, c7 note.
            string sqlstr = "SELECT manager_name, manager_no,convert(varchar(100),manager_date,23), manager_address, manager_pid,manager_tell, manager_area,manager_note FROM Manager where manager_id=" + SqlNumber(id);
            return GetDic(sqlstr);
        }

        /// <summary>
        /// 添加业务经理
        /// </summary>
        private string insertManager()
        {
            // Every field parameter must be present, or ToString throws. Request names map to
            // columns as manager to manager_name, enumber to manager_no, time to manager_date,
            // mobilphone to manager_tell, and the rest by the same word.
            string manager = Request.Params["manager"].ToString();
            string enumber = Request.Params["enumber"].ToString();
            string time = Request.Params["time"].ToString();
            string address = Request.Params["address"].ToString();
            string pid = Request.Params["pid"].ToString();
            string mobilphone = Request.Params["mobilphone"].ToString();
            string area = Request.Params["area"].ToString();
            string note = Request.Params["note"].ToString();

            // The name check has no delete filter, so a manager soft-deleted by deleteManager
            // still makes the name count as taken.
            string sqlstr = "select  * from manager where manager_name='" + SqlText(manager) + "'";
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                // Replies are object literals with unquoted keys, not strict JSON. A result of 0
                // means a duplicate name, 1 success and -1 a zero insert count.
                return "{result :\"0\",returnval :\"该业务经理已经存在\"}";
            }
            else
            {
                // The date arrives as free text and is stored through a quoted string literal, so
                // its format is left to the database to convert or reject.
                sqlstr = "INSERT INTO [Manager] ([manager_name], [manager_no],[manager_date], [manager_address], [manager_pid], [manager_tell],[manager_area], [manager_note]) VALUES ('" + SqlText(manager) + "','" + SqlText(enumber) + "','" + SqlText(time) + "','" + SqlText(address) + "','" + SqlText(pid) + "','" + SqlText(mobilphone) + "','" + SqlText(area) + "','" + SqlText(note) + "')";
                IntResult = new DBConn().Insert(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"添加业务经理成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"添加业务经理失败\"}";
                }
            }
        }

        /// <summary>
        /// 修改业务经理
        /// </summary>
        /// <param name="id"></param>
        private string updateManager(string id)
        {
            string manager = Request.Params["manager"].ToString();
            string enumber = Request.Params["enumber"].ToString();
            string time = Request.Params["time"].ToString();
            string address = Request.Params["address"].ToString();
            string pid = Request.Params["pid"].ToString();
            string mobilphone = Request.Params["mobilphone"].ToString();
            string area = Request.Params["area"].ToString();
            string note = Request.Params["note"].ToString();

            // Excluding the record's own id lets an update keep its current name. The update is
            // still rejected when another manager, deleted or not, already has the name.
            string sqlstr = "select  manager_id from manager where manager_name='" + SqlText(manager) + "' and manager_id!=" + SqlNumber(id);
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该业务经理已经存在\"}";
            }
            else
            {
                // With a non-numeric id, both this WHERE and the check above compare against NULL.
                // Nothing matches, nothing is updated, and the reply is -1.
                sqlstr = "UPDATE Manager SET manager_name ='" + SqlText(manager) + "',manager_no = '" + SqlText(enumber) + "', manager_date = '" + SqlText(time) + "',manager_address= '" + SqlText(address) + "', manager_pid = '" + SqlText(pid) + "',manager_tell = '" + SqlText(mobilphone) + "', manager_area = '" + SqlText(area) + "',manager_note = '" + SqlText(note) + "'  WHERE manager_id = " + SqlNumber(id);
                IntResult = new DBConn().Update(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"修改业务经理成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"修改业务经理失败\"}";
                }
            }
        }

        /// <summary>
        /// 删除业务经理
        /// </summary>
        /// <param name="id"></param>
        private string deleteManager(string id)
        {
            // This is a soft delete: the row stays, and the flag value -1 is what managerTree
            // filters out. The id is passed as quoted text through SqlText rather than SqlNumber,
            // so the comparison is against a string literal.
            string sqlstr = "UPDATE Manager SET manager_delete ='-1' WHERE manager_id='" + SqlText(id) + "'";
            int IntResult = new DBConn().Delete(sqlstr);
            // Success depends only on the count reported by the Delete call being above zero. An
            // id that matches no manager gives -1.
            if (IntResult > 0)
            {
                return "{result :\"1\",returnval :\"删除业务经理成功\"}";
            }
            else
            {
                return "{result :\"-1\",returnval :\"删除业务经理失败\"}";
            }
        }

        /// <summary>
        /// 合同类别
        /// </summary>
        private void getContractType()
        {
            string sqlstr = "SELECT [contracttype_name], [contracttype_adduser],[contracttype_describe] FROM [ContractType]";
            GetDic(sqlstr);
        }

        /// <summary>
        /// 合同类别
        /// </summary>
        /// <param name="id"></param>
        private static string getContractType(string id)
        {
            // Keys come back as c0 name, c1 adduser and c2 describe. There is no flag filter, and
            // contractTree only excludes id -1.
            string sqlstr = "SELECT [contracttype_name], [contracttype_adduser], [contracttype_describe] FROM [ContractType] WHERE [contracttype_id]=" + SqlNumber(id);
            return GetDic(sqlstr);
        }
        /// <summary>
        /// 产品类别
        /// </summary>
        /// <param name="id"></param>
        private static string getProduct(string id)
        {
            // The reply has a single key, c0, holding the category name. product_delete is not
            // checked, so a flagged category can still be read by id.
            string sqlstr = " SELECT [product_name] FROM [Product] where product_id =" + SqlNumber(id);
            return GetDic(sqlstr);
        }

        /// <summary>
        /// 添加产品类别
        /// </summary>
        private string insertProduct()
        {
            string productName = Request.Params["productName"].ToString();
            // The name check spans every category, including those deleteProduct has flagged, so a
            // flagged name cannot be added again.
            string sqlstr = "select  product_id from product where product_name='" + SqlText(productName) + "'";
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该产品名称已经存在\"}";
            }
            else
            {
                sqlstr = "INSERT INTO [Product] ([product_name]) VALUES ('" + SqlText(productName) + "')";
                IntResult = new DBConn().Insert(sqlstr);
                return "{result :\"1\",returnval :\"添加成功\"}";
            }
        }

        /// <summary>
        /// 删除产品类别
        /// </summary>
        /// <param name="id"></param>
        private string deleteProduct(string id)
        {
            // Soft delete. Setting product_delete to -1 is what productTree's filter excludes.
            string sqlstr = "UPDATE [Product] SET [product_delete] ='-1' WHERE [product_id]= " + SqlNumber(id);
            int intResult = new DBConn().Delete(sqlstr);
            if (intResult > 0)
            {
                return "{result :\"1\",returnval :\"删除成功\"}";
            }
            else
            {
                return "{result :\"-1\",returnval :\"删除失败\"}";
            }
        }

        /// <summary>
        /// 修改产品类别
        /// </summary>
        /// <param name="id"></param>
        private string updateProduct(string id)
        {
            string productName = Request.Params["productName"].ToString();
            // The own-id exclusion lets an unchanged name pass. A name held by any other category,
            // flagged or not, returns 0.
            string sqlstr = "select  product_id from product where product_name='" + SqlText(productName) + "' and product_id!=" + SqlNumber(id);
            int intResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (intResult > 0)
            {
                return "{result :\"0\",returnval :\"该产品名称已经存在\"}";
            }
            else
            {
                sqlstr = "UPDATE [Product] SET [product_name] ='" + SqlText(productName) + "'  WHERE [product_id] =" + SqlNumber(id);
                intResult = new DBConn().Update(sqlstr);
                if (intResult > 0)
                {
                    return "{result :\"1\",returnval :\"修改成功\"}";
                }
                else
                {
                    return "{result :\"0\",returnval :\"修改失败\"}";
                }
            }
        }

        /// <summary>
        /// 添加城市
        /// </summary>
        /// <param name="id"></param>
        private string insertCity(string id)
        {
            // The duplicate check runs over the whole City table, across every province and
            // including flagged rows. So two provinces cannot each have a city with the same name.
            string cityName = Request.Params["cityName"].ToString();
            string sqlstr = "select  * from City where f_name='" + SqlText(cityName) + "'";
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该城市名称已经存在\"}";
            }
            else
            {
                // The province id from the request goes through SqlNumber, so a non-numeric id
                // stores NULL as f_provinceid. getArea's join never returns a city stored that
                // way.
                sqlstr = " INSERT INTO [City] ([f_name], [f_provinceid]) VALUES ('" + SqlText(cityName) + "'," + SqlNumber(id) + ")";
                IntResult = new DBConn().Insert(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"添加成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"添加失败\"}";
                }
            }
        }

        /// <summary>
        /// 删除城市
        /// </summary>
        /// <param name="id"></param>
        private string deleteCity(string id)
        {
            // The value -1 is what the City.f_delete != -1 condition in getArea excludes. The row
            // and its province link stay in the table.
            string sqlstr = "UPDATE [City] SET [f_delete] = -1 WHERE [f_id] = " + SqlNumber(id);
            int IntResult = new DBConn().Update(sqlstr);
            if (IntResult > 0)
            {
                return "{result :\"1\",returnval :\"删除成功\"}";
            }
            else
            {
                return "{result :\"-1\",returnval :\"删除失败\"}";
            }
        }

        /// <summary>
        /// 修改城市
        /// </summary>
        /// <param name="id"></param>
        private string updateCity(string id)
        {
            string cityName = Request.Params["cityName"].ToString();
            // Only the name is changed. The city keeps its province, and the duplicate check
            // ignores the city's own id.
            string sqlstr = "select  f_id from City where f_name='" + SqlText(cityName) + "' and f_id!=" + SqlNumber(id);
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该城市名称已经存在\"}";
            }
            else
            {
                sqlstr = " UPDATE [City] SET [f_name] = '" + SqlText(cityName) + "'  WHERE [f_id] = " + SqlNumber(id);
                IntResult = new DBConn().Update(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"修改成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"修改失败\"}";
                }
            }
        }

        /// <summary>
        /// 添加省份
        /// </summary>
        private string insertProvice()
        {
            string provice = Request.Params["provice"].ToString();
            // Flagged provinces take part in the name check too, so a province name removed by
            // deleteProvice cannot be added again.
            string sqlstr = "select  f_id from Province where f_name='" + SqlText(provice) + "'";
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该省份名称已经存在\"}";
            }
            else
            {
                sqlstr = "INSERT INTO [Province] ([f_name]) VALUES ('" + SqlText(provice) + "')";
                IntResult = new DBConn().Insert(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"身份添加成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"省份添加失败\"}";
                }
            }
        }

        /// <summary>
        /// 删除省份
        /// </summary>
        /// <param name="id"></param>
        private string deleteProvice(string id)
        {
            // Only the province row is flagged. Its cities keep their own flags, and getArea still
            // returns them for this id, since that query checks only the city flag.
            string sqlstr = "UPDATE [Province] SET  [f_delete] =-1 WHERE [f_id] = " + SqlNumber(id);
            int IntResult = new DBConn().Update(sqlstr);
            if (IntResult > 0)
            {
                return "{result :\"1\",returnval :\"省份删除成功\"}";
            }
            else
            {
                return "{result :\"-1\",returnval :\"省份删除失败\"}";
            }
        }

        /// <summary>
        /// 省份修改
        /// </summary>
        /// <param name="id"></param>
        private string updateProvice(string id)
        {
            string provice = Request.Params["provice"].ToString();
            // The own-id exclusion lets an unchanged name pass. A name used by any other province
            // row returns 0.
            string sqlstr = "select  f_id from Province where f_name='" + SqlText(provice) + "' and f_id!=" + SqlNumber(id);
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该省份名称已经存在\"}";
            }
            else
            {
                sqlstr = "UPDATE [Province] SET [f_name] = '" + SqlText(provice) + "' WHERE [f_id] =" + SqlNumber(id);
                IntResult = new DBConn().Update(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"身份修改成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"省份修改失败\"}";
                }
            }
        }

        /// <summary>
        /// 添加客户等级
        /// </summary>
        private string insertLevel()
        {
            // The request fields level, money and num map to f_name, f_money and f_weight. Only
            // the name is read through SqlText.
            string levelName = Request.Params["level"].ToString();
            string money = Request.Params["money"].ToString();
            string quan = Request.Params["num"].ToString();

            string sqlstr = "select  f_id from Level where f_name='" + SqlText(levelName) + "'";
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该客户等级已经存在\"}";
            }
            else
            {
                // money and num are spliced unquoted through SqlNumber. For example, money
                // "1200.5" stores 1200.5, and a blank or non-numeric num stores NULL.
                sqlstr = " INSERT INTO [Level] ( [f_name], [f_money],[f_weight]) VALUES ( '" + SqlText(levelName) + "'," + SqlNumber(money) + "," + SqlNumber(quan) + ") ";
                IntResult = new DBConn().Insert(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"添加成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"添加失败\"}";
                }
            }
        }

        /// <summary>
        /// 客户等级修改
        /// </summary>
        /// <param name="id"></param>
        private string updateLevel(string id)
        {
            string levelName = Request.Params["level"].ToString();
            string money = Request.Params["money"].ToString();
            string quan = Request.Params["num"].ToString();
            // The duplicate check excludes the level's own id. A name held by another level,
            // flagged ones included, returns 0.
            string sqlstr = "select  f_id from [Level] where f_name='" + SqlText(levelName) + "' and f_id!=" + SqlNumber(id);
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该等级名称已经存在\"}";
            }
            else
            {
                // Example: level "Gold", money "500", num "x", id "4" gives SET f_name='Gold',
                // f_money = 500, f_weight = NULL WHERE f_id = 4.
                sqlstr = " UPDATE [Level] SET [f_name] ='" + SqlText(levelName) + "',[f_money] = " + SqlNumber(money) + ", [f_weight] = " + SqlNumber(quan) + " WHERE [f_id] = " + SqlNumber(id);
                IntResult = new DBConn().Update(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"修改成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"修改失败\"}";
                }
            }
        }

        /// <summary>
        /// 删除客户客户等级
        /// </summary>
        /// <param name="id"></param>
        private string deleteLevel(string id)
        {
            // Soft delete. levelTree filters f_delete != '-1', so the level leaves the tree, but
            // getLevel can still read it by id.
            string sqlstr = "UPDATE [Level] SET  [f_delete] =-1 WHERE [f_id] = " + SqlNumber(id);
            int IntResult = new DBConn().Update(sqlstr);
            if (IntResult > 0)
            {
                return "{result :\"1\",returnval :\"删除成功\"}";
            }
            else
            {
                return "{result :\"-1\",returnval :\"删除失败\"}";
            }
        }

        /// <summary>
        /// Type：area，根据SQL获取地区的方法 区域获取
        /// </summary>
        /// <param name="sql">SQL</param>
        /// <returns></returns>
        private string getAreaInfo(string sql)
        {
            // Despite its name, filterSql holds the XML reply, not SQL.
            string filterSql = string.Empty;
            // Page_Load sets the content type again after this method returns, so this value is
            // not the one sent.
            Response.ContentType = "text/XML";
            filterSql = @"<?xml version=""1.0"" encoding=""UTF-8""?> ";
            int i = 0;
            // Reads through SQLHelper with its text connection string rather than DBConn, and uses
            // only the first table of the result.
            DataTable dt = SQLHelper.Query(SQLHelper.txtConnectionString, sql).Tables[0];
            if (dt.Rows.Count != 0)
            {
                // page is fixed at 1, and total and records both equal the row count, so the whole
                // list is described as a single page. For example, three cities give
                // <page>1</page><total>3</total><records>3</records>.
                filterSql = @"" + filterSql + "<rows><page>1</page><total>" + dt.Rows.Count + "</total><records>" + dt.Rows.Count + "</records>";
                while (i < dt.Rows.Count)
                {
                    // The first column becomes the row id attribute. Both values are trimmed and
                    // escaped with SecurityElement.Escape so that quotes, ampersands and angle
                    // brackets keep the XML well-formed.
                    filterSql = filterSql + "<row id=\"" + SecurityElement.Escape(dt.Rows[i][0].ToString().Trim()) + "\">";
                    // The first cell is always empty. The name goes in the second cell, so a
                    // client reading by cell position finds it at index 1.
                    filterSql = filterSql + "<cell></cell>";
                    filterSql = filterSql + "<cell>" + SecurityElement.Escape(dt.Rows[i][1].ToString().Trim()) + "</cell>";
                    filterSql = filterSql + "</row>";
                    i++;
                }
                filterSql = filterSql + @"</rows>";
                return filterSql;
            }
            else
            {
                // With no rows, the reply has no page or count elements, only one row whose cells
                // are 0 and a fixed label. A grid therefore shows one line in this case as well.
                filterSql = @"<?xml version=""1.0"" encoding=""UTF-8""?>" + @"<rows>" + "<row><cell>0</cell><cell>无数据</cell></row></rows>";
                return filterSql;
            }
        }

        /// <summary>
        /// 删除车间
        /// </summary>
        /// <param name="id"></param>
        private string deleteworkshoptype(string id)
        {
            // The value -1 makes workshoptypeTree, which lists only f_delete='0', drop the row.
            // getworkshop can still read it by id.
            string sqlstr = "UPDATE [workshop] SET  [f_delete] =-1 WHERE [f_id] = " + SqlNumber(id);
            int IntResult = new DBConn().Update(sqlstr);
            if (IntResult > 0)
            {
                return "{result :\"1\",returnval :\"删除成功\"}";
            }
            else
            {
                return "{result :\"-1\",returnval :\"删除失败\"}";
            }
        }

        /// <summary>
        /// 修改车间
        /// </summary>
        /// <param name="id"></param>
        private string updateworkshoptype(string id)
        {
            // The name comes from the workshopname parameter. The check excludes this row's id but
            // includes flagged rows.
            string workshopname = Request.Params["workshopname"].ToString();
            string sqlstr = "select  f_id from [workshop] where f_name='" + SqlText(workshopname) + "' and f_id!=" + SqlNumber(id);
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该车间主任已经存在\"}";
            }
            else
            {
                sqlstr = " UPDATE [workshop] SET [f_name] ='" + SqlText(workshopname) + "' WHERE [f_id] = " + SqlNumber(id);
                IntResult = new DBConn().Update(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"修改成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"修改失败\"}";
                }
            }
        }

        /// <summary>
        /// 添加车间
        /// </summary>
        private string insertworkshoptype()
        {
            // The name is checked against every workshop row, flagged ones included, before the
            // insert. The insert sets only f_name.
            string workshopname = Request.Params["workshopname"].ToString();
            string sqlstr = "select  f_id from workshop where f_name='" + SqlText(workshopname) + "'";
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该车间主任已经存在\"}";
            }
            else
            {
                sqlstr = " INSERT INTO [workshop] ( [f_name]) VALUES ( '" + SqlText(workshopname) + "') ";
                IntResult = new DBConn().Insert(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"添加成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"添加失败\"}";
                }
            }
        }

        /// <summary>
        /// Soft-deletes a pworkshop row by setting f_delete to -1. pworkshoptypeTree lists only
        /// f_delete='0', so the row disappears from it. The reply is -1 when no row was updated,
        /// for example for a non-numeric id.
        /// </summary>
        private string deletepworkshoptype(string id)
        {
            string sqlstr = "UPDATE [pworkshop] SET  [f_delete] =-1 WHERE [f_id] = " + SqlNumber(id);
            int IntResult = new DBConn().Update(sqlstr);
            if (IntResult > 0)
            {
                return "{result :\"1\",returnval :\"删除成功\"}";
            }
            else
            {
                return "{result :\"-1\",returnval :\"删除失败\"}";
            }
        }

        /// <summary>
        /// Renames a pworkshop row from the pworkshopname parameter. The rename is rejected with 0
        /// when any other row in the table, flagged or not, already has that name.
        /// </summary>
        private string updatepworkshoptype(string id)
        {
            string workshopname = Request.Params["pworkshopname"].ToString();
            string sqlstr = "select  f_id from [pworkshop] where f_name='" + SqlText(workshopname) + "' and f_id!=" + SqlNumber(id);
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该生产车间已经存在\"}";
            }
            else
            {
                sqlstr = " UPDATE [pworkshop] SET [f_name] ='" + SqlText(workshopname) + "' WHERE [f_id] = " + SqlNumber(id);
                IntResult = new DBConn().Update(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"修改成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"修改失败\"}";
                }
            }
        }

        /// <summary>
        /// Inserts a pworkshop row named by the pworkshopname parameter, after a name check over
        /// the whole table. Replies use the same 0, 1 and -1 codes as the other write methods.
        /// </summary>
        private string insertpworkshoptype()
        {
            string workshopname = Request.Params["pworkshopname"].ToString();
            string sqlstr = "select  f_id from pworkshop where f_name='" + SqlText(workshopname) + "'";
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该生产车间已经存在\"}";
            }
            else
            {
                sqlstr = " INSERT INTO [pworkshop] ( [f_name]) VALUES ( '" + SqlText(workshopname) + "') ";
                IntResult = new DBConn().Insert(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"添加成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"添加失败\"}";
                }
            }
        }

        /// <summary>
        /// Soft-deletes a DeliverType row. deliverTypeTree lists only f_delete='0', so flagging the
        /// row -1 removes it from the tree while getDeliver can still read it.
        /// </summary>
        private string deleteDeliverType(string id)
        {
            string sqlstr = "UPDATE [DeliverType] SET  [f_delete] =-1 WHERE [f_id] = " + SqlNumber(id);
            int IntResult = new DBConn().Update(sqlstr);
            if (IntResult > 0)
            {
                return "{result :\"1\",returnval :\"删除成功\"}";
            }
            else
            {
                return "{result :\"-1\",returnval :\"删除失败\"}";
            }
        }

        /// <summary>
        /// Renames a DeliverType row from the deliverName parameter. The row's own id is excluded
        /// from the duplicate check, and a non-numeric id matches nothing, so the reply is -1.
        /// </summary>
        private string updateDeliverType(string id)
        {
            string workshopname = Request.Params["deliverName"].ToString();
            string sqlstr = "select  f_id from [DeliverType] where f_name='" + SqlText(workshopname) + "' and f_id!=" + SqlNumber(id);
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该发货方式已经存在\"}";
            }
            else
            {
                sqlstr = " UPDATE [DeliverType] SET [f_name] ='" + SqlText(workshopname) + "' WHERE [f_id] = " + SqlNumber(id);
                IntResult = new DBConn().Update(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"修改成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"修改失败\"}";
                }
            }
        }

        /// <summary>
        /// Adds a DeliverType row named by deliverName after checking that no row, including
        /// flagged ones, already has that name.
        /// </summary>
        private string insertDeliverType()
        {
            string workshopname = Request.Params["deliverName"].ToString();
            string sqlstr = "select  f_id from [DeliverType] where f_name='" + SqlText(workshopname) + "'";
            int IntResult = new DBConn().getDataSet(sqlstr).Tables[0].Rows.Count;
            if (IntResult > 0)
            {
                return "{result :\"0\",returnval :\"该发货方式已经存在\"}";
            }
            else
            {
                sqlstr = " INSERT INTO [DeliverType] ( [f_name]) VALUES ( '" + SqlText(workshopname) + "') ";
                IntResult = new DBConn().Insert(sqlstr);
                if (IntResult > 0)
                {
                    return "{result :\"1\",returnval :\"添加成功\"}";
                }
                else
                {
                    return "{result :\"-1\",returnval :\"添加失败\"}";
                }
            }
        }


        /// <summary>
        /// Builds a one-row object literal whose keys are positional (c0, c1, ...), so a caller
        /// reads fields by SELECT column order, not by name. Reordering or inserting a column in
        /// any caller's SELECT shifts every later key. Only the first row is read. With no rows,
        /// such as the tree root id 0, the object is empty.
        /// </summary>
        public static string GetDic(string sqlstr)
        {
            string result = "";
            DataTable dt = SQLHelper.Query(SQLHelper.txtConnectionString, sqlstr).Tables[0];
            result = "{ ";
            // The row check sits in the loop condition, so a query with no rows skips the loop
            // entirely.
            for (int i = 0; dt.Rows.Count > 0 && i < dt.Columns.Count; i++)
            {
                // JavaScriptStringEncode escapes quotes, backslashes and control characters, so a
                // value cannot end its single-quoted literal early, and a DBNull becomes ''.
                // Example: the Level row (Gold, 500, 2) gives { c0:'Gold',c1:'500',c2:'2'} once
                // the trailing comma is trimmed.
                result = result + "c" + i + @":'" + HttpUtility.JavaScriptStringEncode(dt.Rows[0][i].ToString()) + "',";
            }
            // Trimming removes the comma left after the last column. With no rows nothing was
            // added, and the result is "{ }".
            result = result.TrimEnd(',');
            result += "}";
            return result;
        }
    }
}
