/*
 * Answers print-template requests with report data drawn from SQL Server, written as a
 * JavaScript-style object literal. Page_Load reads the "action" request parameter, sends it to one
 * get* method, and writes whatever string ends up in the shared result field back with a text/xml
 * content type. Each get* method builds its SQL from request values passed through SqlText,
 * SqlNumber or SqlNumberList, runs it, and builds its output in the result field, then returns
 * that same string. Every payload has a result flag, a type, a title, a column count and
 * returnval: either a no-data message or an array whose first entry holds the column labels,
 * followed by one entry per row.
 */
namespace BRAVONIA.application
{
    using System;
    using System.Data;
    using System.Globalization;
    using System.Web;
    using System.Web.UI;

    public class printtemplate : Page
    {
        /// <summary>
        /// Shared output buffer. Each get* method overwrites it from the start. It stays empty when
        /// the action matches no branch, so the response body is then empty.
        /// </summary>
        private string result = string.Empty;

        /// <summary>
        /// Runs one report per request. Only the parameters its branch needs are read, and
        /// "saletask" is tested first. Any other action value writes an empty body.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            string actionParam = base.Request.Params["action"].ToString();
            string action = actionParam;
            if (action != null)
            {
                string schemaName;
                if (!(action == "saletask"))
                {
                    if (action == "salereport")
                    {
                        schemaName = this.getsalereport(base.Request.Params["date"].ToString());
                        this.result = schemaName;
                    }
                    else if (action == "dailydeliver")
                    {
                        schemaName = this.getdailydeliver(base.Request.Params["begin"].ToString(), base.Request.Params["end"].ToString(), base.Request.Params["kb"].ToString(), base.Request.Params["workshop"].ToString(), base.Request.Params["pricelist"].ToString(), base.Request.Params["price"].ToString());
                        this.result = schemaName;
                    }
                    else if (action == "saledailyreport")
                    {
                        schemaName = this.getsaledailyreport(base.Request.Params["strdate"].ToString());
                        this.result = schemaName;
                    }
                    else if (action == "salesendout")
                    {
                        schemaName = this.getsendout(base.Request.Params["deliverid"].ToString());
                        this.result = schemaName;
                    }
                    else if (action == "custom")
                    {
                        schemaName = this.getcustom(base.Request.Params["managerid"].ToString(), base.Request.Params["cityid"].ToString());
                        this.result = schemaName;
                    }
                }
                else
                {
                    schemaName = this.gettask(base.Request.Params["tid"].ToString());
                    this.result = schemaName;
                }
            }
            // Response.End stops the page at this point, so the written string is the whole
            // response body.
            base.Response.ContentType = "text/xml";
            base.Response.Write(this.result);
            base.Response.End();
        }

        /// <summary>
        /// Doubles each single quote so that the value stays inside a quoted SQL literal. For
        /// example, O'Neil becomes O''Neil. Null passes through as null.
        /// </summary>
        private static string SqlText(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// Puts a value into SQL only as an invariant-culture decimal. For example, " 1,234.50 "
        /// becomes "1234.50", because decimal keeps the scale it was given. Anything unparsable,
        /// including null or an empty string, becomes "0".
        /// </summary>
        private static string SqlNumber(string value)
        {
            decimal number;
            if (decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, out number))
            {
                return number.ToString(CultureInfo.InvariantCulture);
            }
            return "0";
        }

        /// <summary>
        /// Normalises a comma-separated id list for use in an IN clause. Each item is trimmed and
        /// passed through SqlNumber, so "3, 5,x" becomes "3,5,0". Null or an empty string yields
        /// "0".
        /// </summary>
        private static string SqlNumberList(string value)
        {
            string[] parts = (value ?? string.Empty).Split(new char[] { ',' });
            for (int i = 0; i < parts.Length; i++)
            {
                parts[i] = SqlNumber(parts[i].Trim());
            }
            return string.Join(",", parts);
        }

        /// <summary>
        /// Customer list for one manager, optionally limited to a set of cities. The result holds
        /// the 11 selected columns in query order.
        /// </summary>
        private string getcustom(string mid, string cid)
        {
            string sql = "select custom_no,custom_name,f_Pname,f_Cname,custom_moblie,custom_tele,custom_fax,custom_contactor,custom_address,custom_busaddress,custom_mailaddress from v_customerinfo where manager_id = '" + SqlText(mid) + "' ";
            // A cid of "-1" means all cities. Any other value is treated as a comma list of city
            // ids.
            if (cid != "-1")
            {
                sql = sql + "and custom_city in (" + SqlNumberList(cid) + ")";
            }
            DataTable table = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
            // With no rows, returnval is a plain message string and not an array, so the caller
            // tells the two shapes apart by result "0" or "1".
            if (table.Rows.Count == 0)
            {
                this.result = "{result:\"0\",type:\"custom\",title:\"客户档案\",cols:\"" + table.Columns.Count.ToString() + "\",returnval:'没有数据'}";
            }
            else
            {
                // cols is the raw column count here, 11, which matches the data0 to data10 labels
                // in the header entry.
                this.result = "{result:\"1\",type:\"custom\",title:\"客户档案\",cols:\"" + table.Columns.Count.ToString() + "\",returnval:[";
                // The header entry's labels are matched to data columns by position. A column
                // added to the select needs a label at the same index.
                this.result = this.result + "{'data0':'客户编号','data1':'客户姓名','data2':'省份','data3':'城市','data4':'手机','data5':'电话','data6':'传真','data7':'联系人','data8':'具体地址','data9':'公交地址','data10':'邮寄地址'},";
                foreach (DataRow row in table.Rows)
                {
                    this.result = this.result + "{";
                    for (int i = 0; i < table.Columns.Count; i++)
                    {
                        object current = this.result;
                        // Each cell becomes 'dataN':'text', with N being the column index, so keys
                        // run data0, data1 and onward in select order.
                        this.result = string.Concat(new object[] { current, "'data", i, "':'", row[i].ToString().Replace("'", "'"), "'," });
                    }
                    // Removes the comma left after the last cell. The cell text is closed by a
                    // quote, so only separator commas sit at the end.
                    this.result = this.result.TrimEnd(new char[] { ',' });
                    this.result = this.result + "},";
                }
                // Removes the comma after the last row object before the array is closed.
                this.result = this.result.TrimEnd(new char[] { ',' });
                this.result = this.result + "]}";
            }
            return this.result;
        }

        /// <summary>
        /// Task sheet for one task id. The first query returns the task lines. The second returns
        /// the task number and the name of the workshop linked to the task's first order detail, so
        /// both can go into the payload header.
        /// </summary>
        private string gettask(string tid)
        {
            string sql = string.Empty;
            sql = "select custom_no,product_name,product_color,product_size,task_number,product_saleprice,product_price,CASE WHEN order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,product_uses,remark,task_postprice, Replace(CONVERT(varchar, submitdate, 111),'/','-') as submitdate from v_task  where task_id=" + SqlNumber(tid);
            DataTable table = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
            // The nested isnull(min(...)) lookups take the lowest taskdetail, then its
            // orderdetail, then that detail's workshop id. When a level finds nothing it falls
            // back to 0, and the workshop name falls back to '-'.
            string listSql = "select task_no,(select isnull(min(f_name),'-') from workshop where f_id=(select isnull(min(product_workshop),0) from orderdetail where orderdetail_id=(select isnull(min(orderdetail_id),0) from taskdetail where task_id =" + SqlNumber(tid) + "))) as task_workshoper from tasklist where task_id=" + SqlNumber(tid);
            DataTable listTable = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, listSql).Tables[0];
            if (table.Rows.Count == 0)
            {
                this.result = "{result:\"0\",type:\"saletask\",title:\"任务单\",cols:\"" + table.Columns.Count.ToString() + "\",returnval:'没有数据'}";
            }
            else
            {
                // tno and twkp come from the first row of the second query. They are only read on
                // this branch, where the task query returned rows.
                this.result = "{result:\"1\",type:\"saletask\",tno:\"" + listTable.Rows[0]["task_no"].ToString() + "\",twkp:\"" + listTable.Rows[0]["task_workshoper"] + "\",title:\"任务单\",cols:\"" + table.Columns.Count.ToString() + "\",returnval:[";
                this.result = this.result + "{'data0':'客户编号','data1':'品名','data2':'颜色','data3':'规格','data4':'数量','data5':'卖价','data6':'生产价','data7':'KB','data8':'用途','data9':'备注','data10':'差价','data11':'交货'},";
                foreach (DataRow row in table.Rows)
                {
                    this.result = this.result + "{";
                    for (int i = 0; i < table.Columns.Count; i++)
                    {
                        // The last column is submitdate, formatted as yyyy-MM-dd by the SQL.
                        // Substring(5) drops the year and its dash, so yyyy-MM-dd prints as MM-dd
                        // under the '交货' label.
                        if (i == (table.Columns.Count - 1))
                        {
                            object current = this.result;
                            this.result = string.Concat(new object[] { current, "'data", i, "':'", row[i].ToString().Replace("'", "'").Substring(5), "'," });
                        }
                        else
                        {
                            object current = this.result;
                            this.result = string.Concat(new object[] { current, "'data", i, "':'", row[i].ToString().Replace("'", "'"), "'," });
                        }
                    }
                    this.result = this.result.TrimEnd(new char[] { ',' });
                    this.result = this.result + "},";
                }
                this.result = this.result.TrimEnd(new char[] { ',' });
                this.result = this.result + "]}";
            }
            return this.result;
        }

        /// <summary>
        /// Daily sales sheet for one date. There is one row per HistoryArrearage record that falls
        /// on that day, joined to its customer's name.
        /// </summary>
        private string getsaledailyreport(string date)
        {
            // _arrearage is the newest arrearage recorded before the date for the same customer
            // and manager, or 0 if there is none. payment sums that day's payments for the same
            // pair, falling back to ' ' when there are none.
            string sql = "select c.custom_name,weight,balance,isnull((select top 1 arrearage_money from HistoryArrearage b where recorddate < '" + SqlText(date) + "' and b.custom_id = a.custom_id and b.manager_id = a.manager_id order by recorddate desc),0) as _arrearage, (select isnull(sum (payment_money),' ')  from PayMent where payment_date='" + SqlText(date) + "' and custom_id=a.custom_id and manager_id =a.manager_id) as payment,arrearage_money from HistoryArrearage a, Custom c where datediff(day,recorddate,'" + SqlText(date) + "')=0 and c.custom_id = a.custom_id";
            DataTable table = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
            if (table.Rows.Count == 0)
            {
                this.result = "{result:\"0\",type:\"saledailyreport\",title:\"销售日报（" + date + "）\",cols:\"" + table.Columns.Count.ToString() + "\",returnval:'没有数据'}";
            }
            else
            {
                this.result = "{result:\"1\",type:\"saledailyreport\",title:\"销售日报（" + date + "）\",cols:\"" + table.Columns.Count.ToString() + "\",returnval:[";
                this.result = this.result + "{'data0':'客户姓名','data1':'原来欠款金额','data2':'数量','data3':'金额','data4':'回款金额','data5':'欠款','data6':'备注'},";
                foreach (DataRow row in table.Rows)
                {
                    this.result = this.result + "{";
                    for (int i = 0; i < table.Columns.Count; i++)
                    {
                        object current = this.result;
                        this.result = string.Concat(new object[] { current, "'data", i, "':'", row[i].ToString().Replace("'", "'"), "'," });
                    }
                    this.result = this.result.TrimEnd(new char[] { ',' });
                    this.result = this.result + "},";
                }
                this.result = this.result.TrimEnd(new char[] { ',' });
                this.result = this.result + "]}";
            }
            return this.result;
        }

        /// <summary>
        /// Monthly sales summary from the p_salereport procedure. Its first result column is left
        /// out of the output, and a totals row is appended after the data rows.
        /// </summary>
        private string getsalereport(string date)
        {
            // The procedure's columns are matched by name in the switch statements below. Renaming
            // one of them in the procedure would leave it out of the totals.
            string sql = "exec p_salereport '" + SqlText(date) + "'";
            DataTable table = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
            if (table.Rows.Count == 0)
            {
                this.result = "{result:\"0\",type:\"salereport\",title:\"销售汇总表（" + date + "）\",cols:\"" + (table.Columns.Count - 1).ToString() + "\",returnval:'没有数据'}";
            }
            else
            {
                // cols is one less than the column count because column 0 is skipped. Output key
                // dataN holds procedure column N+1.
                this.result = "{result:\"1\",type:\"salereport\",title:\"销售汇总表（" + date + "）\",cols:\"" + (table.Columns.Count - 1).ToString() + "\",returnval:[";
                this.result = this.result + "{'data0':'业务经理','data1':'年初余额','data2':'上月末欠款','data3':'本月数量','data4':'本月金额','data5':'本月回款','data6':'欠款','data7':'上月数量','data8':'累计数量','data9':'上月应收','data10':'应收款','data11':'上月回款','data12':'累计回款'},";
                // Running sums, one for each summed column, added over all data rows and printed
                // in the totals row.
                double yearArrears = 0.0;
                double lastMonthArrears = 0.0;
                double thisMonthArrears = 0.0;
                double thisMonthPayment = 0.0;
                double thisMonthBalance = 0.0;
                double lastMonthBalance = 0.0;
                double yearBalance = 0.0;
                double lastMonthPayment = 0.0;
                double yearPayment = 0.0;
                double thisMonthWeight = 0.0;
                double yearWeight = 0.0;
                foreach (DataRow row in table.Rows)
                {
                    this.result = this.result + "{";
                    // The loop runs over columns 1 to Count-1. The i+1 offset skips the first
                    // column while keeping the keys starting at data0.
                    for (int i = 0; i < (table.Columns.Count - 1); i++)
                    {
                        switch (table.Columns[i + 1].ColumnName)
                        {
                            case "year_arrears":
                                yearArrears += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "lastmonth_arrears":
                                lastMonthArrears += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "thismonth_weight":
                                thisMonthWeight += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "year_weight":
                                yearWeight += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "thismonth_balance":
                                thisMonthBalance += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "thismonth_payment":
                                thisMonthPayment += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "thismonth_arrears":
                                thisMonthArrears += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "lastmonth_balance":
                                lastMonthBalance += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "year_balance":
                                yearBalance += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "lastmonth_payment":
                                lastMonthPayment += Convert.ToDouble(row[i + 1].ToString());
                                break;
                            case "year_payment":
                                yearPayment += Convert.ToDouble(row[i + 1].ToString());
                                break;
                        }
                        object current = this.result;
                        // Every printed cell, summed or not, is passed through
                        // Dictionary.Precision before it is written.
                        this.result = string.Concat(new object[] { current, "'data", i, "':'", Dictionary.Precision(row[i + 1].ToString()).Replace("'", "'"), "'," });
                    }
                    this.result = this.result.TrimEnd(new char[] { ',' });
                    this.result = this.result + "},";
                }
                // Totals row. For example, thismonth_payment values of 100 and 250.5 in two rows
                // give Precision("350.5") in that column's slot.
                this.result = this.result + "{";
                for (int j = 0; j < (table.Columns.Count - 1); j++)
                {
                    string total;
                    // The same key order as the data rows is used, so each total lands under its
                    // column. manager_name carries the '合计' label.
                    switch (table.Columns[j + 1].ColumnName)
                    {
                        case "manager_name":
                            total = "合计";
                            break;
                        case "year_arrears":
                            total = Dictionary.Precision(yearArrears.ToString());
                            break;
                        case "lastmonth_arrears":
                            total = Dictionary.Precision(lastMonthArrears.ToString());
                            break;
                        case "thismonth_weight":
                            total = Dictionary.Precision(thisMonthWeight.ToString());
                            break;
                        case "year_weight":
                            total = Dictionary.Precision(yearWeight.ToString());
                            break;
                        case "thismonth_balance":
                            total = Dictionary.Precision(thisMonthBalance.ToString());
                            break;
                        case "thismonth_payment":
                            total = Dictionary.Precision(thisMonthPayment.ToString());
                            break;
                        case "thismonth_arrears":
                            total = Dictionary.Precision(thisMonthArrears.ToString());
                            break;
                        case "lastmonth_balance":
                            total = Dictionary.Precision(lastMonthBalance.ToString());
                            break;
                        case "year_balance":
                            total = Dictionary.Precision(yearBalance.ToString());
                            break;
                        case "lastmonth_payment":
                            total = Dictionary.Precision(lastMonthPayment.ToString());
                            break;
                        case "year_payment":
                            total = Dictionary.Precision(yearPayment.ToString());
                            break;
                        // Any column that is not listed prints "0" in the totals row.
                        default:
                            total = "0";
                            break;
                    }
                    this.result = this.result + "'data" + j + "':'" + total + "',";
                }
                this.result = this.result.TrimEnd(new char[] { ',' });
                this.result = this.result + "},";
                this.result = this.result.TrimEnd(new char[] { ',' });
                this.result = this.result + "]}";
            }
            return this.result;
        }

        /// <summary>
        /// Delivery note for one deliver id, with one row per deliverdetail line.
        /// </summary>
        private string getsendout(string sid)
        {
            // The produce subqueries count only produce rows for the same order detail and
            // workshop that have a positive weight. produce_balance is that summed weight times
            // the order line's sale price, and deliver_weight is always the literal '0'.
            string sql = "select Replace(CONVERT(varchar, (select max(produce_date) from produce where orderdetail_id=a.orderdetail_id and produce_workshop=a.deliver_workshop and produce_weight>0), 111),'/','-') as produce_date,c.custom_name,f.product_name,e.product_color,e.product_size,CASE WHEN h.order_kp=0 THEN 'B' ELSE 'K' END AS order_kp,d.f_name as workshop ,(select isnull(sum(produce_number),0.00) from produce where orderdetail_id=a.orderdetail_id and produce_workshop=a.deliver_workshop and produce_weight>0) as produce_number ,(select isnull(sum(produce_weight),0.00) from produce where orderdetail_id=a.orderdetail_id and produce_workshop=a.deliver_workshop and produce_weight>0) as produce_weight,e.product_saleprice,((select isnull(sum(produce_weight),0.00) from produce where orderdetail_id=a.orderdetail_id and produce_workshop=a.deliver_workshop and produce_weight>0)* e.product_saleprice) as produce_balance,'0' as deliver_weight from  deliverdetail a  left outer join deliverlist b on b.deliver_id =a.deliver_id  left outer join custom c on c.custom_id=b.custom_id  left outer join pworkshop d on d.f_id=a.deliver_workshop   left outer join orderdetail e on e.orderdetail_id=a.orderdetail_id   left outer join product f on e.product_id=f.product_id  left outer join orderlist h on e.orderlist_id=h.order_id  left outer join deliverlist g on g.deliver_id=a.deliver_id where a.deliver_id=" + SqlNumber(sid);
            DataTable table = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
            if (table.Rows.Count == 0)
            {
                this.result = "{result:\"0\",type:\"salesendout\",title:\"发货单\",cols:\"" + table.Columns.Count.ToString() + "\",returnval:'没有数据'}";
            }
            else
            {
                this.result = "{result:\"1\",type:\"salesendout\",title:\"发货单\",cols:\"" + table.Columns.Count.ToString() + "\",returnval:[";
                this.result = this.result + "{'data0':'生产日期','data1':'客户姓名','data2':'品名','data3':'颜色','data4':'规格',data5:'KB',data6:'车间','data7':'生产卷数','data8':'生产重量','data9':'单价','data10':'总金额','data11':'要求发货重量'},";
                foreach (DataRow row in table.Rows)
                {
                    this.result = this.result + "{";
                    for (int i = 0; i < table.Columns.Count; i++)
                    {
                        // Indexes 8, 9 and 10 are produce_weight, product_saleprice and
                        // produce_balance in the select order, and are passed through
                        // Dictionary.Precision. Reordering the select columns shifts which columns
                        // this applies to.
                        switch (i)
                        {
                            case 8:
                            case 9:
                            case 10:
                                {
                                    object current = this.result;
                                    this.result = string.Concat(new object[] { current, "'data", i, "':'", Dictionary.Precision(row[i].ToString()), "'," });
                                    break;
                                }
                            default:
                                {
                                    object current = this.result;
                                    this.result = string.Concat(new object[] { current, "'data", i, "':'", row[i].ToString().Replace("'", "'"), "'," });
                                    break;
                                }
                        }
                    }
                    this.result = this.result.TrimEnd(new char[] { ',' });
                    this.result = this.result + "},";
                }
                this.result = this.result.TrimEnd(new char[] { ',' });
                this.result = this.result + "]}";
            }
            return this.result;
        }

        /// <summary>
        /// Delivery report for a date or a date range, with optional filters, followed by a totals
        /// row from a second select joined with union all.
        /// </summary>
        private string getdailydeliver(string begin, string end, string kp, string workshop, string pricelist, string price)
        {
            string detailSql = string.Empty;
            string where = string.Empty;
            string item = string.Empty;
            // pricelist picks the comparison used against price: "0" gives >= and "1" gives <=.
            // For example, pricelist "0" and price "12.5" add " and product_saleprice>=12.5".
            if (pricelist == "0")
            {
                item = ">=";
            }
            else if (pricelist == "1")
            {
                item = "<=";
            }
            // Equal begin and end filter on that single day. Otherwise datediff against begin
            // being <= 0 keeps deliveries on or after begin, and datediff against end being >= 0
            // keeps those on or before end.
            if (begin == end)
            {
                where = " Where datediff(day,a.deliver_date,'" + SqlText(begin) + "')=0";
                // kp, workshop and pricelist each use "-1" to mean no filter. The nested branches
                // add whichever conditions apply, in the order kp, workshop, price.
                if (kp != "-1")
                {
                    where = where + " and order_kp=" + SqlNumber(kp);
                    if (workshop != "-1")
                    {
                        where = where + " and deliver_workshop=" + SqlNumber(workshop);
                        if (pricelist != "-1")
                        {
                            where = where + " and product_saleprice" + item + SqlNumber(price);
                        }
                    }
                    else if (pricelist != "-1")
                    {
                        where = where + " and product_saleprice" + item + SqlNumber(price);
                    }
                }
                else if (workshop != "-1")
                {
                    where = where + " and deliver_workshop=" + SqlNumber(workshop);
                    if (pricelist != "-1")
                    {
                        where = where + " and product_saleprice" + item + SqlNumber(price);
                    }
                }
                else if (pricelist != "-1")
                {
                    where = where + " and product_saleprice" + item + SqlNumber(price);
                }
            }
            else
            {
                where = " Where datediff(day,a.deliver_date,'" + SqlText(begin) + "')<=0 and datediff(day,a.deliver_date,'" + SqlText(end) + "')>=0 ";
                // The range branch appends the same filters in the same order as the single-day
                // branch above.
                if (kp != "-1")
                {
                    where = where + " and order_kpid=" + SqlNumber(kp);
                    if (workshop != "-1")
                    {
                        where = where + " and deliver_workshop=" + SqlNumber(workshop);
                        if (pricelist != "-1")
                        {
                            where = where + " and product_saleprice" + item + SqlNumber(price);
                        }
                    }
                    else if (pricelist != "-1")
                    {
                        where = where + " and product_saleprice" + item + SqlNumber(price);
                    }
                }
                else if (workshop != "-1")
                {
                    where = where + " and deliver_workshop=" + SqlNumber(workshop);
                    if (pricelist != "-1")
                    {
                        where = where + " and product_saleprice" + item + SqlNumber(price);
                    }
                }
                else if (pricelist != "-1")
                {
                    where = where + " and product_saleprice" + item + SqlNumber(price);
                }
            }
            // Column order here must match the header labels, starting from receive_date, because
            // deliverdetail_id is dropped from the output.
            detailSql = "select deliverdetail_id,Replace(CONVERT(varchar, a.receive_date, 111),'/','-') as receive_date,Replace(CONVERT(varchar, a.task_date, 111),'/','-') as task_date,custom_no,custom_name,product_name,product_color,product_size,product_weight,convert( varchar,product_saleprice,8) as product_saleprice,product_price, order_kb,product_uses, workshop, produce_num, produce_weight, Replace(CONVERT(varchar, a.produce_date, 111),'/','-') as produce_date, deliver_balance,deliver_weight,Replace(CONVERT(varchar, a.deliver_date, 111),'/','-') as deliver_date, deliver_type from v_dailydeliver a" + where;
            // The totals select reuses the same where clause and supplies a placeholder for each
            // non-summed column, so the union has matching columns. With no GROUP BY its sums give
            // one row even when no detail row matches, in which case they are NULL.
            string[] totalParts = new string[] { "select '0' as deliverdetail_id,'合计' as receive_date,' ' as task_date,' ' as custom_no,' ' as custom_name,' ' as product_name, ' ' as product_color,' ' as product_size,' ' as product_weight,' ' as product_saleprice,' ' as product_price, ' ' as order_kb, ' ' as product_uses, ' ' as workshop, ' ' as produce_num, ' ' as produce_weight, ' ' as produce_date,sum(deliver_balance) as deliver_balance,sum(deliver_weight) as deliver_weight,' ' as deliver_date, ' ' as deliver_type from v_dailydeliver a", where, " " };
            string totalSql = string.Concat(totalParts);
            // union all keeps every detail row and places the totals row in the same result set
            // that the loop below reads.
            string sql = detailSql + " union all " + totalSql;
            DataTable table = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sql).Tables[0];
            // cols is one less than the column count because deliverdetail_id is not printed.
            if (table.Rows.Count == 0)
            {
                this.result = "{result:\"0\",type:\"dailydeliver\",title:\"发货日报（" + begin + "——" + end + "）\",cols:\"" + (table.Columns.Count - 1).ToString() + "\",returnval:'没有数据'}";
            }
            else
            {
                this.result = "{result:\"1\",type:\"dailydeliver\",title:\"发货日报（" + begin + "——" + end + "）\",cols:\"" + (table.Columns.Count - 1).ToString() + "\",returnval:[";
                this.result = this.result + "{'data0':'接单日期','data1':'下单日期','data2':'编号','data3':'客户姓名','data4':'品名','data5':'颜色','data6':'规格','data7':'数量','data8':'卖价','data9':'生产价','data10':'KB','data11':'用途','data12':'车间','data13':'卷数','data14':'生产数','data15':'生产日期','data16':'销售金额','data17':'销售数量','data18':'发货日期','data19':'发货方式'},";
                foreach (DataRow row in table.Rows)
                {
                    this.result = this.result + "{";
                    // The i+1 offset skips deliverdetail_id, so data0 is receive_date, matching
                    // '接单日期' in the header.
                    for (int i = 0; i < (table.Columns.Count - 1); i++)
                    {
                        string value = string.Empty;
                        // Sale price, production price and delivery balance are matched by column
                        // name and passed through Dictionary.Precision. All other cells are
                        // printed as returned.
                        switch (table.Columns[i + 1].ColumnName)
                        {
                            case "product_saleprice":
                            case "product_price":
                            case "deliver_balance":
                                {
                                    value = Dictionary.Precision(row[i + 1].ToString());
                                    break;
                                }
                            default:
                                {
                                    value = row[i + 1].ToString();
                                    break;
                                }
                        }
                        object current = this.result;
                        this.result = string.Concat(new object[] { current, "'data", i, "':'", value.Replace("'", "'"), "'," });
                    }
                    this.result = this.result.TrimEnd(new char[] { ',' });
                    this.result = this.result + "},";
                }
                this.result = this.result.TrimEnd(new char[] { ',' });
                this.result = this.result + "]}";
            }
            return this.result;
        }

        /// <summary>
        /// Returns the name of the workshop linked to the task's lowest order detail. It uses the
        /// same nested lookup as gettask but runs it through DBUnitity.DBConn.
        /// </summary>
        private string getworkshopbytask(string taskid)
        {
            string sql = "select f_name from workshop where f_id=(select isnull(min(product_workshop),0) from orderdetail where orderdetail_id=(select isnull(min(orderdetail_id),0) from taskdetail where task_id =" + SqlNumber(taskid) + "))";
            // The query text is given both to the DBConn constructor and to getDataSet.
            DataTable table = new DBUnitity.DBConn(sql).getDataSet(sql).Tables[0];
            if (table.Rows.Count > 0)
            {
                return table.Rows[0][0].ToString();
            }
            return "";
        }
    }
}
