/*
 * Handles the login request. With action login, it checks the username and password hash against
 * userinfo, stores the user id and power in the session on success, and writes the reply. The
 * shared result field stays empty for any other action, so the response body is then empty.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using DBUnitity;


///登陆页面
///设置seesion  userid userpower

namespace BRAVONIA.application
{
    public class login : System.Web.UI.Page
    {
        #region 变量
        string result = string.Empty;
        #endregion
        
        
        protected void Page_Load(object sender, EventArgs e)
        {
            switch (Request.Params["action"].ToString())
            {
                //登陆
                case "login":
                    result = slogin(Request.Params["username"].ToString(), Request.Params["password"].ToString());
                

                    break;
               
                default:
                    break;
            }

            // The body is the object-literal text from slogin, though the content type says XML.
            Response.ContentType = "text/xml";
            Response.Write(result );
            Response.End();
        }
        
        //登录
        private string slogin(string username,string password)  
        {
            string sql = String.Empty;

            // The first query only decides whether a non-deleted user (user_delete >= 0) exists.
            // The second reads the id, power and stored hash for the same name, and only its first
            // row is checked.
            sql = "select user_id from userinfo where username='" + username.Replace("'", "''") + "'  and user_delete>=0";

            DBConn dbconn = new DBConn();

            DataSet ds = dbconn.getDataSet(sql);

            sql = "select user_id ,userpower, password from userinfo where username='" + username.Replace("'", "''") + "'  and user_delete>=0";

            DataSet ds_info = dbconn.getDataSet(sql);

            if (ds.Tables[0].Rows.Count > 0)
            {
                // Only a hash of the password is stored, so it is checked here and not in the query.
                if (ds_info.Tables[0].Rows.Count > 0 && Dictionary.CheckPassword(password, ds_info.Tables[0].Rows[0]["password"].ToString()))
                {
                    string user_id = ds_info.Tables[0].Rows[0]["user_id"].ToString();
                    string userpower = ds_info.Tables[0].Rows[0]["userpower"].ToString();
                    Session["userid"] = user_id;
                    Session["uservis"] = userpower;
                    // Session keys are userid and uservis, and uservis holds userpower. Replies
                    // are 1 with the ids, 0 for a wrong password, and -1 for an unknown username.
                    result = "{result :\"1\",returnval:[{'name':'user_id','val':'"+user_id+"'},{'name':'user_vis','val':'"+userpower+"'}]}";

                }
                else
                {
                    result="{result :\"0\",returnval:\"用户密码不正确\"}";

                }
            }
            else
            {
                result="{result :\"-1\",returnval:\"用户名不存在\"}";
            }

            return result;

        }
    }
}
