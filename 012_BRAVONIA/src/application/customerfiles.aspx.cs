/*
 * Serves a customer-file page that answers requests with text instead of markup. Page_Load picks a
 * handler by the "type" query value, and that handler reads its arguments from the query string,
 * reads or updates the database, writes one result object, and then the response is ended. The
 * lookup handlers return HTML option lists for managers, provinces, levels and cities, and the
 * list handler returns one page of customers from a paging procedure. The write handlers add,
 * soft-delete, edit or reassign a customer. Older handlers build SQL text escaped by SqlText,
 * while modiCustomer and transferaccounts pass SqlParameter values.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace BRAVONIA.application
{
    public partial class customerfiles : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // A "type" value not listed here writes nothing, so the client gets an empty body. The
            // arguments are read and trimmed here, outside every handler's try block, so a missing
            // query parameter throws a NullReferenceException instead of producing a result "-1"
            // reply.
            switch (Request.QueryString["type"])
            {
                case "get1":
                    getdictionary();
                    break;
                case "get2":
                    getCity(Request.QueryString["strid"].ToString() );
                    break;
                case "get3":
                    getCustomerList(Request.QueryString["strmanagerid"].Trim(), Request.QueryString["strcityid"].Trim());
                    break;
                case "get5":
                    saveCustomer(Request.QueryString["strmanagerid"].Trim(), Request.QueryString["strcustno"].Trim(), Request.QueryString["strcustname"].Trim(), Request.QueryString["strcity"].Trim(), Request.QueryString["strlevel"].Trim(), Request.QueryString["strcontactor"].Trim(), Request.QueryString["strmoblie"].Trim(), Request.QueryString["strtele"].Trim(), Request.QueryString["strfax"].Trim(), Request.QueryString["strarrearage"].Trim(), Request.QueryString["straddress"].Trim(), Request.QueryString["strbusaddress"].Trim(), Request.QueryString["strmailaddress"].Trim(), Request.QueryString["strmaxordernum"].Trim());
                    break;
                case "get6":
                    delCustomer(Request.QueryString["strcustid"].Trim() );
                    break;
                case "get7":
                    modiCustomer(Request.QueryString["strcustid"].Trim(), Request.QueryString["strcustno"].Trim(), Request.QueryString["strcustname"].Trim(), Request.QueryString["strcity"].Trim(), Request.QueryString["strcontactor"].Trim(), Request.QueryString["strmoblie"].Trim(), Request.QueryString["strtele"].Trim(), Request.QueryString["strfax"].Trim(), Request.QueryString["straddress"].Trim(), Request.QueryString["strbusaddress"].Trim(), Request.QueryString["strmailaddress"].Trim(), Request.QueryString["strmaxordernum"].Trim());
                    break;
                case "get8":             
                    transferaccounts(Request.QueryString["strcustid"].Trim(), Request.QueryString["stroldmanagerid"].Trim(), Request.QueryString["strnewmanagerid"].Trim(), Request.QueryString["flag"].Trim());
                    break; 
            }
            // Ends the response so that the handler's text is the whole body, and no page markup
            // follows it.
            Response.End();
        }

        /// <summary>
        /// Doubles each single quote so a value stays inside a T-SQL '...' literal: O'Neil becomes
        /// O''Neil. A null value is returned unchanged.
        /// </summary>
        private static string SqlText(string value)
        {
            return value == null ? value : value.Replace("'", "''");
        }

private void getdictionary() 
        {
            string strreturn = "";
            try
            {
                // The three SELECTs run as one batch, so the DataSet holds three tables in this
                // order: managers, provinces, levels. The loops below depend on that order.
                string strsql = "SELECT manager_id, manager_name FROM Manager WHERE manager_delete = 0";
                strsql += " SELECT f_id, f_name FROM Province WHERE f_delete = 0";
                strsql += " SELECT f_id, f_name FROM Level WHERE f_delete = 0 ";
                DataSet ds = new DBUnitity.DBConn().getDataSet(strsql);
            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                strreturn += "<option value='" + dr["manager_id"] + "'>" + dr["manager_name"] + "</option>";
            }
                // "&" separates the three option lists, for example "<option...>...&<option...>&".
                // A table with no rows leaves an empty segment between the separators.
                strreturn += "&";
                foreach (DataRow dr in ds.Tables[1].Rows)
                {
                    strreturn += "<option value='" + dr["f_id"] + "'>" + dr["f_name"] + "</option>";
                }
                strreturn += "&";
                foreach (DataRow dr in ds.Tables[2].Rows)
                {
                    strreturn += "<option value='" + dr["f_id"] + "'>" + dr["f_name"] + "</option>";
                }
                     // Replies use object-literal text with unquoted keys: result "1" carries the
                     // payload, and result "-1" carries the exception message.
                     Response.Write("{result :\"1\",returnval :\"" + strreturn + "\"}");
            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }

        private void getCity(string strid)
        {
            string strreturn = "";
            try
            {
                // Returns the cities of one province that are not marked deleted, as a single
                // option list with no separator.
                string strsql = "SELECT f_id, f_name FROM City WHERE f_delete = 0 and f_provinceid = '" + SqlText(strid) + "'";
                DataSet ds = new DBUnitity.DBConn().getDataSet(strsql);
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    strreturn += "<option value='" + dr["f_id"] + "'>" + dr["f_name"] + "</option>";
                }
                Response.Write("{result :\"1\",returnval :\"" + strreturn + "\"}");
            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }

        private void getCustomerList(string strmanagerid, string strcityid)
        {
            // The page number and page size come from Request.Params, so they may arrive in the
            // query string or the form. A missing or non-numeric value throws here, and this
            // handler has no catch, so errors are not turned into a result "-1" reply.
            int pageindex = Convert.ToInt32(Request.Params["page"].ToString());
            int pagecount = Convert.ToInt32(Request.Params["rows"].ToString());
            // The whole SELECT is passed as a quoted string argument to p_page_split, so each
            // value is escaped twice. O'Neil becomes O''''Neil in the outer text and O''Neil in
            // the inner query, and the doubled '' around each value are the inner query's own
            // quotes.
            string strsql = "exec p_page_split 'select custom_id,custom_no,custom_name,f_Pid,f_Pname,custom_city,f_Cname,custom_moblie,custom_tele,custom_fax,custom_contactor,custom_address,custom_busaddress,custom_mailaddress,manager_id,custom_level,f_lname,max_ordernum from v_customerinfo where manager_id = ''" + SqlText(SqlText(strmanagerid)) + "'' ";
            // "-1" means no city filter. Otherwise the value is a comma list such as "3, 7", which
            // becomes and custom_city in (''3'',''7'').
            if (strcityid != "-1" ) {
                string[] cityids = strcityid.Split(',');
                for (int n = 0; n < cityids.Length; n++)
                {
                    cityids[n] = "''" + SqlText(SqlText(cityids[n].Trim())) + "''";
                }
                strsql += "and custom_city in (" + string.Join(",", cityids) + ")";
            }
            // The page number and page size follow the query text as the procedure's second and
            // third string arguments.
            strsql += "','" + pageindex.ToString() + "','" + pagecount.ToString() + "'";
            DataSet ds = new DBUnitity.DBConn().getDataSet(strsql);
            // Reads the total record count from the first cell of the third result table, and the
            // page rows from the second table. An empty third table makes Rows[0] throw.
            int ispage = Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString());
            // Any page number of 1 or less is reported as "1", while the requested index still
            // goes to the procedure. The total is computed by Dictionary.getpage from the record
            // count and the page size.
            string strreturn = "{\"page\":\"" + (pageindex - 1 <= 0 ? "1" : pageindex.ToString()) + "\",\"total\":" + Dictionary.getpage(ispage, pagecount) + ",\"records\":\"" + ispage.ToString() + "\",\"rows\":[";
            int i = 0;
            foreach (DataRow dr in ds.Tables[1].Rows)
            {
                if (i > 0)
                {
                    strreturn += ",";
                }
                // Text columns pass through JavaScriptStringEncode so that quotes and backslashes
                // cannot break the JSON string. Ids, codes and max_ordernum are written as they
                // are. The cell order is the column order that the client reads by position.
                strreturn += "{\"id\":\"" + dr["custom_id"] + "\",\"cell\":[\"" + dr["custom_id"] + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_no"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_name"].ToString()) + "\",\"" + dr["f_Pid"] + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["f_Pname"].ToString()) + "\",\"" + dr["custom_city"] + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["f_Cname"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_moblie"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_tele"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_fax"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_contactor"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_address"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_busaddress"].ToString()) + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["custom_mailaddress"].ToString()) + "\",\"" + dr["manager_id"] + "\",\"" + dr["custom_level"] + "\",\"" + HttpUtility.JavaScriptStringEncode(dr["f_lname"].ToString()) + "\",\"" + dr["max_ordernum"] + "\"]}";
                i++;
            }
            strreturn += "]}";
            Response.Write(strreturn);
        }

        private void saveCustomer(string strmanagerid, string strcustno, string strcustname, string strcity, string strlevel, string strcontactor, string strmoblie, string strtele, string strfax, string strarrearage, string straddress, string strbusaddress, string strmailaddress, string strmaxordernum)
        {
            try
            {
                string strreturn = "";
                string strsql = "";
                // Counts matching rows with no custom_delete filter, so a soft-deleted customer
                // still blocks reuse of its number. The same holds for the name check below.
                strsql = "select count(*) as result from Custom where custom_no = '" + SqlText(strcustno) + "'";
                strreturn = new DBUnitity.DBConn().Scalar(strsql);
                //-------------------------判断客户编号是否重复-------------
                if (Convert.ToInt32(strreturn) > 0)
                {
                    Response.Write("{result :\"-1\",returnval :\"客户编号不能重复\"}");
                    return;
                }
                //-------------------------判断客户姓名是否重复-------------
                strsql = "select count(*) as result from Custom where custom_name = '" + SqlText(strcustname) + "'";
                strreturn = new DBUnitity.DBConn().Scalar(strsql);
                if (Convert.ToInt32(strreturn) > 0)
                {
                    Response.Write("{result :\"-1\",returnval :\"客户姓名不能重复\"}");
                    return;
                }
                // An empty arrears value is stored as "0". Other empty fields are passed to
                // p_savecustomer as empty strings.
                if(strarrearage.Length == 0 )
                {
                    strarrearage = "0";
                }
                strsql = "exec p_savecustomer '" + SqlText(strmanagerid) + "','" + SqlText(strcustno) + "','" + SqlText(strcustname) + "','" + SqlText(strcity) + "','" + SqlText(strlevel) + "','" + SqlText(strcontactor) + "','" + SqlText(strmoblie) + "','" + SqlText(strtele) + "','" + SqlText(strfax) + "','" + SqlText(strarrearage) + "','" + SqlText(straddress) + "','" + SqlText(strbusaddress) + "','" + SqlText(strmailaddress) + "','" + SqlText(strmaxordernum) + "'";

                // Whatever scalar p_savecustomer returns is sent back as returnval on success.
                strreturn = new DBUnitity.DBConn().Scalar(strsql);
                Response.Write("{result :\"1\",returnval :\"" + strreturn + "\"}");
            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }

        private void delCustomer(string strcustid ) {
            try
            {
                // Marks the customer as deleted instead of removing the row. Success is reported
                // whatever count Delete returns, including when no row matches the id.
                int i = new DBUnitity.DBConn().Delete("update Custom set custom_delete = '-1' where custom_id='" + SqlText(strcustid) + "'");
                Response.Write("{result :\"1\",returnval :\"删除成功\"}");
            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }

        private void modiCustomer(string strcustid, string strcustno, string strcustname, string strcity, string strcontactor, string strmoblie, string strtele, string strfax, string straddress, string strbusaddress, string strmailaddress, string strmaxordernum)
        {
            try
            {
                // The duplicate checks exclude this customer's own row through custom_id <>
                // @custid, so saving a customer with its number and name unchanged passes.
                string conn = DBUnitity.SQLHelper.txtConnectionString;
                // The same duplicate checks as saveCustomer, among the other customers.
                if (Convert.ToInt32(DBUnitity.SQLHelper.ExecuteScalar(conn, CommandType.Text, "select count(*) from Custom where custom_no = @no and custom_id <> @custid",
                    new SqlParameter("@no", strcustno), new SqlParameter("@custid", strcustid))) > 0)
                {
                    Response.Write("{result :\"-1\",returnval :\"客户编号不能重复\"}");
                    return;
                }
                if (Convert.ToInt32(DBUnitity.SQLHelper.ExecuteScalar(conn, CommandType.Text, "select count(*) from Custom where custom_name = @name and custom_id <> @custid",
                    new SqlParameter("@name", strcustname), new SqlParameter("@custid", strcustid))) > 0)
                {
                    Response.Write("{result :\"-1\",returnval :\"客户姓名不能重复\"}");
                    return;
                }
                // Level, arrears and manager are not changed here. An empty max order number is
                // stored as "0", and every value is sent as a string parameter.
                DBUnitity.SQLHelper.ExecuteNonQuery(conn, CommandType.Text, "update Custom set custom_no = @no, custom_name = @name, custom_city = @city, custom_contactor = @contactor, "
                    + "custom_moblie = @moblie, custom_tele = @tele, custom_fax = @fax, custom_address = @address, custom_busaddress = @busaddress, "
                    + "custom_mailaddress = @mailaddress, max_ordernum = @maxordernum where custom_id = @custid",
                    new SqlParameter("@no", strcustno), new SqlParameter("@name", strcustname), new SqlParameter("@city", strcity),
                    new SqlParameter("@contactor", strcontactor), new SqlParameter("@moblie", strmoblie), new SqlParameter("@tele", strtele),
                    new SqlParameter("@fax", strfax), new SqlParameter("@address", straddress), new SqlParameter("@busaddress", strbusaddress),
                    new SqlParameter("@mailaddress", strmailaddress), new SqlParameter("@maxordernum", strmaxordernum.Length == 0 ? "0" : strmaxordernum),
                    new SqlParameter("@custid", strcustid));
                Response.Write("{result :\"1\",returnval :\"修改成功\"}");
            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }

        /// <summary>
        /// Moves a customer from one manager to another; with flag "1" its arrears records move too.
        /// </summary>
        private void transferaccounts(string strcustid, string stroldmanagerid, string strnewmanagerid, string flag)
        {
            try
            {
                // The old manager id is part of the WHERE clause, so the move succeeds only if the
                // customer currently belongs to that manager. An unknown id or a different current
                // owner updates 0 rows.
                string conn = DBUnitity.SQLHelper.txtConnectionString;
                int moved = DBUnitity.SQLHelper.ExecuteNonQuery(conn, CommandType.Text, "update Custom set manager_id = @new where custom_id = @custid and manager_id = @old",
                    new SqlParameter("@new", strnewmanagerid), new SqlParameter("@custid", strcustid), new SqlParameter("@old", stroldmanagerid));
                // A count of 0 ends the request with an error, before any arrears rows are
                // touched.
                if (moved == 0)
                {
                    Response.Write("{result :\"-1\",returnval :\"该客户不属于原业务经理\"}");
                    return;
                }
                // With flag "1", the customer's HistoryArrearage rows still under the old manager
                // are moved to the new one. Any other flag value leaves them with the old manager.
                if (flag == "1")
                {
                    DBUnitity.SQLHelper.ExecuteNonQuery(conn, CommandType.Text, "update HistoryArrearage set manager_id = @new where custom_id = @custid and manager_id = @old",
                        new SqlParameter("@new", strnewmanagerid), new SqlParameter("@custid", strcustid), new SqlParameter("@old", stroldmanagerid));
                }
                Response.Write("{result :\"1\",returnval :\"转户成功\"}");
            }
            catch (Exception ex)
            {
                Response.Write("{result :\"-1\",returnval :\"" + ex.Message.ToString() + "\"}");
            }
        }
    }
}
