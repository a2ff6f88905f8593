/*
 * End-to-end tests that drive the web application's .aspx handlers over HTTP and check both the
 * text each page returns and the rows it leaves in the database, read back through site.Query,
 * whose result the assertions read as columns joined by tabs and rows by newlines. Get builds a
 * relative request from name/value pairs. Customer and Contract add a customer and a contract
 * through the pages themselves, so later steps in a test build on what earlier steps stored. The
 * tests rely on seeded rows such as managers 1 and 2, city 1, product 1 and workshop 1, and each
 * test uses its own customer numbers and names.
 */
using System;
using System.Data;
using System.Linq;
using System.IO;
using System.Net.Http;
using DBUnitity;
using Xunit;

/// <summary>
/// Tests in one xUnit collection run one after another and share the Site handed to the
/// constructor, so no two of these tests write to the database at the same time.
/// </summary>
[Collection("site")]
public class CustomersContractsOrdersTests
{
    private readonly Site site;

    public CustomersContractsOrdersTests(Site site) { this.site = site; }

    /// <summary>
    /// Pairs alternate name and value. Only values are escaped, and a trailing '&amp;' is left on
    /// the query. For example, Get("x.aspx", "type", "get1") asks for
    /// "application/x.aspx?type=get1&amp;". An odd number of pairs throws on pairs[i + 1].
    /// </summary>
    string Get(string page, params string[] pairs)
    {
        var q = new System.Text.StringBuilder("application/" + page + "?");
        for (int i = 0; i < pairs.Length; i += 2) q.Append(pairs[i]).Append('=').Append(Uri.EscapeDataString(pairs[i + 1])).Append('&');
        return site.Get(q.ToString());
    }

    /// <summary>A new customer of manager 1 in 杭州市 with opening arrears; its id.</summary>
    string Customer(string no, string name, string arrears = "0", string maxOrder = "0")
    {
        // The get5 reply is not used: the new id is read back by customer number, and the opening
        // arrears are also written to HistoryArrearage, as the first test checks.
        Get("customerfiles.aspx", "type", "get5", "strmanagerid", "1", "strcustno", no, "strcustname", name, "strcity", "1", "strlevel", "2",
            "strcontactor", "张三", "strmoblie", "139", "strtele", "0571", "strfax", "", "strarrearage", arrears, "straddress", "杭州",
            "strbusaddress", "", "strmailaddress", "", "strmaxordernum", maxOrder);
        // The number is spliced into the SQL, so it must not hold a quote.
        return site.Query("select custom_id from Custom where custom_no='" + no + "'");
    }

    /// <summary>
    /// Returns the page's raw reply, such as "true", "customfalse" or "havecontractno". The
    /// customer is given by name, not id; mday is the reminder day, stored as tip_date.
    /// </summary>
    string Contract(string no, string customer, string type, string state = "1", string limit = "", string mday = "10")
    {
        return Get("PContractData.aspx", "type", "addcontract", "conId", no, "custom", customer, "ContrantType", type, "ydata", "2030-12-31",
            "createData", "2026-01-01", "Contractcontent", "内容" + no, "mday", mday, "broud", "100000", "broudin", "正常", "broudout", "停止",
            "limitdata", limit, "kaution", "8000", "cpType", "1", "state", state);
    }

    [Fact]
    public void CustomersAreAddedListedEditedTransferredAndDeleted()
    {
        // get1 gives the managers as option tags joined by '&'; this expects the seeded manager 2.
        Assert.Contains("<option value='2'>李经理</option>&", Get("customerfiles.aspx", "type", "get1"));
        Assert.Contains("宁波市", Get("customerfiles.aspx", "type", "get2", "strid", "1"));
        string id = Customer("K001", "宁波化纤", "5000");
        // A second customer with the same number but another name is refused with the
        // duplicate-number message. The next call, with a new number and the same name, gets the
        // duplicate-name message.
        Assert.Contains("客户编号不能重复", Get("customerfiles.aspx", "type", "get5", "strmanagerid", "1", "strcustno", "K001", "strcustname", "x", "strcity", "1", "strlevel", "2",
            "strcontactor", "", "strmoblie", "", "strtele", "", "strfax", "", "strarrearage", "", "straddress", "", "strbusaddress", "", "strmailaddress", "", "strmaxordernum", ""));
        Assert.Contains("客户姓名不能重复", Get("customerfiles.aspx", "type", "get5", "strmanagerid", "1", "strcustno", "K999", "strcustname", "宁波化纤", "strcity", "1", "strlevel", "2",
            "strcontactor", "", "strmoblie", "", "strtele", "", "strfax", "", "strarrearage", "", "straddress", "", "strbusaddress", "", "strmailaddress", "", "strmaxordernum", ""));
        // The opening arrears come back with two decimals, here "5000.00".
        Assert.Equal("5000.00", site.Query("select arrearage_money from HistoryArrearage where custom_id=" + id));
        // get3 answers JSON grid rows whose cell array starts with id, number, name, city id and
        // province.
        Assert.Contains("\"cell\":[\"" + id + "\",\"K001\",\"宁波化纤\",\"1\",\"浙江省\"", Get("customerfiles.aspx", "type", "get3", "strmanagerid", "1", "strcityid", "1", "page", "1", "rows", "10"));

        Customer("K002", "台州织造");
        // The edit is refused because K002 now belongs to the other customer, even though the name
        // is unchanged.
        Assert.Contains("客户编号不能重复", Get("customerfiles.aspx", "type", "get7", "strcustid", id, "strcustno", "K002", "strcustname", "宁波化纤", "strcity", "2",
            "strcontactor", "", "strmoblie", "", "strtele", "", "strfax", "", "straddress", "", "strbusaddress", "", "strmailaddress", "", "strmaxordernum", ""));
        Assert.Contains("修改成功", Get("customerfiles.aspx", "type", "get7", "strcustid", id, "strcustno", "K001", "strcustname", "宁波化纤厂", "strcity", "2",
            "strcontactor", "李四", "strmoblie", "1", "strtele", "2", "strfax", "3", "straddress", "a", "strbusaddress", "b", "strmailaddress", "c", "strmaxordernum", "300"));
        // The max order number 300 reads back as "300.00", so the edit reached the row through
        // get7 and not only the reply.
        Assert.Equal("宁波化纤厂\t2\t李四\t300.00", site.Query("select custom_name, custom_city, custom_contactor, max_ordernum from Custom where custom_id=" + id));

        // Flag 1 moves both the customer and its arrears history to manager 2; the join below
        // checks both rows.
        Assert.Contains("转户成功", Get("customerfiles.aspx", "type", "get8", "strcustid", id, "stroldmanagerid", "1", "strnewmanagerid", "2", "flag", "1"));
        Assert.Equal("2\t2", site.Query("select c.manager_id, h.manager_id from Custom c join HistoryArrearage h on h.custom_id=c.custom_id where c.custom_id=" + id));
        // The same transfer with flag 0 answers result -1.
        Assert.Contains("result :\"-1\"", Get("customerfiles.aspx", "type", "get8", "strcustid", id, "stroldmanagerid", "1", "strnewmanagerid", "2", "flag", "0"));

        // Deleting keeps the row and sets custom_delete to -1.
        Assert.Contains("删除成功", Get("customerfiles.aspx", "type", "get6", "strcustid", id));
        Assert.Equal("-1", site.Query("select custom_delete from Custom where custom_id=" + id));
    }

    [Fact]
    public void PagedQueriesGiveColumnsAPageAndTheTotal()
    {
        // Five rows sharing a prefix are inserted straight through DBConn, bypassing the pages.
        for (int i = 0; i < 5; i++) new DBConn().Insert("insert into workshop (f_name) values ('页" + i + "')");
        // p_page_split takes the SQL, the page number filled in for {0}, and the page size 2; the
        // doubled quotes escape quotes inside the T-SQL string literal.
        string query = "exec p_page_split 'select f_name from workshop where f_name like ''页%'' order by f_id', '{0}', '2'";
        // Five rows at two a page give two full pages and a third page holding only the fifth row.
        foreach (var page in new[] { new { n = 1, rows = new[] { "页0", "页1" } }, new { n = 2, rows = new[] { "页2", "页3" } }, new { n = 3, rows = new[] { "页4" } } })
        {
            DataSet ds = new DBConn().getDataSet(string.Format(query, page.n));
            // The procedure returns three tables. The first has no rows but carries the column
            // names, the second holds the page's rows, and the third holds the total count, 5 on
            // every page.
            Assert.Equal(0, ds.Tables[0].Rows.Count);
            Assert.Equal("f_name", ds.Tables[0].Columns[0].ColumnName);
            Assert.Equal(page.rows, ds.Tables[1].Rows.Cast<DataRow>().Select(r => (string)r[0]));
            Assert.Equal("5", ds.Tables[2].Rows[0][0].ToString());
        }
    }

    [Fact]
    public void ContractsRemindersAndTheirQueries()
    {
        string id = Customer("K101", "绍兴印染", "20000");
        // Type 2 creates a Restriction row holding the bound and both policies, read back by the
        // join on the next line.
        Assert.Equal("true", Contract("HT201", "绍兴印染", "2"));
        Assert.Equal("100000.00\t正常\t停止", site.Query("select r.bounds, r.ltpolicy, r.gtpolicy from Contract c join Restriction r on r.restriction_id=c.restriction_id where c.contract_no='HT201'"));
        // An unknown customer name gives "customfalse", and a contract number already used gives
        // "havecontractno".
        Assert.Equal("customfalse", Contract("HT202", "没有这个客户", "1"));
        Assert.Equal("havecontractno", Contract("HT201", "绍兴印染", "1"));
        // Types 1, 3 and 4 get the numbers HT203, HT205 and HT206 (2 + 1, 2 + 3, 2 + 4).
        foreach (string type in new[] { "1", "3", "4" }) Assert.Equal("true", Contract("HT20" + (2 + int.Parse(type)), "绍兴印染", type));
        Assert.Equal("true", Contract("HT209", "绍兴印染", "5", "1", "2030-06-30"));
        // A new active contract leaves the customer's others inactive.
        Assert.Equal("HT209", site.Query("select contract_no from Contract where isactive=1 and custom_id=" + id));
        // HT203, a type-1 contract, is the one edited and deleted below.
        string contract = site.Query("select contract_id from Contract where contract_no='HT203'");

        // Contract grids come back as XML rows of cell elements, with number then customer name.
        Assert.Contains("<cell>HT201</cell><cell>绍兴印染</cell>", Get("PContractData.aspx", "type", "getallContract", "page", "1", "rows", "20"));
        Assert.Contains("HT209", Get("PContractData.aspx", "type", "getContractbycoustomname", "customname", "绍兴", "page", "1", "rows", "20"));
        // Only the active contract, valid until 2030, is listed as valid.
        Assert.Contains("<cell>HT209</cell>", Get("PContractData.aspx", "type", "lookupcontractisactive", "customname", "绍兴", "page", "1", "rows", "20"));
        // HT201 is inactive once HT209 is added, so only HT209 is listed.
        Assert.DoesNotContain("<cell>HT201</cell>", Get("PContractData.aspx", "type", "contractisactive", "page", "1", "rows", "20"));
        Assert.Contains("<cell>HT209</cell>", Get("PContractData.aspx", "type", "contractisactive", "page", "1", "rows", "20"));
        Assert.Contains("5:'限期合同'", Get("PContractData.aspx", "type", "getContranctType"));
        // The restriction reply is a JavaScript-style object literal, not strict JSON.
        Assert.Equal("{ flag:'true',bounds:'100000.00',ltpolicy:'正常',gtpolicy:'停止'}", Get("PContractData.aspx", "type", "restriction", "restriction_id",
            site.Query("select restriction_id from Contract where contract_no='HT201'")));
        // The edit renames HT203 and sets mday to 5 and kaution to 900, which are stored as
        // tip_date and maxmoney.
        Assert.Equal("true", Get("PContractData.aspx", "type", "editcontract", "contractid", contract, "contractno", "HT203B", "youxiaoqi", "2031-01-01", "signtype", "1",
            "content", "改", "signdate", "2026-02-02", "state", "0", "ContrantType", "3", "mday", "5", "broud", "", "broudin", "", "broudout", "", "limitdata", "", "kaution", "900"));
        Assert.Equal("HT203B\t5\t900.00", site.Query("select contract_no, tip_date, maxmoney from Contract where contract_id=" + contract));
        // Unlike a customer, a deleted contract's row is gone.
        Assert.Equal("true", Get("PContractData.aspx", "type", "delcontractbyid", "contract_id", contract));
        Assert.Equal("0", site.Query("select count(*) from Contract where contract_id=" + contract));

        // The fixed-term contract reminds on its own date; the arrears are the opening 20000.
        Assert.Contains("<cell>绍兴印染</cell><cell>20000.00</cell>", Get("TipData.aspx", "type", "lookupbycustom", "customname", "绍兴", "page", "1", "rows", "10"));
        Assert.Contains("<cell>2030-06-30</cell>", Get("TipData.aspx", "type", "lookupbycustom", "customname", "绍兴", "page", "1", "rows", "10"));
        // Only the shape of the count reply is checked, since other tests' reminders change the
        // counts.
        Assert.StartsWith("{result:", Get("TipData.aspx", "type", "gettipcount", "moneytip", "1", "contracttip", "1"));
        Assert.Contains("<rows>", Get("TipData.aspx", "type", "gettipdatainfo", "page", "1", "rows", "10"));
        Assert.Contains("contractnum:'HT209'", Get("TipData.aspx", "type", "showcontract", "contractid", site.Query("select contract_id from Contract where contract_no='HT209'"), "contracttypeid", "5"));

        // The query page answers objects with fields data1, data2 and so on; "全部" is passed as the
        // product filter.
        Assert.Contains("data1:\"HT209\",data2:\"绍兴印染\"", Get("pqueryContractdata.aspx", "customname", "绍兴", "productname", "全部", "startdate", "2026-01-01", "enddate", "2026-12-31"));
        Assert.Contains("<cell>HT209</cell><cell>绍兴印染</cell>", Get("queryContractDetails.aspx", "customname", "getall", "productname", "全部", "startdate", "2026-01-01", "enddate", "2026-12-31", "page", "1", "rows", "20"));

        // Rating runs over the customers and leaves this one, added at level 2 by Customer, at
        // level 3.
        Assert.Contains("评级成功", Get("salereport.aspx", "action", "customlevel"));
        Assert.Equal("3", site.Query("select custom_level from Custom where custom_id=" + id));
    }

    /// <summary>
    /// Reads the money-reminder count from gettipcount's reply. A reply without that entry counts
    /// as 0.
    /// </summary>
    int MoneyTips()
    {
        var tips = System.Text.RegularExpressions.Regex.Match(Get("TipData.aspx", "type", "gettipcount", "moneytip", "1", "contracttip", "1"), "name:\"moneytip\",val:\"(\\d+)\"");
        return tips.Success ? int.Parse(tips.Groups[1].Value) : 0;
    }

    [Fact]
    public void AMonthlyContractRemindsOnItsDayOfTheMonth()
    {
        // Its day is today's (the page keeps days up to 28): due within three days, it is counted.
        Customer("K102", "宁波纺织", "800");
        // The count is taken before adding, so reminders left by other tests cancel out.
        int before = MoneyTips();
        Assert.Equal("true", Contract("HT210", "宁波纺织", "1", mday: DateTime.Today.Day.ToString()));
        // On days 29 to 31 no reminder is expected; on the 30th, for example, the count stays at
        // before.
        Assert.Equal(before + (DateTime.Today.Day <= 28 ? 1 : 0), MoneyTips());
    }

    [Fact]
    public void OrdersAreCheckedPlacedEditedApprovedAndQueried()
    {
        // A monthly order limit of 100 is set, so the second order below goes over it.
        string id = Customer("K301", "湖州丝绸", "0", "100");
        Customer("K302", "无合同客户");
        Contract("HT301", "湖州丝绸", "1");
        // Header fields are split by '#' and end at '$'. Each line ends with '^', and its fields
        // follow updateeditdetailssheet's parameters: product id, type, colour, weight, base
        // price, sale price, workshop id, use and remark. The weight is the varied field.
        string order(string customer, string weight) => Get("BookinSheetData.aspx", "type", "addsheet", "uid", "1",
            "addsheetdata", "2026-12-20#" + customer + "#2026-12-25#1$1#150D#白#" + weight + "#10#12#1#织布#备注^");
        // An unknown customer gives "customfalse", and a customer without a contract gives
        // "contractfalse".
        Assert.Equal("customfalse", order("不存在的客户", "10"));
        Assert.Equal("contractfalse", order("无合同客户", "10"));
        Assert.Equal("true", order("湖州丝绸", "60"));
        Assert.Equal("true", order("湖州丝绸", "70"));
        // The second order takes the month over the customer's limit of 100: it waits for approval.
        Assert.Equal("0\n1", site.Query("select order_valid from Orderlist where custom_id=" + id + " order by order_id"));
        string first = site.Query("select min(order_id) from Orderlist where custom_id=" + id);
        string second = site.Query("select max(order_id) from Orderlist where custom_id=" + id);
        // Only the order waiting for approval, the second one, is listed with order_valid 1.
        Assert.Contains("<row id=\"" + second + "\">", Get("BookinSheetData.aspx", "type", "getallbookinsheet", "order_valid", "1", "vis", "1", "uid", "1", "page", "1", "rows", "10"));
        // The orders waiting for approval, by customer name.
        Assert.Contains("湖州丝绸", Get("BookinSheetData.aspx", "type", "getcustomnamebookinsheet", "customName", "湖州", "page", "1", "rows", "10"));
        // Passing with flag 0 clears the order's waiting state.
        Assert.Equal("true", Get("BookinSheetData.aspx", "type", "pass", "flag", "0", "orderid", second));
        Assert.Equal("0", site.Query("select order_valid from Orderlist where order_id=" + second));

        // Product id 1 is shown by name in the detail grid, with the weight as "60.00".
        Assert.Contains("<cell>涤纶长丝</cell><cell>150D</cell><cell>白</cell><cell>60.00</cell>", Get("BookinSheetData.aspx", "type", "getdetail", "orderid", first));
        Assert.Contains("1:'涤纶长丝'", Get("BookinSheetData.aspx", "type", "getproducts"));
        Assert.Contains("name:\"湖州丝绸\"", Get("BookinSheetData.aspx", "type", "getcustom"));
        Assert.Contains("1:'纺丝车间'", Get("BookinSheetData.aspx", "type", "getworkshop"));
        Assert.Contains("monthweight:'130.00'", Get("BookinSheetData.aspx", "type", "getcustomerinfo", "coustomerid", id));
        Assert.Contains("湖州丝绸", Get("BookinSheetData.aspx", "type", "lookupbookinsheet", "customName", "湖州", "orderdate", "2026-12-01", "endorderdate", "2026-12-31", "vis", "1", "uid", "1", "page", "1", "rows", "10"));

        Assert.Equal("true", Get("BookinSheetData.aspx", "type", "updateeditsheet", "ereceivedate", "2026-12-21", "esubmitdate", "2026-12-26", "ekp", "2", "eorderid", first));
        Assert.Equal("2026-12-21\t2", site.Query("select date(receive_date), order_kp from Orderlist where order_id=" + first));
        // edetailid 0 adds a new line to the order. The same fields with a real line id update
        // that line, as the call two steps down does.
        Get("BookinSheetData.aspx", "type", "addeditsheet", "eorderid", first, "enameid", "3", "etype", "40D", "ecolor", "红", "editnum", "5", "ebasicprice", "9",
            "esaleprice", "11", "eworkshopid", "2", "eusertype", "针织", "eremark", "加单", "edetailid", "0");
        // The newest line id is the one just added.
        string line = site.Query("select max(orderdetail_id) from OrderDetail where orderlist_id=" + first);
        Assert.Equal("红\t5.00", site.Query("select product_color, product_weight from OrderDetail where orderdetail_id=" + line));
        Get("BookinSheetData.aspx", "type", "updateeditdetailssheet", "eorderid", first, "enameid", "3", "etype", "40D", "ecolor", "蓝", "editnum", "6", "ebasicprice", "9",
            "esaleprice", "11", "eworkshopid", "2", "eusertype", "针织", "eremark", "改单", "edetailid", line);
        Assert.Equal("蓝\t6.00", site.Query("select product_color, product_weight from OrderDetail where orderdetail_id=" + line));
        // Deleting a line removes its row.
        Assert.Equal("true", Get("BookinSheetData.aspx", "type", "delsheetdetailbyid", "sheetdetail_id", line));
        Assert.Equal("0", site.Query("select count(*) from OrderDetail where orderdetail_id=" + line));

        Assert.Contains("data4:\"湖州丝绸\",data5:\"涤纶长丝\"", Get("Pqueryorderdata.aspx", "customname", "湖州", "productname", "全部", "startdate", "2026-12-01", "enddate", "2026-12-31"));
        Assert.Contains("<cell>湖州丝绸</cell><cell>涤纶长丝</cell>", Get("queryOrderDetails.aspx", "customname", "湖州", "productname", "涤纶长丝", "startdate", "2026-12-01", "enddate", "2026-12-31", "page", "1", "rows", "10"));
        Assert.Contains("<cell>湖州丝绸</cell><cell>涤纶长丝</cell>", Get("orderdetail.aspx", "action", "get", "cid", "湖州", "begin", "2026-12-01", "end", "2026-12-31", "rows", "10", "page", "1"));

        // Deleting an order keeps the row and sets order_visual to 1.
        Assert.Equal("true", Get("BookinSheetData.aspx", "type", "delsheetbyid", "sheet_id", second));
        Assert.Equal("1", site.Query("select order_visual from Orderlist where order_id=" + second));
    }

    /// <summary>
    /// Names and texts holding markup, quotes and backslashes come back as they were stored, in grids that parse,
    /// and the customer list reports the total number of customers, not those of its page.
    /// </summary>
    [Fact]
    public void MarkupAndQuotesInStoredTextKeepTheGridsWellFormed()
    {
        // The name holds an ampersand, angle brackets, both quote marks and a backslash, each of
        // which must be escaped differently in XML and in JSON.
        const string name = "甲&乙<丙>\"丁'\\";
        string id = Customer("K501", "甲乙", "100");
        Assert.Equal("true", Contract("HT501", "甲乙", "1"));
        // This order is added without uid.
        Assert.Equal("true", Get("BookinSheetData.aspx", "type", "addsheet", "addsheetdata", "2026-12-20#甲乙#2026-12-25#1$1#150D#白#10#10#12#1#织布#急单^"));
        string order = site.Query("select max(order_id) from Orderlist where custom_id=" + id);
        // The site refuses markup in a request, so it is stored directly, as an import can store it.
        site.Query("update Custom set custom_name='" + name.Replace("\\", "\\\\").Replace("'", "''") + "' where custom_id=" + id
            + "; update OrderDetail set remark='<急&单>' where orderlist_id=" + order);
        // JavaScriptSerializer throws on text that is not valid JSON, so a bad escape in get3
        // fails here. The argument is the page size.
        Func<string, System.Collections.Generic.Dictionary<string, object>> list = rows => (System.Collections.Generic.Dictionary<string, object>)new System.Web.Script.Serialization.JavaScriptSerializer()
            .DeserializeObject(Get("customerfiles.aspx", "type", "get3", "strmanagerid", "1", "strcityid", "1", "page", "1", "rows", rows));
        // With one row a page, records must still equal the count of all this manager's customers
        // in city 1.
        Assert.Equal(site.Query("select count(*) from v_customerinfo where manager_id='1' and custom_city='1'"), list("1")["records"]);
        // Cell 2 is the name, as in the cell order checked by the first test.
        Assert.Contains(name, ((object[])list("100")["rows"]).Select(r => (string)((object[])((System.Collections.Generic.Dictionary<string, object>)r)["cell"])[2]));

        // The contract and reminder grids carry the customer name, and the detail grid carries the
        // remark.
        foreach (string grid in new[] { Get("PContractData.aspx", "type", "getContractbycoustomname", "customname", "甲", "page", "1", "rows", "20"),
            Get("BookinSheetData.aspx", "type", "getdetail", "orderid", order), Get("TipData.aspx", "type", "lookupbycustom", "customname", "甲", "page", "1", "rows", "10") })
        {
            // XDocument.Parse throws unless the grid is well-formed XML, and Value gives the text
            // back unescaped for comparing.
            var cells = System.Xml.Linq.XDocument.Parse(grid).Descendants("cell").Select(c => c.Value).ToList();
            Assert.True(cells.Contains(name) || cells.Contains("<急&单>"), grid);
        }
    }

    /// <summary>
    /// An order is stored only with its lines; and an order over its customer's monthly quota stays over it when a
    /// line is edited, as its other lines still count.
    /// </summary>
    [Fact]
    public void AnOrderIsKeptOnlyWithItsLinesAndStaysOverItsQuota()
    {
        string id = Customer("K601", "德清纺织", "0", "100");
        Contract("HT601", "德清纺织", "1");
        // The weight "十" is not a number. The request goes through site.Http so the page's reply,
        // whatever it is, is ignored.
        site.Http.GetAsync("application/BookinSheetData.aspx?type=addsheet&addsheetdata=" + Uri.EscapeDataString("2026-12-20#德清纺织#2026-12-25#1$1#150D#白#十#10#12#1#织布#^")).Wait();
        // No order header is left behind for the rejected line.
        Assert.Equal("0", site.Query("select count(*) from Orderlist where custom_id=" + id));

        Assert.Equal("true", Get("BookinSheetData.aspx", "type", "addsheet", "addsheetdata", "2026-12-20#德清纺织#2026-12-25#1$1#150D#白#60#10#12#1#织布#^"));
        // This order's lines total 70; with the first order's 60 the month reaches 130, over the
        // limit of 100, so it waits for approval.
        Assert.Equal("true", Get("BookinSheetData.aspx", "type", "addsheet", "addsheetdata", "2026-12-20#德清纺织#2026-12-25#1$1#150D#白#30#10#12#1#织布#^1#150D#黑#40#10#12#1#织布#^"));
        string over = site.Query("select max(order_id) from Orderlist where custom_id=" + id);
        Assert.Equal("1", site.Query("select order_valid from Orderlist where order_id=" + over));
        // The newest line is the second one, weighing 40.
        string line = site.Query("select max(orderdetail_id) from OrderDetail where orderlist_id=" + over);
        // 60 + 30 + 30 is still over 100.
        Get("BookinSheetData.aspx", "type", "updateeditdetailssheet", "eorderid", over, "enameid", "1", "etype", "150D", "ecolor", "黑", "editnum", "30", "ebasicprice", "10",
            "esaleprice", "12", "eworkshopid", "1", "eusertype", "织布", "eremark", "", "edetailid", line);
        Assert.Equal("30.00", site.Query("select product_weight from OrderDetail where orderdetail_id=" + line));
        // The edit lowers 40 to 30, but 60 + 30 + 30 = 120 is still over 100, so the order keeps
        // waiting.
        Assert.Equal("1", site.Query("select order_valid from Orderlist where order_id=" + over));
    }

    [Fact]
    public void AnUploadThatIsNoWorkbookIsNotStored()
    {
        // This is where an upload named page.aspx would land, under the site's root.
        string stored = Path.Combine(Site.Root, "src", "application", "import", "page.aspx");
        // Any copy left by an earlier run is removed first, so only this upload can make the file
        // exist.
        File.Delete(stored);
        var form = new MultipartFormDataContent();
        // The content is an ASPX page directive sent as page.aspx, not a workbook.
        form.Add(new ByteArrayContent(System.Text.Encoding.UTF8.GetBytes("<%@ Page Language=\"C#\" %>")), "MyUpFile", "page.aspx");
        // The reply is ignored; only the file system is checked.
        site.Http.PostAsync("application/import.aspx?action=upload", form).Wait();
        Assert.False(File.Exists(stored));
    }

    /// <summary>
    /// Builds a .xls (HSSF) or .xlsx (XSSF) workbook with a header row and one customer row of 13
    /// columns. The columns run from manager, number and name through province and city, contact
    /// details and addresses, to opening arrears of 1500.
    /// </summary>
    static byte[] Workbook(bool xlsx, string name, string no)
    {
        NPOI.SS.UserModel.IWorkbook book = xlsx ? (NPOI.SS.UserModel.IWorkbook)new NPOI.XSSF.UserModel.XSSFWorkbook() : new NPOI.HSSF.UserModel.HSSFWorkbook();
        var sheet = book.CreateSheet("sheet1");
        string[][] rows =
        {
            new[] { "区域经理", "编号", "名称", "省份", "城市", "地址", "手机", "电话", "联系人", "传真", "公司地址", "邮寄地址", "期初欠款" },
            new[] { "王经理", no, name, "安徽省", "合肥市", "合肥", "138", "0551", "赵六", "", "合肥", "合肥", "1500" },
        };
        for (int r = 0; r < rows.Length; r++)
        {
            var row = sheet.CreateRow(r);
            for (int c = 0; c < rows[r].Length; c++) row.CreateCell(c).SetCellValue(rows[r][c]);
        }
        using (var stream = new MemoryStream())
        {
            book.Write(stream);
            // ToArray still works on a closed MemoryStream, so this holds whether or not Write
            // closes the stream.
            return stream.ToArray();
        }
    }

    /// <summary>
    /// Each case runs with its own customer number, so the two imports do not collide.
    /// </summary>
    [Theory]
    [InlineData(false, "合肥纺织", "X001")]
    [InlineData(true, "合肥化纤", "X002")]
    public void CustomersAreImportedFromAnUploadedWorkbook(bool xlsx, string name, string no)
    {
        var form = new MultipartFormDataContent();
        form.Add(new ByteArrayContent(Workbook(xlsx, name, no)), "MyUpFile", "customers" + (xlsx ? ".xlsx" : ".xls"));
        // The upload answers with a redirect. HttpClient's default handler follows it, so
        // RequestMessage is the final request, which the next assertion checks.
        var upload = site.Http.PostAsync("application/import.aspx?action=upload", form).Result;
        Assert.EndsWith("pages/import.htm", upload.RequestMessage.RequestUri.AbsolutePath);
        // action=get lists the rows staged from the workbook, before they are imported.
        Assert.Contains("<cell>" + name + "</cell>", Get("import.aspx", "action", "get"));
        // action=custom imports the staged rows as customers.
        Get("import.aspx", "action", "custom");
        // Province and city are stored by name in the workbook and must be resolved to ids. The
        // manager named there is expected to be manager 1.
        Assert.Equal("合肥市\t安徽省\t1", site.Query("select ci.f_name, p.f_name, c.manager_id from Custom c join City ci on ci.f_id=c.custom_city join Province p on p.f_id=ci.f_provinceid where c.custom_no='" + no + "'"));
        // The opening arrears from the last column become a HistoryArrearage row of 1500.00.
        Assert.Equal("1500.00", site.Query("select h.arrearage_money from HistoryArrearage h join Custom c on c.custom_id=h.custom_id where c.custom_no='" + no + "'"));
        // The opening arrears record shows in the day's report.
        Assert.Contains(name, Get("saledailyreport.aspx", "type", "get1", "strdate", DateTime.Today.ToString("yyyy-MM-dd")));
    }
}
