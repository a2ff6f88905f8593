/*
 * Serves two report actions chosen by the action parameter and writes the shared result field as
 * the response. For "manager", getreportlist runs the p_salereport procedure through the
 * p_page_split paging procedure and turns the returned page into a rows/page/total/records XML
 * grid. It also adds a footer row that totals eleven money and weight columns. For "customlevel",
 * customlevel re-rates every active customer by calling p_getcustomerlevel with the level weight
 * list and returns a result/returnval text object. Both helpers store their output in the same
 * result field and return it.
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
using System.Xml;
using DBUnitity;

namespace BRAVONIA.application
{
    public partial class salereport : System.Web.UI.Page
    {
        /// <summary>
        /// Holds the response body. It stays empty for any unknown action, so the page then writes
        /// an empty body.
        /// </summary>
        private string result = string.Empty;

        protected void Page_Load(object sender, EventArgs e)
        {
            string _action = Convert.ToString(Request.Params["action"]);
            // A missing action parameter is null and falls to the default case.
            switch (_action)
            {
                case "manager":
                    // The manager action needs the date, rows and page parameters; a missing one
                    // throws on ToString.
                    result = getreportlist(Request.Params["date"].ToString(), Request.Params["rows"].ToString(), Request.Params["page"].ToString());
                    break;
                case "customlevel":
                    result = customlevel();
                    break;
                default:
                    break;
            }
            // The content type is set to XML for every action, including customlevel.
            Response.ContentType = "text/xml";
            Response.Write(result);
        }

        //单引号转义
        private string sqlvalue(string value)
        {
            // Doubles single quotes so the value can be wrapped in a SQL string literal; a'b
            // becomes a''b.
            return value.Replace("'", "''");
        }

        private string getreportlist(string date, string row, string pageindex)
        {
            string _strSql = string.Empty;
            // The date is escaped twice because this inner statement is quoted again as the first
            // argument of p_page_split. Trace for a'b: two passes give a''''b, and the inner text
            // reads exec p_salereport ''a''''b''. Once the outer literal is parsed, the call sees
            // 'a''b', which is a'b.
            _strSql = "exec p_salereport ''" + sqlvalue(sqlvalue(date)) + "''";
            // The page index and row count pass through Convert.ToInt32, so non-numeric values
            // throw FormatException before any SQL runs.
            string _strPage = "exec p_page_split '" + _strSql + "','" + System.Convert.ToInt32(pageindex).ToString() + "','" + System.Convert.ToInt32(row).ToString() + "'";
            DataSet _result = new DBConn().getDataSet(_strPage);
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement xmlRows = xmlDoc.CreateElement("rows");

            // In the DataSet from p_page_split, table 1 holds the rows of this page and the first
            // cell of table 2 holds the total record count. With no rows, only an empty rows
            // element is written, with no page, total or records.
            if (_result.Tables[1].Rows.Count > 0)
            {
                XmlElement xmlPage = xmlDoc.CreateElement("page");
                xmlPage.InnerText = pageindex;
                xmlRows.AppendChild(xmlPage);

                XmlElement xmlTotal = xmlDoc.CreateElement("total");
                // Total pages is the record count divided by rows per page, rounded up. For
                // example, 45 records at 20 rows leave remainder 5, so 45/20+1 gives 3 pages,
                // while 40 records give exactly 2. A rows value of 0 throws DivideByZeroException.
                xmlTotal.InnerText = ((System.Convert.ToInt32(_result.Tables[2].Rows[0][0].ToString())) % (System.Convert.ToInt32(row)) > 0 ? ((System.Convert.ToInt32(_result.Tables[2].Rows[0][0].ToString())) / (System.Convert.ToInt32(row)) + 1).ToString() : ((System.Convert.ToInt32(_result.Tables[2].Rows[0][0].ToString())) / (System.Convert.ToInt32(row))).ToString());
                xmlRows.AppendChild(xmlTotal);

                XmlElement xmlRecords = xmlDoc.CreateElement("records");
                xmlRecords.InnerText = _result.Tables[2].Rows[0][0].ToString();
                xmlRows.AppendChild(xmlRecords);

                // Running totals for the footer row. The numbering does not follow column order,
                // so each sum must stay paired with the same column name in both switches below.
                double sum1 = 0;
                double sum2 = 0;
                double sum3 = 0;
                double sum4 = 0;
                double sum5 = 0;
                double sum6 = 0;
                double sum7 = 0;
                double sum8 = 0;
                double sum9 = 0;
                double sum10 = 0;
                double sum11 = 0;
                foreach (DataRow row_0 in _result.Tables[1].Rows)
                {
                    XmlElement _rowtype = xmlDoc.CreateElement("row");
                    // Each grid row is keyed by manager_id, so table 1 must contain that column.
                    _rowtype.SetAttribute("id", row_0["manager_id"].ToString());

                    // Cells are emitted in the procedure's column order, so the client's column
                    // layout depends on that order.
                    foreach (DataColumn column in _result.Tables[1].Columns)
                    {
                        XmlElement _celltype = xmlDoc.CreateElement("cell");
                        string _value = string.Empty;
                        switch (column.ColumnName)
                        {
                            case "year_arrears":
                                sum1 = sum1 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "lastmonth_arrears":
                                sum2 = sum2 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "thismonth_weight":
                                sum7 = sum7 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "year_weight":
                                sum8 = sum8 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "thismonth_balance":
                                sum5 = sum5 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "thismonth_payment":
                                sum4 = sum4 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "thismonth_arrears":
                                sum3 = sum3 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "lastmonth_balance":
                                sum6 = sum6 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "year_balance":
                                sum9 = sum9 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "lastmonth_payment":
                                sum10 = sum10 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                            case "year_payment":
                                sum11 = sum11 + System.Convert.ToDouble(row_0[column.ColumnName].ToString());
                                _value = Dictionary.Precision(row_0[column.ColumnName].ToString());
                                break;
                        }
                        // Columns not listed in the switch, and any value that
                        // Dictionary.Precision returns as empty, fall back to the raw cell text.
                        if (_value == string.Empty)
                        {
                            _value = row_0[column.ColumnName].ToString();
                        }
                        _celltype.InnerText = _value;

                        // The rowstat column, compared case-insensitively, is read but left out of
                        // the output. The footer applies the same rule, so data rows and the
                        // footer have the same cell count.
                        if (column.ColumnName.ToLower() != "rowstat")
                        {
                            _rowtype.AppendChild(_celltype);
                        }
                    }
                    xmlRows.AppendChild(_rowtype);
                }

                //列计数
                XmlElement _rowtype_1 = xmlDoc.CreateElement("row");
                // The footer row gets the fixed id -1 to set it apart from the manager rows.
                _rowtype_1.SetAttribute("id", "-1");
                foreach (DataColumn column in _result.Tables[1].Columns)
                {
                    XmlElement _celltype = xmlDoc.CreateElement("cell");
                    switch (column.ColumnName)
                    {
                        case "year_arrears":
                            _celltype.InnerText = Dictionary.Precision(sum1.ToString());
                            break;
                        case "lastmonth_arrears":
                            _celltype.InnerText = Dictionary.Precision(sum2.ToString());
                            break;
                        case "thismonth_weight":
                            _celltype.InnerText = Dictionary.Precision(sum7.ToString());
                            break;
                        case "year_weight":
                            _celltype.InnerText = Dictionary.Precision(sum8.ToString());
                            break;
                        case "thismonth_balance":
                            _celltype.InnerText = Dictionary.Precision(sum5.ToString());
                            break;
                        case "thismonth_payment":
                            _celltype.InnerText = Dictionary.Precision(sum4.ToString());
                            break;
                        case "thismonth_arrears":
                            _celltype.InnerText = Dictionary.Precision(sum3.ToString());
                            break;
                        case "lastmonth_balance":
                            _celltype.InnerText = Dictionary.Precision(sum6.ToString());
                            break;
                        case "year_balance":
                            _celltype.InnerText = Dictionary.Precision(sum9.ToString());
                            break;
                        case "lastmonth_payment":
                            _celltype.InnerText = Dictionary.Precision(sum10.ToString());
                            break;
                        case "year_payment":
                            _celltype.InnerText = Dictionary.Precision(sum11.ToString());
                            break;
                        default:
                            // Every column without a total gets the "合计" label, not only the first
                            // one.
                            _celltype.InnerText = "合计";
                            break;
                    }
                    if (column.ColumnName.ToLower() != "rowstat")
                    {
                        _rowtype_1.AppendChild(_celltype);
                    }
                }
                xmlRows.AppendChild(_rowtype_1);
            }

            xmlDoc.AppendChild(xmlRows);

            // The XML declaration is prepended as text because no declaration node was added to
            // xmlDoc. The value is also kept in the result field that Page_Load writes.
            result = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            result += xmlDoc.InnerXml;
            return result;
        }

        //客户评级
        private string customlevel()
        {
            try
            {
                //获取客户编号
                string _strSql = "select custom_id from Custom where custom_delete != -1";
                // Customers whose custom_delete is -1 are skipped; every other customer is
                // re-rated.
                DataTable _dtCustom = new DBConn().getDataSet(_strSql).Tables[0];
                //获取级别
                _strSql = "select f_id,f_weight from Level where f_delete !=-1 order by f_weight desc";
                // Levels are ordered by descending f_weight, so the list passed to the procedure
                // starts with the heaviest weight.
                DataTable _dtLevel = new DBConn().getDataSet(_strSql).Tables[0];
                string _strweight = string.Empty;
                foreach (DataRow _dr in _dtLevel.Rows)
                {
                    if (_strweight!=string.Empty)
                    {
                        _strweight += ",";
                    }
                    // Builds id/weight pairs joined by commas. For example, level 3 with weight 90
                    // and level 5 with weight 60 give 3/90,5/60. With no levels the string stays
                    // empty and is still passed.
                    _strweight = _strweight + _dr["f_id"].ToString() + "/" + _dr["f_weight"].ToString();
                }
                foreach (DataRow _dr in _dtCustom.Rows)
                {
                    // The last two arguments give the procedure the pair separator ',' and the
                    // id/weight separator '/' used to build _strweight. One database call is made
                    // per customer, and its returned count is not checked.
                    _strSql = "exec p_getcustomerlevel '" + sqlvalue(_dr[0].ToString()) + "','" + sqlvalue(_strweight) + "',',','/'";
                    int _result = new DBConn().Update(_strSql);
                }
                // Success is reported only after every customer call has returned.
                result = "{result :\"1\",returnval :\"评级成功\"}";
            }
            catch (Exception _e)
            {
                // Any exception stops the loop, so customers after the failing one are not
                // processed. The exception message is sent back in returnval.
                result = "{result :\"-1\",returnval :\"" + _e.Message.ToString() + "\"}";
            }
            return result;
        }
    }
}
