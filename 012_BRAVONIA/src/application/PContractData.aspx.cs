/*
 * Serves the contract grid's AJAX calls. Page_Load reads the type query value, runs one handler,
 * and then Response.End stops the page, so the handler's plain text or XML is the whole answer.
 * The list handlers only build a SELECT and hand it to getdata, which wraps it in a call to the
 * p_page_split procedure with the page and rows parameters and turns the returned rows and count
 * into grid XML. addcontract and editcontract check contract_no for duplicates and may insert a
 * Restriction row for type 2, then run their statements as one batch. They answer true, false,
 * havecontractno or customfalse. Inside each list query quotes are doubled once more than usual,
 * because the whole statement travels as a quoted argument to the procedure.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Security;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace BRAVONIA.application
{
    /// <summary>
    /// 前台销售备案数据
    /// </summary>
    public class PContractData : System.Web.UI.Page
    {
        /// <summary>
        /// 页面加载
        /// </summary>
        /// <param name="sender">参数1</param>
        /// <param name="e">参数2</param>
        protected void Page_Load(object sender, EventArgs e)
        {
            // A missing or unknown type falls to default and writes nothing, giving an empty body.
            string type = Request.QueryString["type"];
            switch (type)
            {
                case "getallContract":
                    getallContract();
                    break;
                case "getContractbycoustomname":
                    // The name is trimmed here; its quotes are escaped inside
                    // getContractbycoustomname, not by quote.
                    getContractbycoustomname(Request.QueryString["customname"].Trim());
                    break;
                case "addcontract":
                    addcontract();
                    break;
                case "getContranctType":
                    GetContractType();
                    break;
                case "delcontractbyid":
                    delcontractbyid();
                    break;
                case "editcontract":
                    editcontract();
                    break;
                case "lookupcontractisactive":
                    //有效合同
                    lookupcontractisactive();
                    break;
                case "contractisactive":
                    //有效合同里的可下拉效应
                    contractisactive();
                    break;
                case "restriction":
                    restriction();
                    break;
                default:
                    break;
            }
            // Ends the response once the handler has written, so the page markup is not sent after
            // the text or XML answer; Response.End does this by throwing ThreadAbortException,
            // which ASP.NET absorbs.
            Response.End();
        }

        #region 转义单引号
        /// <summary>
        /// 转义单引号
        /// </summary>
        /// <param name="value">参数</param>
        /// <returns>返回字符串</returns>
        private string quote(string value)
        {
            // Doubles each single quote so the value stays inside one T-SQL string literal, e.g.
            // O'Neil becomes O''Neil; used for values placed directly in statements run by
            // SQLHelper, not for text sent through p_page_split.
            return value.Replace("'", "''");
        }
        #endregion

        #region 读取备案文件类型
        /// <summary>
        /// 读取备案文件类型
        /// </summary>
        private void restriction()
        {
            // Passes the trimmed restriction_id to Dictionary.getrestriction and writes whatever
            // string it returns unchanged.
            Response.Write(Dictionary.getrestriction(Request.QueryString["restriction_id"].Trim()));
        }
        #endregion

        #region 查看有效合同
        /// <summary>
        /// 查看有效合同
        /// </summary>
        private void lookupcontractisactive()
        {
            // Active contracts are isactive=1 with datediff(day, contract_validate, getdate()) <=
            // 0, i.e. a validity date of today or later. The statement reaches p_page_split as a
            // quoted string, so its own literals use '' and a quote in the name becomes four
            // quotes: O'Neil turns into O''''Neil, which reads as O''Neil inside the procedure's
            // argument and so matches O'Neil.
            string sql = "select c.contract_id,contracttype_id,c.contract_no,custom_name,contract_date,contract_validate,contract_text,"
               + "haveContract,tip_date,isactive,restriction_id,maxmoney from contract as c,custom as g where c.custom_id=g.custom_id"
               + " and isactive=1 and datediff(day,contract_validate,getdate())<=0 and custom_name like ''%" + Request.QueryString["customname"].Trim().Replace("'", "''''") + "%''";
            getdata(sql);
        }
        #endregion

        #region 过滤有效合同2014725
        /// <summary>
        /// 过滤有效合同
        /// </summary>

        private void contractisactive()
        {
            // Same active filter as lookupcontractisactive without a customer name condition, so
            // every active, unexpired contract is listed page by page.
            string sql = "select c.contract_id,contracttype_id,c.contract_no,custom_name,contract_date,contract_validate,contract_text,"
               + "haveContract,tip_date,isactive,restriction_id,maxmoney from contract as c,custom as g where c.custom_id=g.custom_id"
               + " and isactive=1 and datediff(day,contract_validate,getdate())<=0";
            getdata(sql);
        }
        #endregion

        #region 编辑合同
        /// <summary>
        /// 编辑合同
        /// </summary>
        private void editcontract()
        {
            string editcontract = quote(Request.Params["contractno"].Trim());

            //判断合同编号是否重复
            string judgequery = "select count(*) from contract where contract_no='" + editcontract
                + "' and contract_id !='" + quote(Request.Params["contractid"].Trim()) + "'";
            // Counts other contracts with the same number; excluding this contract_id lets a
            // contract keep its own number on edit.
            object judghavecn = DBUnitity.SQLHelper.ExecuteScalar(DBUnitity.SQLHelper.txtConnectionString,
                                                                  CommandType.Text, judgequery);
            // Any match stops the edit before anything is written and answers havecontractno.
            if (System.Convert.ToInt32(judghavecn) > 0)
            {
                Response.Write("havecontractno");
                return;
            }
            string sqlquery = "";
            // state 1 first clears isactive on every contract of this contract's customer; the
            // update below then sets isactive back to 1 for this one, so after a state-1 edit it
            // is that customer's only active contract.
            if (Request.Params["state"].Trim() == "1")
            {
                sqlquery = "update contract set isactive=0 where custom_id=(select custom_id from contract where "
                    + "contract_id='" + quote(Request.Params["contractid"].Trim()) + "');";
            }
            // contract_text has its quotes doubled and every comma replaced by the full-width
            // comma ， before storing, so stored text holds no ASCII commas.
            sqlquery = sqlquery + "update contract set contract_no='" + quote(Request.Params["contractno"].Trim())
                + "',contract_validate='" + quote(Request.Params["youxiaoqi"].Trim())
                + "',haveContract='" + quote(Request.Params["signtype"].Trim())
                + "',contract_text='" + Request.Params["content"].Trim().Replace("'", "''").Replace(",", "，")
                + "',contract_date='" + quote(Request.Params["signdate"].Trim())
                + "',isactive='" + quote(Request.Params["state"].Trim())
                + "',contracttype_id='" + quote(Request.Params["ContrantType"].Trim()) + "'";
            // Defaults for types that do not set them: restriction_id 0 and maxmoney 0, so editing
            // a contract to another type clears both.
            string restrictionid = "0";
            string maxmoney = "0";
            // The type picks where tip_date comes from: limitdata for type 5, mday for all others;
            // only type 3 keeps a kaution value as maxmoney.
            switch (Request.Params["ContrantType"].Trim())
            {
                case "2":
                    //备案
                    string restrictioninsert = "insert into Restriction(bounds,ltpolicy,gtpolicy) values ('" +
                                               quote(Request.Params["broud"].Trim()) + "','" +
                                               quote(Request.Params["broudin"].Trim()) + "','" +
                                               quote(Request.Params["broudout"].Trim()) + "');SELECT @@IDENTITY";
                    // Type 2 inserts a fresh Restriction row on each edit and reads its id with
                    // SELECT @@IDENTITY in the same batch.
                    object obrestriction = DBUnitity.SQLHelper.ExecuteScalar(DBUnitity.SQLHelper.txtConnectionString,
                                                                             CommandType.Text, restrictioninsert);
                    // A non-blank scalar result becomes restriction_id; a blank one leaves 0.
                    if (!obrestriction.Equals(null) && obrestriction.ToString().Trim() != "")
                    {
                        restrictionid = obrestriction.ToString().Trim();
                    }
                    sqlquery = sqlquery + ",tip_date='" + quote(Request.Params["mday"].Trim()) + "' ";
                    break;
                case "3":
                    sqlquery = sqlquery + ",tip_date='" + quote(Request.Params["mday"].Trim()) + "'";
                    maxmoney = quote(Request.Params["kaution"].Trim());
                    break;
                case "5":
                    sqlquery = sqlquery + ",tip_date='" + quote(Request.Params["limitdata"].Trim()) + "' ";
                    break;
                case "4":
                    sqlquery = sqlquery + ",tip_date='" + quote(Request.Params["mday"].Trim()) + "' ";
                    break;
                default:
                    sqlquery = sqlquery + ",tip_date='" + quote(Request.Params["mday"].Trim()) + "' ";
                    break;
            }
            // restriction_id goes in unquoted as a number and maxmoney as a quoted value; the
            // WHERE clause limits the update to the edited contract.
            sqlquery = sqlquery + ",maxmoney='" + maxmoney + "',restriction_id=" + restrictionid
                + "  where contract_id='" + quote(Request.Params["contractid"].Trim()) + "'";

            // The optional deactivation and the update run as one command text; a positive
            // affected-row count answers true, otherwise false.
            if (DBUnitity.SQLHelper.ExecuteNonQuery(DBUnitity.SQLHelper.txtConnectionString, CommandType.Text,
                                                    sqlquery) > 0)
            {
                Response.Write("true");
            }
            else
            {
                Response.Write("false");
            }
        }
        #endregion

        #region 按编号删除合同信息
        /// <summary>
        /// 按照编号删除合同信息
        /// </summary>
        private void delcontractbyid()
        {
            // Deletes by contract_id from the query string; a positive affected-row count writes
            // true, no match writes false.
            string sql = "delete from contract where contract_id='" + quote(Request.QueryString["contract_id"].ToString()) + "'";
            if (DBUnitity.SQLHelper.ExecuteNonQuery(DBUnitity.SQLHelper.txtConnectionString, CommandType.Text,
                                                    sql) > 0)
            {
                Response.Write("true");
            }
            else
            {
                Response.Write("false");
            }
        }
        #endregion

        #region 按客户名称查询
        /// <summary>
        /// 按客户名称查询
        /// </summary>
        private void getContractbycoustomname(string customname)
        {
            // A partial LIKE match on custom_name over all contracts, active or not; quotes are
            // quadrupled and literals doubled because the statement is passed quoted to
            // p_page_split.
            string qsql = "select c.contract_id,contracttype_id,c.contract_no,custom_name,contract_date,contract_validate,contract_text,"
                        + "haveContract,tip_date,isactive,restriction_id,maxmoney from contract as c,custom as g where c.custom_id=g.custom_id "
                        + "and custom_name like ''%" + customname.Replace("'", "''''") + "%''";
            getdata(qsql);
        }
        #endregion

        #region 获取所有合同类型
        /// <summary>
        /// 获取所有合同类型
        /// </summary>
        private void GetContractType()
        {
            // Writes the string from Dictionary.GetContractType unchanged; its format is decided
            // there.
            Response.Write(Dictionary.GetContractType());
        }
        #endregion

        #region 添加合同
        /// <summary>
        /// 添加合同
        /// </summary>
        private void addcontract()
        {
            // Unlike editcontract, the duplicate check covers every contract, since the new one
            // has no id yet.
            string contractno = quote(Request.Params["conId"].Trim());

            //判断合同编号是否重复
            string judgequery = "select count(*) from contract where contract_no='" + contractno + "'";
            object judghavecn = DBUnitity.SQLHelper.ExecuteScalar(DBUnitity.SQLHelper.txtConnectionString,
                                                                  CommandType.Text, judgequery);
            if (System.Convert.ToInt32(judghavecn) > 0)
            {
                Response.Write("havecontractno");
                return;
            }

            // The customer must already exist under exactly this name; the first matching
            // custom_id is used.
            string custom = quote(Request.Params["custom"].Trim()); //客户名称
            string sqlcustomid = "select custom_id from custom where custom_name='" + custom + "'";
            DataTable customidtab;
            try
            {
                customidtab = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString,
                                                                      sqlcustomid).Tables[0];
                if (customidtab.Rows.Count <= 0)
                {
                    Response.Write("customfalse");
                    return;
                }
            }
            catch (Exception ex)
            {
                // A failing lookup is answered the same way as a missing customer, with
                // customfalse.
                Response.Write("customfalse");
                return;
            }
            string customid = customidtab.Rows[0][0].ToString().Trim();
            string conType = quote(Request.Params["ContrantType"].Trim());//合同类型编号
            string youxiaoqi = quote(Request.Params["ydata"].Trim());//有效期
            string signdate = quote(Request.Params["createData"].Trim());//签订日期
            // Contract text is escaped later, together with the comma replacement, when the insert
            // is built.
            string contcontent = Request.Params["Contractcontent"].Trim();//合同内容
            //判断添加类型
            string mday = string.Empty;
            // Stays "0" unless type 2 stores a Restriction row; typed object because ExecuteScalar
            // returns one.
            object restrictionid = "0";
            // Types 1 to 4 cap mday at 28, e.g. 31 becomes 28 and 15 stays 15, a day present in
            // every month; type 5 stores limitdata as tip_date; any other type leaves mday empty.
            switch (conType)
            {
                case "1":
                    if (System.Convert.ToInt32(Request.Params["mday"].Trim()) > 28)
                        mday = "28";
                    else
                        mday = Request.Params["mday"].Trim();
                    break;
                case "2":
                    //备案
                    if (System.Convert.ToInt32(Request.Params["mday"].Trim()) > 28)
                        mday = "28";
                    else
                        mday = Request.Params["mday"].Trim();
                    string broud = quote(Request.Params["broud"].Trim());
                    string broudin = quote(Request.Params["broudin"].Trim());
                    string broudout = quote(Request.Params["broudout"].Trim());
                    string restrictioninsert = "insert into Restriction(bounds,ltpolicy,gtpolicy) values ('"
                        + broud + "','" + broudin + "','" + broudout + "');SELECT @@IDENTITY";
                    // The insert and SELECT @@IDENTITY run in one batch and return the new
                    // Restriction id, later written as restriction_id.
                    restrictionid = DBUnitity.SQLHelper.ExecuteScalar(DBUnitity.SQLHelper.txtConnectionString,
                                                                              CommandType.Text, restrictioninsert);
                    break;
                case "3":
                    if (System.Convert.ToInt32(Request.Params["mday"].Trim()) > 28)
                        mday = "28";
                    else
                        mday = Request.Params["mday"].Trim();
                    break;
                case "4":
                    if (System.Convert.ToInt32(Request.Params["mday"].Trim()) > 28)
                        mday = "28";
                    else
                        mday = Request.Params["mday"].Trim();
                    break;
                case "5":
                    mday = quote(Request.Params["limitdata"].Trim());
                    break;
                default:
                    break;
            }

            if (restrictionid.Equals(null))
            {
                Response.Write("false");
                return;
            }
            // An empty kaution is stored as 0.
            string maxmon = quote(Request.Params["kaution"].Trim());
            if (maxmon == "")
            {
                maxmon = "0";
            }
            // cpType 1 stores haveContract 1; any other value stores 0, which getdata shows as
            // 临时合同.
            string havebackType = Request.Params["cpType"].Trim();//签订方式
            string haveContractType = "0";//是否需要备案
            if (havebackType == "1")
            {
                haveContractType = "1";
            }
            string sqlstr = "";
            // state 1 clears isactive on all existing contracts of the customer before the insert,
            // so the new contract becomes that customer's only active one.
            if (Request.Params["state"].Trim() == "1")
            {
                sqlstr = "update contract set isactive=0 where custom_id=" + customid + ";";
            }
            // custom_id is written unquoted; the other values are quoted literals, the restriction
            // id as the scalar result's text.
            sqlstr = sqlstr + "insert into contract(contract_no,custom_id,tip_date,"
            + "contract_validate,contracttype_id,haveContract,"
            + "contract_text,contract_date,restriction_id,maxmoney,isactive) values ('" + contractno + "',"
                       + customid + ",'" + mday + "','" + youxiaoqi + "','" + conType + "','" + haveContractType + "','" + contcontent.Replace("'", "''").Replace(",", "，")
                       + "','" + signdate + "','" + restrictionid.ToString() + "','" + maxmon
                       + "','" + quote(Request.Params["state"].Trim()) + "')";
            try
            {
                // Both statements run as one command text; an exception or zero affected rows
                // answers false.
                if (DBUnitity.SQLHelper.ExecuteNonQuery(DBUnitity.SQLHelper.txtConnectionString,
                                   CommandType.Text, sqlstr) > 0)
                {
                    Response.Write("true");
                }
                else
                {
                    Response.Write("false");
                }
            }
            catch (Exception ex)
            {
                Response.Write("false");
                return;
            }

        }
        #endregion

        #region 获取合约信息
        /// <summary>
        /// 获取合约信息
        /// </summary>
        private void getallContract()
        {
            // Every contract joined to its customer, with no activity or date filter.
            string sql = "select c.contract_id,contracttype_id,contract_no,custom_name,contract_date,contract_validate,contract_text,"
                 + "haveContract,tip_date,isactive,restriction_id,maxmoney from contract as c,custom as g where c.custom_id=g.custom_id";
            getdata(sql);
        }
        #endregion

        #region 转换时间
        /// <summary>
        /// 转换时间
        /// </summary>
        /// <param name="datestr">参数</param>
        /// <returns>返回字符串</returns>
        private string convertdate(string datestr)
        {
            // Parses with the server's current culture and formats as yyyy-MM-dd; an empty string,
            // which a DBNull column gives after ToString, makes Convert.ToDateTime throw
            // FormatException.
            return Convert.ToDateTime(datestr).ToString("yyyy-MM-dd");
        }
        #endregion

        #region 获取数据
        /// <summary>
        /// 获取数据
        /// </summary>
        /// <param name="sql">语句</param>
        private void getdata(string sql)
        {
            string xml = string.Empty;
            Response.ContentType = "text/XML";
            xml = "<?xml version=\"1.0\" encoding=\"UTF-8\"?> ";
            int index = 0;
            
            // page and rows come from Params, so either the query string or the form may supply
            // them; both go to the procedure, and rows also feeds the page count.
            string pageindex = Request.Params["page"].ToString();
            string pagecount = Request.Params["rows"].ToString();

            // The SQL is placed as the first quoted argument, which is why callers double every
            // quote inside it once more than usual.
            string sqlstr = "exec p_page_split '" + sql + "','" + quote(pageindex) + "','" + quote(pagecount) + "'";
            
            DataSet ds = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sqlstr);
            // The second result set holds the page's rows and the third a single total record
            // count; the first is not read here.
            DataTable rows = ds.Tables[1];
            if (rows.Rows.Count == 0)
            {
                // With no rows, a placeholder row with id 0 is sent with 15 cells, as many as a
                // data row, so each grid column shows 无数据.
                Response.Write("<?xml version=\"1.0\" encoding=\"UTF-8\"?>"
                + "<rows><row id=\"0\"><cell>0</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "<cell>无数据</cell>"
        + "</row></rows>");
            }
            else
            {
                // total is the value Dictionary.getpage returns for the record count and page
                // size; records is the raw count from the third table.
                xml = xml + "<rows>"
                    + "<page>" + pageindex + "</page>"
                    + "<total>" + Dictionary.getpage(Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()), Convert.ToInt32(pagecount)) + "</total>"
                    + "<records>" + ds.Tables[2].Rows[0][0].ToString() + "</records>";
                while (index < rows.Rows.Count)
                {
                    // The row id is the database contract_id, also repeated as the first cell.
                    xml = xml + "<row id=\"" + rows.Rows[index]["contract_id"].ToString().Trim() + "\">";

                    xml = xml + "<cell>" + rows.Rows[index]["contract_id"].ToString().Trim() + "</cell>";

                    xml = xml + "<cell>" + rows.Rows[index]["contracttype_id"].ToString().Trim() + "</cell>";

                    // Free-text columns go through SecurityElement.Escape so &, <, > and quotes in
                    // them keep the XML well formed; ids and codes are written as read.
                    xml = xml + "<cell>" + SecurityElement.Escape(rows.Rows[index]["contract_no"].ToString().Trim()) + "</cell>";
                    xml = xml + "<cell>" + SecurityElement.Escape(rows.Rows[index]["custom_name"].ToString().Trim()) + "</cell>";
                    xml = xml + "<cell>" + convertdate(rows.Rows[index]["contract_date"].ToString().Trim()) + "</cell>";
                    xml = xml + "<cell>" + convertdate(rows.Rows[index]["contract_validate"].ToString().Trim()) + "</cell>";
                    xml = xml + "<cell>" + SecurityElement.Escape(rows.Rows[index]["contract_text"].ToString().Trim()) + "</cell>";
                    // haveContract 0 shows 临时合同, any other value 正式合同.
                    string havestr = "正式合同";
                    if (rows.Rows[index]["haveContract"].ToString().Trim() == "0")
                    {
                        havestr = "临时合同";
                    }
                    xml = xml + "<cell>" + havestr + "</cell>";
                    // Type 5 shows tip_date as a deadline and every other type as a monthly day,
                    // matching how addcontract and editcontract fill tip_date.
                    string daystr = "期限为" + rows.Rows[index]["tip_date"].ToString().Trim() + "，提前两天提醒";
                    if (rows.Rows[index]["contracttype_id"].ToString().Trim() != "5")
                    {
                        daystr = "每月" + rows.Rows[index]["tip_date"].ToString().Trim() + "号的前两天提醒";
                    }
                    xml = xml + "<cell>" + daystr + "</cell>";

                    // isactive 1 shows 执行, anything else 不执行.
                    string actstr = "不执行";
                    if (rows.Rows[index]["isactive"].ToString().Trim() == "1")
                    {
                        actstr = "执行";
                    }
                    xml = xml + "<cell>" + actstr + "</cell>";
                    // The raw haveContract, isactive, tip_date and restriction_id codes follow the
                    // display texts in the same row.
                    xml = xml + "<cell>" + rows.Rows[index]["haveContract"].ToString().Trim() + "</cell>";
                    xml = xml + "<cell>" + rows.Rows[index]["isactive"].ToString().Trim() + "</cell>";
                    xml = xml + "<cell>" + rows.Rows[index]["tip_date"].ToString().Trim() + "</cell>";
                    xml = xml + "<cell>" + rows.Rows[index]["restriction_id"].ToString().Trim() + "</cell>";
                    // maxmoney passes through Dictionary.Precision before output.
                    xml = xml + "<cell>" + Dictionary.Precision(rows.Rows[index]["maxmoney"].ToString().Trim()) + "</cell>";
                    xml = xml + "</row>";
                    index++;
                }
                xml = xml + "</rows>";
                Response.Write(xml);
            }
        }
        #endregion
    }
}
