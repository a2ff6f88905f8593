/*
 * Manages user accounts and per-user module permissions, dispatching on the action request
 * parameter. Reads return either rows/row/cell XML (p_power output or a user tree) or a small
 * object literal with result and returnval, and writes report back in that same literal form.
 * Users are never removed: deleteuser sets user_delete to -1, which hides them from the tree
 * (user_delete=0) and from getpvis (user_delete>=0). savepower stores the userpower value and then
 * reconciles the power rows with the submitted module list.
 */
using System;
using System.Data;
using System.Globalization;
using System.Web;
using DBUnitity;
using System.Xml;

namespace BRAVONIA.application
{
    public partial class moduledivision : System.Web.UI.Page
    {
        /// <summary>
        /// Response text written by Page_Load. Handlers also assign it directly, and an unmatched
        /// action leaves it empty.
        /// </summary>
        String result = String.Empty;

        protected void Page_Load(object sender, EventArgs e)
        {
            String act = Request.Params["action"].ToString();
            switch (act)
            {
                case "pvis":
                    result = getpvis(Request.Params["uid"].ToString());
                    break;
                case "power":
                    result = getpowerdetail(Request.Params["uid"].ToString());
                    break;
                case "tree":
                    result = getusertree();
                    break;
                case "save":
                    result = savepower(Request.Params["uid"].ToString(), Request.Params["list"].ToString(), Request.Params["pvis"].ToString());
                    break;
                case "user":
                    result = saveuser(Request.Params["uid"].ToString(),Request.Params["oper"].ToString());
                    break;
                case "del":
                    result = deleteuser(Request.Params["uid"].ToString());
                    break;
                default:
                    break;
            }
            Response.ContentType = "text/xml";
            Response.Write(result);
        }

        /// <summary>
        /// Ids are re-printed through decimal parsing so only a plain number is spliced into SQL.
        /// Input that does not parse becomes an empty string.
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
        /// Doubles single quotes for use inside a quoted SQL literal, e.g. O'Neil becomes O''Neil.
        /// </summary>
        private static String sqlstr(String value)
        {
            return value.Replace("'", "''");
        }

        private String getpowerdetail(String userid)
        {
            XmlDocument xd = new XmlDocument();
            XmlElement qxel = xd.CreateElement("rows");
            // Each p_power row becomes a row keyed by its module_id, with one cell per returned
            // column in order. No page, total or records elements are written, and no rows give an
            // empty rows element.
            String sql = "exec p_power " + sqlnum(userid);
            DataSet ds = new DBConn().getDataSet(sql);
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    XmlElement rowxel = xd.CreateElement("row");
                    rowxel.SetAttribute("id", dr["module_id"].ToString());

                    foreach (DataColumn dc in ds.Tables[0].Columns)
                    {
                        XmlElement cellxel = xd.CreateElement("cell");
                        cellxel.InnerText = dr[dc.ColumnName].ToString();
                        rowxel.AppendChild(cellxel);
                    }
                    qxel.AppendChild(rowxel);
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xd.AppendChild(qxel);
            result += xd.InnerXml;
            return result;
        }

        private String getpvis(String userid)
        {
            // user_delete>=0 excludes users marked -1 by deleteuser. The first column of the first
            // match becomes returnval, and a missing user reads as "0" with result still "1".
            String sql = "select userpower from userinfo  where user_id=" + sqlnum(userid) +" and user_delete>=0";
            DataSet ds = new DBConn().getDataSet(sql);
            if (ds.Tables[0].Rows.Count > 0)
            {
                result = "{result :\"1\",returnval :\"" + ds.Tables[0].Rows[0][0].ToString() + "\"}";
            }
            else
            {
                result = "{result :\"1\",returnval :\"0\"}";
            }
            return result;
        }

       //get user list tree
        private String getusertree()
        {
            // A constant row with user_id '0' is unioned in as the tree root, so the row count is
            // never zero. Only users with user_delete=0 follow it.
            DataSet ds = new DBConn().getDataSet("select '0' as user_id,'远航集团' as username union all(select user_id ,username from userinfo where user_delete =0)");
            XmlDocument xd = new XmlDocument();
            XmlElement qxel = xd.CreateElement("root");
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    // The root row's values become attributes on the root element rather than an
                    // item. Any stored user with user_id 0 would likewise set the root attributes.
                    if (dr["user_id"].ToString() == "0")
                    {
                        qxel.SetAttribute("id", dr["user_id"].ToString());
                        qxel.SetAttribute("classname", dr["username"].ToString());
                        // Server.MapPath yields a physical path on the server, not a URL.
                        qxel.SetAttribute("icon", Server.MapPath("../Component/tree/images/JTree/page.gif"));
                    }
                    else {
                        XmlElement rowxel = xd.CreateElement("item");
                        rowxel.SetAttribute("id", dr["user_id"].ToString());
                        rowxel.SetAttribute("classname", dr["username"].ToString());
                        qxel.AppendChild(rowxel);
                    }
                }
            }
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            xd.AppendChild(qxel);
            result += xd.InnerXml;
            return result;
        }

        /// <summary>
        ///  save user module permissions
        /// </summary>
        private String savepower(String userid, String plist,String pvis)
        {
            String sql = string.Empty;
            // lessstr collects stored module ids missing from the new list, which are later
            // deleted, and containstr collects those present. Both start with "0", so a search
            // never matches at index 0 and the IN list is never empty.
            String lessstr = "0";
            String containstr = "0";
            // Every loop starts at index 1, so the list is expected with a leading element: ",3,5"
            // yields the ids 3 and 5.
            String[] parrary = plist.Split(',');
            sql = "update userinfo set userpower=" + sqlnum(pvis) + " where user_id=" + sqlnum(userid);
            // userpower is updated first, and its affected-row count seeds resultval. For an
            // existing user, the save therefore reports success even when no module rows change.
            int resultval = new DBConn().Update(sql);
            sql = "select module_id from power where user_id=" + sqlnum(userid);
            DataSet ds = new DBConn().getDataSet(sql);
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    bool isexist = false;
                    // Ids are compared as strings, so "05" and "5" count as different modules.
                    for (int i = 1; i < parrary.Length; i++)
                    {
                        if (dr["module_id"].ToString() == parrary[i].ToString())
                        {
                            containstr += "," + parrary[i];
                            isexist = true ;
                        }                        
                    }
                    if (!isexist)
                    {
                        lessstr += "," + dr["module_id"].ToString();
                    }
                }
                // Example with stored ids {3,7} and list ",3,5": containstr is "0,3" and lessstr
                // is "0,7". For 3, appending ",-1" gives "0,3,-1", which contains ",3,", so
                // nothing is inserted. 5 is not found and is inserted, and module 7 is deleted
                // afterwards. The ",-1" is appended on each pass so the last kept id is always
                // followed by a comma for the search.
                for (int i = 1; i < parrary.Length; i++)
                {
                    bool iscontain = false;
                    containstr += ",-1";
                    if(containstr.IndexOf(","+parrary[i].ToString()+",")>0){
                        iscontain = true;
                    }
                    if (!iscontain)
                    {
                        sql = "insert into power (user_id,module_id) values(" + sqlnum(userid) + "," + sqlnum(parrary[i]) + ")";
                            resultval += new DBConn().Insert(sql);

                    }
                }

            }
            else
            {
                // With no stored rows, every listed id is inserted, one insert per entry, repeats
                // included.
                for (int i = 1; i < parrary.Length; i++)
                {
                    sql = "insert into power (user_id,module_id) values(" + sqlnum(userid) + "," + sqlnum(parrary[i]) + ")";
                    resultval += new DBConn().Insert(sql);                   
                }
            }
            // A comma appears only if some stored id was missing from the new list. The leading 0
            // stays in the IN list.
            if (lessstr.IndexOf(',')>0)
            {
                sql = "delete from  power  where user_id=" + sqlnum(userid) + " and module_id in(" + lessstr + ")";
                resultval += new DBConn().Delete(sql);
            }
            // resultval sums the affected rows of the update, the inserts and the delete.
            if (resultval > 0)
            {
                return "{result :\"1\",returnval :\"计划保存成功\"}";
            }
            else
            {
                return "{result :\"0\",returnval :\"计划保存失败\"}";
            }
        }

        /// <summary>
        /// save user information
        /// </summary>
        private String saveuser(String userid,String oper)
        {
            string sql = string.Empty;
            // The Request indexer searches query string, form, cookies and server variables in
            // turn; both values must be present.
            String uname = Request["uname"].ToString();
            String psw = Request["psw"].ToString();
            int ret = 0;
            // For add, any user with that name blocks the save; for edit, only other user ids do.
            // user_delete is not checked, so names of users marked -1 still count as taken.
            if (oper == "add")
            {
                sql = "select user_id from userinfo where username='" + sqlstr(uname) + "'";
            }
            else
            {
                sql = "select user_id from userinfo where username='" + sqlstr(uname) + "' and user_id!=" + sqlnum(userid);
            }
            DataSet dstmp = new DBConn().getDataSet(sql);
            if (dstmp.Tables[0].Rows.Count > 0)
            {
                return "{result :\"0\",returnval :\"该用户名在数据库已经存在\"}";
            }
            else
            {
                if (oper == "add")
                {
                    // New users start with userpower 0. The stored password is the quote-escaped
                    // output of Dictionary.HashPassword.
                    sql = "insert into userinfo (username,password,userpower) values('" + sqlstr(uname) + "','" + sqlstr(Dictionary.HashPassword(psw)) + "',0)";
                    ret = new DBConn().Insert(sql);
                }
                else
                {
                    // An edit rewrites both name and password, so psw is stored on every edit too.
                    sql = "update userinfo set username='" + sqlstr(uname) + "',password='" + sqlstr(Dictionary.HashPassword(psw)) + "' where user_id=" + sqlnum(userid);
                    ret = new DBConn().Update(sql);
                }
                if (ret > 0)
                {
                    return "{result :\"1\",returnval :\"用户信息保存成功\"}";
                }
                else
                {
                    return "{result :\"0\",returnval :\"用户信息保存失败\"}";
                }            
            }
        }
        /// <summary>
        /// delete user
        /// </summary>
        private String deleteuser(String userid)
        {
            String sql = string.Empty;
            // This is a soft delete: the row stays, and user_delete=-1 hides it from the tree and
            // from getpvis.
            sql = "update userinfo set user_delete=-1 where user_id=" + sqlnum(userid);
            int retval = new DBConn().Update(sql);
            // Both outcomes carry result "1"; only returnval tells success from failure.
            if (retval > 0)
            {
                return "{result :\"1\",returnval :\"用户信息删除成功\"}";
            }
            else
            {
                return "{result :\"1\",returnval :\"用户信息删除失败\"}";
            }
        }
    }
}
