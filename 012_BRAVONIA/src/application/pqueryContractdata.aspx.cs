/*
 * Answers a contract search with contract rows written as JavaScript object text. Page_Load reads
 * the customer-name, contract-type and date-range query parameters and escapes them with sqlvalue.
 * It then appends exactly one matching WHERE clause to a fixed three-table join. getdata runs that
 * SQL and writes either a false flag or every row as fields data1 to data7, using convertdate for
 * the two date columns.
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
using System.Data.SqlClient;
using DBUnitity;

namespace BRAVONIA.application
{
    public partial class pqueryContractdata : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            //模糊查询
            string _liquidatedname = sqlvalue(Request.QueryString["customname"].ToString().Trim());
            // getdata reads the columns of this SELECT by position: 0 contract number, 1 customer
            // name, 2 text, 3 type name, 4 tip_date, 5 validity, 6 contract date. The trailing
            // space lets each branch append its clause directly.
            string sqlText = @"SELECT Contract.contract_no, Custom.custom_name, Contract.contract_text,ContractType.contracttype_name, Contract.tip_date, Contract.contract_validate, Contract.contract_date FROM Custom INNER JOIN Contract ON Custom.custom_id =Contract.custom_id INNER JOIN ContractType ON Contract.contracttype_id = ContractType.contracttype_id  ";

            if (_liquidatedname == "getall")
            {
                getdata(sqlText + "ORDER BY Contract.contract_no");
            }
            else
            {
                string _productname = sqlvalue(Request.QueryString["productname"].ToString().Trim());

                string _start = sqlvalue(Request.QueryString["startdate"].ToString());
                string _end = sqlvalue(Request.QueryString["enddate"].ToString());
                string _sqlText;
                // The branches are arranged so that exactly one getdata call runs. With an empty
                // name they cover a date range, a type only, or no filter, and the else branch
                // below acts only when a name was given. The end date is used only when a start
                // date is given. The type value "全部" means no type filter.
                if (_liquidatedname == "" && _start != "")
                {
                    if (_productname != "全部")
                    {
                        _sqlText = sqlText + "WHERE ContractType.contracttype_name='" + _productname + "' AND Contract.contract_date  BETWEEN '" + _start + "' and '" + _end + "' ORDER BY Contract.contract_no";
                        getdata(_sqlText);
                    }
                    else
                    {
                        _sqlText = sqlText + "WHERE   Contract.contract_date  BETWEEN '" + _start + "' and '" + _end + "' ORDER BY Contract.contract_no";
                        getdata(_sqlText);
                    }
                }
                if (_liquidatedname == "" && _start == "" && _productname != "全部")
                {
                    _sqlText = sqlText + "WHERE  ContractType.contracttype_name='" + _productname + "' ORDER BY Contract.contract_no";
                    getdata(_sqlText);
                }
                // When this test fails, the else branch is still entered for the empty-name cases
                // handled above. Both of its inner tests need a non-empty name, so no query runs
                // twice.
                if (_liquidatedname == "" && _productname == "全部" && _start == "")
                {
                    getdata(sqlText + "ORDER BY Contract.contract_no");
                }
                //模糊查询及时间范围
                else
                {
                    if (_start != "" && _liquidatedname != "")
                    {
                        if (_productname != "全部")
                        {
                            // The name is matched anywhere inside custom_name through LIKE with %
                            // on both sides, combined here with the type and the date range.
                            _sqlText = sqlText + "WHERE Custom.custom_name like '%" + _liquidatedname + "%' and ContractType.contracttype_name='" + _productname + "' AND Contract.contract_date  BETWEEN '" + _start + "' and '" + _end + "' ORDER BY Contract.contract_no";
                            getdata(_sqlText);
                        }
                        else
                        {
                            _sqlText = sqlText + "WHERE Custom.custom_name like '%" + _liquidatedname + "%' AND Contract.contract_date  BETWEEN '" + _start + "' and '" + _end + "' ORDER BY Contract.contract_no";
                            getdata(_sqlText);
                        }
                    }

                    //模糊查询
                    if (_start == "" && _liquidatedname != "")
                    {
                        if (_productname != "全部")
                        {
                            _sqlText = sqlText + "WHERE Custom.custom_name like '%" + _liquidatedname + "%' and ContractType.contracttype_name='" + _productname + "' ORDER BY Contract.contract_no";
                            getdata(_sqlText);
                        }
                        else
                        {
                            _sqlText = sqlText + "WHERE Custom.custom_name like '%" + _liquidatedname + "%' ORDER BY Contract.contract_no";
                            getdata(_sqlText);
                        }
                    }

                }
            }
        }

        //单引号转义
        private string sqlvalue(string value)
        {
            // Doubling each single quote lets the value sit inside a '...' SQL literal. For
            // example, a'b becomes a''b.
            return value.Replace("'", "''");
        }

        //查询
        private void getdata(string sql)
        {
            // The output is JavaScript object text with unquoted keys, built by string
            // concatenation and written straight to the response.
            string param = "{flag:\"true\",returnval:[";
            int i = 0;
            System.Data.DataTable dt = DBUnitity.SQLHelper.Query(SQLHelper.txtConnectionString, sql).Tables[0];
            if (dt.Rows.Count == 0)
            {
                // When no rows match, only a false flag is written, with no returnval array.
                Response.Write("{flag:'false'}");
            }
            else
            {
                while (i < dt.Rows.Count)
                {
                    //取得查询结果集    
                    param += "{data1:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][0].ToString().Trim()) + "\","; //合同编号
                    param += "data2:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][1].ToString().Trim()) + "\","; //客户名称
                    param += "data3:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][2].ToString().Trim()) + "\","; //合同内容
                    param += "data4:\"" + HttpUtility.JavaScriptStringEncode(dt.Rows[i][3].ToString().Trim()) + "\","; //合同类别

                    // tip_date is shown as stored. For the "限期合同" type the text names it as the
                    // term and places the reminder two days before it. For every other type it
                    // becomes a monthly reminder two days before that day number.
                    string tip = "期限为" + dt.Rows[i][4].ToString().Trim() + "，提前两天提醒";
                    if (dt.Rows[i][3].ToString().Trim() != "限期合同")
                    {
                        tip = "每月" + dt.Rows[i][4].ToString().Trim() + "号的前两天提醒";
                    }

                    param += "data5:\"" + tip + "\","; //提醒时间
                    // convertdate throws if the validity or contract date is null or cannot be
                    // parsed, because DBNull turns into an empty string, which is not a date.
                    param += "data6:\"" + convertdate(dt.Rows[i][5].ToString().Trim()) + "\","; //合同有效期
                    param += "data7:\"" + convertdate(dt.Rows[i][6].ToString().Trim()) + "\"";  //合同生成时间
                    param += "},";
                    i++;

                }
                // Every row object ends with a comma, so the last one is trimmed before the array
                // and the object are closed. With two rows the text becomes
                // {flag:"true",returnval:[{...},{...}]}.
                param = param.TrimEnd(',');
                param += "]}";
                Response.Write(param);
            }
        }
        //时间格式化
        private string convertdate(string datestr)
        {
            // Parsing uses the server's current culture. The output is always zero-padded
            // year-month-day, and any time part is dropped.
            return Convert.ToDateTime(datestr).ToString("yyyy-MM-dd");
        }
    }
}
