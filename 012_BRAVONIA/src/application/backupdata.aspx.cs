/*
 * Backs up and restores the SQL Server database named in configuration, and lists the backupinfo
 * log as paged XML. Page_Load picks an action from the "type" query value. Backup and restore take
 * the operator from the session and send one batch that both runs the BACKUP or RESTORE statement
 * and logs a backupinfo row; they answer "true", "false" or "filefalse". The two listing actions
 * only build a query and pass it to getdata, which pages it through p_page_split and writes the
 * rows. Backup files are named by their timestamp in yyyyMMddHHmmss plus ".bak", and restore
 * rebuilds that name from the logged date.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.Common;
using System.IO;

namespace BRAVONIA.application
{
    public class backupdata : System.Web.UI.Page
    {
        /// <summary>
        /// Both settings are read when the page object is built. The mapping methods replace path
        /// with its physical form, and ASP.NET builds a new page per request, so the mapping is
        /// done once per request. File names are appended straight onto the mapped path.
        /// </summary>
        string dataname = System.Configuration.ConfigurationManager.AppSettings["DataName"].ToString();
        string path = System.Configuration.ConfigurationManager.AppSettings["Path"].ToString();

        protected void Page_Load(object sender, EventArgs e)
        {
            // A request without "type" throws here. An unknown type writes nothing.
            string type = Request.QueryString["type"].ToString();
            switch (type)
            {
                case "getallbackup": getallbackup(); break;
                case "getbackupbydate": getbackupbydate(); break;
                // The operator is the signed-in user; only a user who sees all data may restore it.
                case "restoredata":
                    if (Convert.ToString(Session["uservis"]) == "1") restoredata(Session["userid"].ToString()); else Response.Write("false");
                    break;
                case "backupdata":
                    // Backup needs only a signed-in user, unlike restore.
                    if (Session["userid"] != null) backupdatas(Session["userid"].ToString()); else Response.Write("false");
                    break;
            }
            // Ends the response so only the token or XML written above reaches the client.
            Response.End();
        }
        /// <summary>
        /// 备份数据库
        /// </summary>
        /// <param name="user">操作人</param>
        private void backupdatas(string user)
        {
            // If the folder is missing, the answer is "filefalse" and no log row is written.
            path = Server.MapPath(path);
            if (!Directory.Exists(path))
            {
                Response.Write("filefalse");
            }
            else
            {
                DateTime time = DateTime.Now;
                // The log row and the file name both come from the same time value, so the logged
                // backupdate and the file name record the same second; restoredata depends on this
                // to find the file. Quotes in the user and the remark are doubled. WITH INIT
                // overwrites any backup sets already in a file of that name.
                string sql = " insert into backupinfo (backupdate,backuptype,user_id,remark) values ('" + time.ToString("yyyy-MM-dd HH:mm:ss") + "','备份'"
                    + ",'" + user.Replace("'", "''") + "','" + Request.Params["remark"].ToString().Replace("'", "''") + "');"
                    + "backup database " + dataname + " to  disk='" + path + time.ToString("yyyyMMddHHmmss") + ".bak' with   init;";
                try
                {
                    // Greater than zero means at least the logged insert touched a row. Any
                    // exception, including a missing remark, becomes "false".
                    if (DBUnitity.SQLHelper.ExecuteNonQueryNoTrans(DBUnitity.SQLHelper.txtConnectionString, CommandType.Text, sql, null) > 0)
                    {
                        Response.Write("true");
                    }
                    else
                    {
                        Response.Write("false");
                    }
                }
                catch
                {
                    Response.Write("false");
                }
            }
        }
        /// <summary>
        /// 还原数据库
        /// </summary>
        /// <param name="user">操作人</param>
        private void restoredata(string user)
        {
            path = Server.MapPath(path);
            // bakname is expected to be a logged backupdate. An unparseable value throws here,
            // before the try, so nothing is written.
            DateTime bakname = Convert.ToDateTime(Request.Params["bakname"].ToString());
            // Turns a logged time back into a file name: for example, 14:07:09 on some day becomes
            // that day's yyyyMMdd followed by 140709, then ".bak".
            string bkname = bakname.ToString("yyyyMMddHHmmss");
            // Both the folder and that exact file must exist; otherwise the answer is "filefalse".
            if ((!Directory.Exists(path)) || (!File.Exists(path + bkname + ".bak")))
            {
                Response.Write("filefalse");
            }
            else
            {
                try
                {
                    //先查询数据库占用信息，关闭进程
                    string sql = "select spid from master..sysprocesses where dbid=db_id( '" + dataname + "') ";
                    // Lists the session ids currently attached to the target database.
                    DataTable dt = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
                    DbConnection sqlconn = DBUnitity.SQLHelper.Open(DBUnitity.SQLHelper.txtConnectionString);
                    DbCommand sqlcomm = sqlconn.CreateCommand();
                    sqlcomm.CommandType = CommandType.Text;
                    sqlcomm.Connection = sqlconn;
                    // The loop stops one short of the row count, so with a single row no session
                    // is killed.
                    if (dt.Rows.Count > 1)
                    {
                        for (int i = 0; i < dt.Rows.Count - 1; i++)
                        {
                            sqlcomm.CommandText = "kill " + dt.Rows[i][0].ToString();
                            sqlcomm.ExecuteNonQuery();
                        }
                    }
                    // This connection is closed before the restore so it no longer holds the
                    // database.
                    sqlconn.Close();
                    sqlconn.Dispose();
                    // The batch switches to master so its own session is not using the database it
                    // restores. WITH RECOVERY brings the database back online. The log row is
                    // inserted only after the restore, because restoring replaces backupinfo with
                    // the backup's copy and an earlier row would be lost.
                    string str_sql = "Use   Master; restore   database   " + dataname + " from   DISK =  '" + path + bkname + ".bak'   with   recovery;"
                    + "use " + dataname + "; insert into BackupInfo (backupdate,backuptype,user_id,remark) values ('" + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                    + "','还原','" + user.Replace("'", "''") + "','" + Request.Params["remark"].ToString().Replace("'", "''") + "');";
                    if (DBUnitity.SQLHelper.ExecuteNonQueryNoTrans(DBUnitity.SQLHelper.txtConnectionString, CommandType.Text, str_sql, null) > 0)
                    {
                        Response.Write("true");
                    }
                    else
                    {
                        Response.Write("false");
                    }
                }
                catch
                {
                    Response.Write("false");
                }
            }
        }

        /// <summary>
        /// 根据日期查询备份还原日志
        /// </summary>
        private void getbackupbydate()
        {
            // A missing backupDate becomes DateTime.MinValue, since Convert.ToDateTime returns
            // that for null.
            DateTime backupDate = Convert.ToDateTime(Request.QueryString["backupDate"]);
            // Quotes are doubled because getdata embeds the whole query inside a string literal,
            // where '' becomes a single quote again. The range runs from midnight of the chosen
            // day to midnight of the next, and BETWEEN includes both ends.
            string sql = "select backupinfo_id,backupdate,backuptype,b.user_id,u.username,remark from  backupinfo as b,userinfo as u"
                + " where u.user_id=b.user_id  and " + " backupdate between  ''"
                + backupDate.ToString("yyyy-MM-dd") + "'' and ''" + backupDate.AddDays(1).ToString("yyyy-MM-dd") + "''  order by backupdate desc";
            getdata(sql);
        }
        /// <summary>
        /// 获取全部备份信息
        /// </summary>
        private void getallbackup()
        {
            // getdata reads these columns by name, so both queries must return them.
            string sql = "select backupinfo_id,backupdate,backuptype,b.user_id,u.username,remark from  backupinfo as b,userinfo as u"
               + " where u.user_id=b.user_id order by backupdate desc";
            getdata(sql);
        }

        /// <summary>
        /// 分页获取备份数据信息
        /// </summary>
        private void getdata(string sql)
        {
            string dstrxml = string.Empty;
            Response.ContentType = "text/XML"; //设置文档类型为xml
            dstrxml = "<?xml version=\"1.0\" encoding=\"UTF-8\"?> ";
            int i = 0;
            // The page number and the rows per page are both required; a missing one throws.
            string page_index = Request.Params["page"].ToString();//初始页
            string page_num = Request.Params["rows"].ToString();//每页多少行

            string sqlstr = "exec p_page_split '" + sql + "','" + page_index.Replace("'", "''") + "','" + page_num.Replace("'", "''") + "'";
            DataSet resultDataSet = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sqlstr);
            // Table 1 holds the rows of the requested page, and the first cell of table 2 holds
            // the total record count.
            DataTable dt_str = resultDataSet.Tables[1];
            if (dt_str.Rows.Count == 0)
            {
                // An empty page still returns one placeholder row with id 0, so the grid shows
                // "无数据" rather than nothing.
                Response.Write("<?xml version=\"1.0\" encoding=\"UTF-8\"?><rows><row><cell>0</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell></row></rows>");

            }
            else
            {
                // The total page count comes from getpage: 45 records at 20 rows per page gives 3.
                dstrxml = dstrxml + "<rows><page>" + page_index +
                    "</page><total>" + Dictionary.getpage(Convert.ToInt32(resultDataSet.Tables[2].Rows[0][0].ToString()),
                    Convert.ToInt32(page_num)) + "</total><records>" + resultDataSet.Tables[2].Rows[0][0].ToString() + "</records>";
                while (i < dt_str.Rows.Count)
                {
                    dstrxml = dstrxml + "<row id=\"" + dt_str.Rows[i]["backupinfo_id"].ToString().Trim() + "\">";
                    dstrxml = dstrxml + "<cell>" + dt_str.Rows[i]["backupinfo_id"].ToString().Trim() + "</cell>";
                    dstrxml = dstrxml + "<cell>" + convertdate(dt_str.Rows[i]["backupdate"].ToString().Trim()) + "</cell>";
                    dstrxml = dstrxml + "<cell>" + dt_str.Rows[i]["backuptype"].ToString().Trim() + "</cell>";
                    dstrxml = dstrxml + "<cell>" + dt_str.Rows[i]["user_id"].ToString().Trim() + "</cell>";
                    // Only username and remark are XML-escaped; the other cells are written as
                    // they come.
                    dstrxml = dstrxml + "<cell>" + System.Security.SecurityElement.Escape(dt_str.Rows[i]["username"].ToString().Trim()) + "</cell>";
                    dstrxml = dstrxml + "<cell>" + System.Security.SecurityElement.Escape(dt_str.Rows[i]["remark"].ToString().Trim()) + "</cell>";
                    dstrxml += "</row>";
                    i++;
                }
                dstrxml += "</rows>";
                Response.Write(dstrxml);
            }

        }
        /// <summary>
        /// 格式转换
        /// </summary>        
        private string convertdate(string datestr)
        {
            // Normalises the database's datetime text to one format. Parsing uses the current
            // culture.
            return Convert.ToDateTime(datestr).ToString("yyyy-MM-dd HH:mm:ss");
        }

    }
}
