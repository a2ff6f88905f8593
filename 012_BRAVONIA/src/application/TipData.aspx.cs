/*
 * Answers AJAX requests for payment and contract reminders, dispatching on the type query
 * parameter and ending the response after the switch. gettipcount combines two counts into a small
 * object literal: overdue active contracts from countcontractisactive and arrears reminders from
 * getmoneytipcount. The grid actions build a WHERE condition and pass it to getdata, which pages
 * the view v_tipdatedata through p_page_split and writes grid XML. getmoneytipcount and getdata
 * skip the same rows, contract type 3 with arrears still below the limit, and showcontract returns
 * one contract's details.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Security;
using System.Data.SqlClient;



namespace BRAVONIA.application
{
    public class TipData : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            string type = Request.QueryString["type"].ToString().Trim();


            switch (type)
            {
                case "gettipdatainfo"://获取到期合同
                    gettipdatainfo();
                    break;
                case "gettipcount"://获取提醒天数
                    gettipcount();
                    break;
                case "lookupbycustom"://按客户名称查找
                    lookupbycustom();
                    break;
                case "showcontract"://显示合同信息
                    showcontract();
                    break;

            }
            // Runs for every type, including unrecognised ones, so nothing further is rendered
            // after the handler's output.
            Response.End();
        }

        //button_click 获取提醒条数
        private void gettipcount()
        {
            string moneytip = Request.QueryString["moneytip"].ToString().Trim();
            string contracttip = Request.QueryString["contracttip"].ToString().Trim();
            if (moneytip == "0" && contracttip == "0")
            {
                Response.Write("{result:\"0\"}");
            }

            else
            {
                int moneytiptotal = 0;
                int contracttiptotal = 0;
                // Each flag enables its count only when it is exactly "1"; any other value leaves
                // that total at 0 without querying.
                if (moneytip == "1")
                {
                    moneytiptotal = getmoneytipcount();
                }
                if (contracttip == "1")
                {
                    contracttiptotal = countcontractisactive();
                }
                if (moneytiptotal == 0 && contracttiptotal == 0)
                {
                    Response.Write("{result:\"0\"}");
                }
                else
                {
                    // Keys are unquoted, so the text is a JavaScript object literal rather than
                    // strict JSON. Only positive totals are listed: with moneytiptotal 4 and
                    // contracttiptotal 0 the output is
                    // {result:"1",returnval:[{name:"moneytip",val:"4"}]}.
                    string resultstr = "{result:\"1\",returnval:[";
                    if (moneytiptotal > 0)
                    {
                        resultstr = resultstr + "{name:\"moneytip\",val:\"" + moneytiptotal + "\"},";
                    }
                    if (contracttiptotal > 0)
                    {
                        resultstr = resultstr + "{name:\"contracttip\",val:\"" + contracttiptotal + "\"},";
                    }

                    // Removes the comma left after the last entry.
                    resultstr = resultstr.TrimEnd(',');

                    resultstr = resultstr+ "]}";

                    Response.Write(resultstr);
                }
            }

            
            
        }

        //统计合同记录数目
        private int countcontractisactive() {
             // Counts active contracts whose contract_validate date is at least one calendar day
             // before today.
             string sqlstr = "select count(*) from contract where isactive=1 and datediff(day,contract_validate,getdate())>0";
                object count =  DBUnitity.SQLHelper.ExecuteScalar(DBUnitity.SQLHelper.txtConnectionString, CommandType.Text, sqlstr, (SqlParameter[])null);
                // An empty result string maps to 0; otherwise the scalar is converted to an
                // integer.
                if (count.Equals(null) || count.ToString() == "")
                {
                    return 0;
                }
                else
                {
                    return Convert.ToInt32(count.ToString());
                }
            
        
        }

        //统计提醒数目（欠款提醒）
        private int getmoneytipcount()
        {
            int total = 0;
            // A tipdate less than three days ahead qualifies, including dates already passed,
            // since those give a negative datediff; only rows with arrears above zero are read.
            string sql = "select contracttype_id,maxmoney,arrearage_money from dbo.v_tipdatedata where datediff(day,getdate(),cast(tipdate as datetime))<3 and arrearage_money>0";
            DataTable dt = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
            if (dt.Rows.Count == 0)
            {
                return 0;
            }
            else
            {
                int i = 0;
                while (i < dt.Rows.Count)
                {
                    string contracttype_id = dt.Rows[i]["contracttype_id"].ToString().Trim();
                    // Type 3 rows aren't counted while arrears stay below maxmoney: arrears of 800
                    // against a maxmoney of 1000 are skipped, while 1200 is counted. getdata
                    // applies the same rule, so change both together. An empty value in either
                    // column makes Convert.ToDecimal throw.
                    if (contracttype_id == "3" && Convert.ToDecimal(dt.Rows[i]["arrearage_money"].ToString().Trim()) < Convert.ToDecimal(dt.Rows[i]["maxmoney"].ToString().Trim()))
                    {

                    }
                    else
                        total += 1;
                    i++;
                }
                return total;
            }
        }

        //显示合同详细信息
        private void showcontract()
        {
            int contractid;
            // A non-numeric contractid becomes 0, and the number goes into the query unquoted.
            int.TryParse(Request.Params["contractid"].ToString(), out contractid);
            string contracttypeid = Request.Params["contracttypeid"].ToString();
            string sql = "select  a.contract_no,a.tip_date, a.contract_validate,c.contracttype_name,a.contract_text from contract as a , contracttype as c  where c.contracttype_id=a.contracttype_id  and a.contract_id=" + contractid;
            
            try
            {
                DataTable dt = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];

                if (dt.Rows.Count > 0)
                {
                    // Type 5 gets a one-off wording (remind two days before the deadline
                    // tip_date). All other types get a monthly wording (remind two days before day
                    // tip_date of each month).
                    string tip = "设置期限为" + dt.Rows[0]["tip_date"].ToString().Trim() + "的前两天提醒";
                    if (contracttypeid != "5")
                    {
                        tip = "每月" + dt.Rows[0]["tip_date"].ToString().Trim() + "号的前两天提醒";
                    }
                    // The contract's text fields are escaped with JavaScriptStringEncode for the
                    // single-quoted literal. activedate keeps only the part of contract_validate
                    // before the first space, dropping the time.
                    string resultstr = "{flag:'true',contractnum:'" + HttpUtility.JavaScriptStringEncode(dt.Rows[0]["contract_no"].ToString()) + "',contracttext:'" + HttpUtility.JavaScriptStringEncode(dt.Rows[0]["contract_text"].ToString()) + "',contracttype:'" + HttpUtility.JavaScriptStringEncode(dt.Rows[0]["contracttype_name"].ToString()) + "',tip:'" + tip + "',activedate:'" + dt.Rows[0]["contract_validate"].ToString().Split(' ')[0] + "'}";
                    Response.Write(resultstr);
                }
                else {
                    Response.Write("{flag:'false'}");
                }

            }
            catch
            {
                // Any failure, such as a query error, gives the same reply as a missing contract,
                // so the caller can't tell them apart.
                Response.Write("{flag:'false'}");
            }
        }
        

        //按客户名称查找
        private void lookupbycustom()
        {
            // Quotes are escaped for two levels, because the condition ends up inside the quoted
            // subsql literal of p_page_split. A name a'b becomes a''''b, reads as a''b inside that
            // literal, and becomes a'b in the final LIKE pattern. The pattern's own quotes are
            // doubled for the same reason.
            getdata(" custom_name like ''%" + Request.QueryString["customname"].ToString().Trim().Replace("'", "''''") +"%''" );
        }


        //获取到期合同
        private void gettipdatainfo()
        {

            // Uses the same under-three-days window as getmoneytipcount.
            getdata(" datediff(day,getdate(),cast(tipdate as datetime))<3;");
            
        }


        //获取数据
        private void getdata(string condition)
        {
            // The condition is joined to arrears above zero with AND and must use doubled quotes,
            // since the whole select is placed in a quoted literal for p_page_split. The computed
            // days column counts from today to tipdate and is negative once tipdate has passed.
            Response.ContentType = "text/XML";
            //客户id,客户名称,客户经理,欠款金额,联系电话,合同id,提醒日期，合同类型,限额
            string subsql = "select custom_id,custom_name,oldmanagerid,arrearage_money,custom_tele,contract_id,tipdate,contracttype_id,maxmoney,(datediff(day,getdate(),cast(tipdate as datetime))) as days from dbo.v_tipdatedata where arrearage_money>0 and " + condition;
            string page = Request.Params["page"].ToString();
            string rows = Request.Params["rows"].ToString();
            // As in ReportData, table 1 of the result holds the page rows and the first cell of
            // table 2 holds the total record count.
            string sql = "exec p_page_split '" + subsql + "','" + page.Replace("'", "''") + "','" + rows.Replace("'", "''") + "'";
            DataSet ds = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql);
            DataTable dt = ds.Tables[1];
            string resultxml;
            if (dt.Rows.Count == 0)
            {
                // Empty-page placeholder with 9 cells, matching the 9 cells of a data row.
                Response.Write("<?xml version=\"1.0\" encoding=\"UTF-8\"?><rows><row id=\"0\"><cell>0</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell><cell>无数据</cell></row></rows>");
            }
            else
            {
                resultxml = "<?xml version=\"1.0\" encoding=\"UTF-8\"?> ";
                resultxml = resultxml + "<rows><page>" + page + "</page><total>";
                resultxml = resultxml + Dictionary.getpage(Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()), Convert.ToInt32(rows)) + "</total><records>";
                resultxml = resultxml + ds.Tables[2].Rows[0][0].ToString() + "</records>";
                int i = 0;
                while (i < dt.Rows.Count)
                {
                    // A shown row lists custom_id, contracttype_id and contract_id, then name,
                    // arrears, phone, tipdate, limit and days. tipdate is taken as eight digits
                    // like YYYYMMDD, and the two Insert calls turn it into YYYY-MM-DD; the second
                    // index counts the dash already added.
                    string contracttype_id = dt.Rows[i]["contracttype_id"].ToString().Trim();
                    // Skipped type 3 rows still count in records and total from p_page_split. A
                    // page can therefore show fewer rows than requested, or none if every row on
                    // it is skipped.
                    if (contracttype_id == "3" && Convert.ToDecimal(dt.Rows[i]["arrearage_money"].ToString().Trim()) < Convert.ToDecimal(dt.Rows[i]["maxmoney"].ToString().Trim())) 
                    { 
                        
                    }
                    else
                    resultxml = resultxml + "<row id=\"" + dt.Rows[i]["custom_id"].ToString() + "\">" +
                            "<cell>" + dt.Rows[i]["custom_id"].ToString() + "</cell>" +
                            "<cell>" + dt.Rows[i]["contracttype_id"].ToString() + "</cell>" +
                            "<cell>" + dt.Rows[i]["contract_id"].ToString() + "</cell>" +
                            "<cell>" + SecurityElement.Escape(dt.Rows[i]["custom_name"].ToString()) + "</cell>" +
                            "<cell>" + Dictionary.Precision(dt.Rows[i]["arrearage_money"].ToString()) + "</cell>" +
                            "<cell>" + SecurityElement.Escape(dt.Rows[i]["custom_tele"].ToString()) + "</cell>" +
                            "<cell>" + dt.Rows[i]["tipdate"].ToString().Insert(4,"-").Insert(7,"-") + "</cell>" +
                            "<cell>" + Dictionary.Precision(dt.Rows[i]["maxmoney"].ToString()) + "</cell>" +
                            "<cell>" + dt.Rows[i]["days"].ToString() + "</cell>" +
                            "</row>";
                    i++;
                }

                resultxml = resultxml + "</rows>";
                Response.Write(resultxml);

            }
        }

    }
}
