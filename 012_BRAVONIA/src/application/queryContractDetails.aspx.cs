/*
 * Returns one page of contract details as grid XML, filtered by customer name, contract type name
 * and a contract_date range from the query string. Page_Load builds a join of Custom, Contract and
 * ContractType, picks exactly one WHERE clause from the filters given, and passes the statement to
 * getdata. getdata runs it through p_page_split and writes the rows. User values have quotes
 * quadrupled and SQL literals are written as '', because the whole statement is sent as a quoted
 * argument to the procedure.
 */
using System;
using System.Data;
using System.Security;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace BRAVONIA.application
{
    /// <summary>
    /// 合同完成额度明确信息
    /// </summary>
    public class queryContractDetails : System.Web.UI.Page
    {
        /// <summary>
        /// 页面加载
        /// </summary>
        /// <param name="sender">参数1</param>
        /// <param name="e">参数2</param>
        protected void Page_Load(object sender, EventArgs e)
        {
            // customname getall lists every contract; otherwise an empty value means no name
            // filter.
            string customname = Request.QueryString["customname"].ToString().Trim().Replace("'", "''''");
            string sqlwhere = "SELECT Contract.contract_no, Custom.custom_name, Contract.contract_text,"
                    + "ContractType.contracttype_name, Contract.tip_date, Contract.contract_validate, Contract.contract_date "
                    + "FROM Custom INNER JOIN Contract ON Custom.custom_id =Contract.custom_id INNER JOIN "
                    + "ContractType ON Contract.contracttype_id = ContractType.contracttype_id  ";
            if (customname == "getall")
            {
                getdata(sqlwhere + "ORDER BY Contract.contract_no");
            }
            else
            {
                // productname is compared with contracttype_name; the value 全部 means no type
                // filter.
                string productname = Request.QueryString["productname"].ToString().Trim().Replace("'", "''''");
                string startdate = Request.QueryString["startdate"].ToString().Replace("'", "''''");
                string enddate = Request.QueryString["enddate"].ToString().Replace("'", "''''");
                // The five checks below are mutually exclusive and cover every case, so each
                // request makes one getdata call; e.g. an empty name, a start date and productname
                // 全部 runs only the date-range query.
                string condition;
                if (customname == "" && startdate != "")
                {
                    if (productname != "全部")
                    {
                        // enddate is used only when startdate is set; BETWEEN includes both ends.
                        condition = sqlwhere + "WHERE ContractType.contracttype_name=''" + productname + "'' AND Contract.contract_date "
                            + " BETWEEN ''" + startdate + "'' and ''" + enddate + "'' ORDER BY Contract.contract_no";
                        getdata(condition);
                    }
                    else
                    {
                        condition = sqlwhere + "WHERE   Contract.contract_date "
                            + " BETWEEN ''" + startdate + "'' and ''" + enddate + "'' ORDER BY Contract.contract_no";
                        getdata(condition);
                    }

                }
                if (customname == "" && startdate == "" && productname != "全部")
                {
                    condition = sqlwhere + "WHERE  ContractType.contracttype_name=''" + productname + "'' ORDER BY Contract.contract_no";
                    getdata(condition);
                }
                if (customname == "" && productname == "全部" && startdate == "")
                {
                    getdata(sqlwhere + "ORDER BY Contract.contract_no");
                }
                if (startdate != "" && customname != "")
                {
                    if (productname != "全部")
                    {
                        // custom_name matches any name containing the given text.
                        condition = sqlwhere + "WHERE Custom.custom_name like ''%" + customname + "%''"
                            + " and ContractType.contracttype_name=''" + productname + "''"
                            + " AND Contract.contract_date "
                            + " BETWEEN ''" + startdate + "'' and ''" + enddate + "'' ORDER BY Contract.contract_no";
                        getdata(condition);
                    }
                    else
                    {
                        condition = sqlwhere + "WHERE Custom.custom_name like ''%" + customname + "%''"
                            + " AND Contract.contract_date "
                            + " BETWEEN ''" + startdate + "'' and ''" + enddate + "'' ORDER BY Contract.contract_no";
                        getdata(condition);
                    }
                }
                if (startdate == "" && customname != "")
                {
                    if (productname != "全部")
                    {
                        condition = sqlwhere + "WHERE Custom.custom_name like ''%" + customname + "%''"
                            + " and ContractType.contracttype_name=''" + productname + "''"
                            + " ORDER BY Contract.contract_no";
                        getdata(condition);
                    }
                    else
                    {
                        condition = sqlwhere + "WHERE Custom.custom_name like ''%" + customname + "%'' ORDER BY Contract.contract_no";
                        getdata(condition);
                    }
                }
            }
        }

        /// <summary>
        /// 获取数据
        /// </summary>
        /// <param name="sql">参数</param>
        private void getdata(string sql)
        {
            string xml = string.Empty;
            Response.ContentType = "text/XML";
            xml = "<?xml version=\"1.0\" encoding=\"UTF-8\"?> ";
            int index = 0;
            string pageindex = Request.Params["page"].ToString();
            string pagecount = Request.Params["rows"].ToString();

            // Same p_page_split call as the contract list: table 1 gives the page rows, table 2
            // the total count.
            string sqlstr = "exec p_page_split '" + sql + "','" + pageindex.Replace("'", "''") + "','" + pagecount.Replace("'", "''") + "'";
            DataSet ds = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sqlstr);
            DataTable rows = ds.Tables[1];
            if (rows.Rows.Count == 0)
            {
                // The placeholder row carries 8 cells, as many as a data row.
                Response.Write("<?xml version=\"1.0\" encoding=\"UTF-8\"?>"
                + "<rows><row><cell>0</cell>"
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
                xml = xml + "<rows>"
                    + "<page>" + pageindex + "</page>"
                    + "<total>" + Dictionary.getpage(System.Convert.ToInt32(ds.Tables[2].Rows[0][0].ToString()), System.Convert.ToInt32(pagecount)) + "</total>"
                    + "<records>" + ds.Tables[2].Rows[0][0].ToString() + "</records>";
                while (index < rows.Rows.Count)
                {
                    // Row ids are 1-based positions within the returned page, not database keys,
                    // so they restart on every page.
                    xml = xml + "<row id=\"" + (index + 1).ToString().Trim() + "\">";
                    xml = xml + "<cell></cell>";
                    // Columns are read by position in SELECT order: contract_no, custom_name,
                    // contract_text, contracttype_name, tip_date, contract_validate,
                    // contract_date; the text columns are escaped for XML.
                    xml = xml + "<cell>" + SecurityElement.Escape(rows.Rows[index][0].ToString().Trim()) + "</cell>";
                    xml = xml + "<cell>" + SecurityElement.Escape(rows.Rows[index][1].ToString().Trim()) + "</cell>";
                    xml = xml + "<cell>" + SecurityElement.Escape(rows.Rows[index][2].ToString().Trim()) + "</cell>";
                    xml = xml + "<cell>" + SecurityElement.Escape(rows.Rows[index][3].ToString().Trim()) + "</cell>";
                    // Only the type name 限期合同 shows tip_date as a deadline; every other type shows
                    // it as a monthly day.
                    string str = "设置期限为" + rows.Rows[index][4].ToString().Trim() + "的前两天提醒";
                    if (rows.Rows[index][3].ToString().Trim() != "限期合同")
                    {
                        str = "每月" + rows.Rows[index][4].ToString().Trim() + "号的前两天提醒";
                    }
                    xml = xml + "<cell>" + str + "</cell>";
                    xml = xml + "<cell>" + convertdate(rows.Rows[index][5].ToString().Trim()) + "</cell>";
                    xml = xml + "<cell>" + convertdate(rows.Rows[index][6].ToString().Trim()) + "</cell>";

                    xml = xml + "</row>";
                    index++;
                }
                xml = xml + "</rows>";
                Response.Write(xml);
            }
        }

        /// <summary>
        /// 时间转化
        /// </summary>
        /// <param name="datestr">参数</param>
        /// <returns>返回字符类型值</returns>
        private string convertdate(string datestr)
        {
            // Culture-dependent parse, output yyyy-MM-dd; an empty value throws FormatException.
            return Convert.ToDateTime(datestr).ToString("yyyy-MM-dd");
        }
    }

}
