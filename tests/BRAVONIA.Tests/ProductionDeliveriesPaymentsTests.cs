/*
 * Drives the web application's sales pages over HTTP and checks each result twice: in the page
 * response and directly in the database through site.Query. Each test creates its own customer
 * with Customer. It then calls the pages in business order, because later requests use ids that
 * earlier ones wrote and that are read back from the database, such as the customer, order line,
 * task, output and delivery note. site.Query returns columns joined by tabs. One test switches the
 * signed-in user on the shared Site and switches back in a finally block, so the tests after it
 * still run as the administrator.
 */
using System;
using Xunit;

/// <summary>
/// Tests in one xUnit collection run one after another. These tests need that, because they change
/// shared database rows and the sign-in state of the same Site.
/// </summary>
[Collection("site")]
public class ProductionDeliveriesPaymentsTests
{
    /// <summary>
    /// Sign-in state lives on this object, so a SignIn call affects every later Get.
    /// </summary>
    private readonly Site site;

    public ProductionDeliveriesPaymentsTests(Site site) { this.site = site; }

    /// <summary>
    /// Builds "application/{page}?k1=v1&amp;k2=v2&amp;" from alternating key and value arguments
    /// and returns the response body. Only values are URL-escaped, and a trailing '&amp;' is left
    /// on. An odd number of arguments throws IndexOutOfRangeException at pairs[i + 1]. Example:
    /// Get("x.aspx", "a", "1 2") requests "application/x.aspx?a=1%202&amp;".
    /// </summary>
    string Get(string page, params string[] pairs)
    {
        var q = new System.Text.StringBuilder("application/" + page + "?");
        for (int i = 0; i < pairs.Length; i += 2) q.Append(pairs[i]).Append('=').Append(Uri.EscapeDataString(pairs[i + 1])).Append('&');
        return site.Get(q.ToString());
    }

    /// <summary>
    /// Today's date in the yyyy-MM-dd form the pages take, computed once when the class is first
    /// used.
    /// </summary>
    static readonly string Today = DateTime.Today.ToString("yyyy-MM-dd");

    /// <summary>A new customer of manager 1 with opening arrears; its id.</summary>
    string Customer(string no, string name, string arrears)
    {
        // The save response isn't checked. The id is read back by customer number, so each test
        // uses its own number.
        Get("customerfiles.aspx", "type", "get5", "strmanagerid", "1", "strcustno", no, "strcustname", name, "strcity", "1", "strlevel", "2",
            "strcontactor", "钱七", "strmoblie", "139", "strtele", "0573", "strfax", "", "strarrearage", arrears, "straddress", "嘉兴",
            "strbusaddress", "", "strmailaddress", "", "strmaxordernum", "0");
        return site.Query("select custom_id from Custom where custom_no='" + no + "'");
    }

    /// <summary>
    /// Payments on two earlier days and today: the daily report lists each of today's records with the arrears
    /// before the day, the sales report totals its last column, and deleting today's payment takes only its own
    /// record (not the opening arrears of the same day).
    /// </summary>
    [Fact]
    public void TheDailyReportTheSalesTotalsAndADeletedPaymentKeepTheArrearsRight()
    {
        // The opening arrears of 500 become this customer's first HistoryArrearage record.
        string customer = Customer("Q001", "舟山渔具", "500");
        // Payments of 100, 50 and 20, made two days ago, yesterday and today, in date order.
        foreach (var pay in new[] { Tuple.Create(-2, "100"), Tuple.Create(-1, "50"), Tuple.Create(0, "20") })
        {
            // The customerid parameter takes the customer's name, not its id.
            Assert.Contains("保存成功", Get("salePayment.aspx", "type", "get3", "customerid", "舟山渔具", "managerid", "1",
                "paydate", DateTime.Today.AddDays(pay.Item1).ToString("yyyy-MM-dd"), "payamount", pay.Item2, "remark", ""));
        }
        // Each payment adds a record holding the running arrears: 500 − 100 = 400, 400 − 50 = 350,
        // 350 − 20 = 330.
        Assert.Equal("500.00,400.00,350.00,330.00", site.Query("select group_concat(arrearage_money order by arrearage_id) from HistoryArrearage where custom_id=" + customer));

        // Today's two records (the opening arrears and the payment), each after yesterday's 350.
        string daily = Get("saledailyreport.aspx", "type", "get1", "strdate", Today);
        // A count of exactly two rules out either record showing the opening 500 or the closing
        // 330 in place of 350.
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(daily, "\"舟山渔具\",\"350.00\"").Count);
        // The printed daily report names the customer once per record.
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(Get("printtemplate.aspx", "action", "saledailyreport", "strdate", Today), "舟山渔具").Count);

        // The totals row's last column (累计回款) adds up the managers' rows.
        var cells = System.Text.RegularExpressions.Regex.Matches(Get("printtemplate.aspx", "action", "salereport", "date", Today), "'data12':'([0-9.]+)'");
        double rows = 0;
        // Sums every row but the totals row. For example, rows of 120.00 and 20.00 give 140,
        // formatted as "140.00".
        for (int i = 0; i < cells.Count - 1; i++) rows += double.Parse(cells[i].Groups[1].Value);
        // The manager rows must carry some payment, so the comparison below is not a trivial 0.00
        // = 0.00.
        Assert.True(rows > 0);
        Assert.Equal(rows.ToString("0.00"), cells[cells.Count - 1].Groups[1].Value);

        // The highest payment id of this customer is today's payment of 20, the last one saved.
        Get("salePayment.aspx", "type", "delpayment", "strid", site.Query("select max(payment_id) from PayMent where custom_id=" + customer));
        // Only the 330 record goes. The two earlier days and today's opening 500 stay.
        Assert.Equal("500.00,400.00,350.00", site.Query("select group_concat(arrearage_money order by arrearage_id) from HistoryArrearage where custom_id=" + customer));
    }

    /// <summary>
    /// Whose orders are listed, and who may restore the database, come from the signed-in user, whatever the
    /// request says: a user who sees only their own orders does not get another's by asking for all of them.
    /// </summary>
    [Fact]
    public void TheSignedInUserDecidesWhatIsListedAndWhoRestores()
    {
        // The customer's id isn't kept, because the order is found below through its user.
        Customer("P101", "桐乡毛纺", "0");
        // Contract for the customer, saved before the order sheet. The response isn't checked.
        Get("PContractData.aspx", "type", "addcontract", "conId", "HT-P101", "custom", "桐乡毛纺", "ContrantType", "1", "ydata", "2030-12-31", "createData", "2026-01-01",
            "Contractcontent", "c", "mday", "10", "broud", "", "broudin", "", "broudout", "", "limitdata", "", "kaution", "", "cpType", "0", "state", "1");
        // The order sheet is sent as '#'-separated fields ending in '^', while the administrator
        // is signed in.
        Assert.Equal("true", Get("BookinSheetData.aspx", "type", "addsheet", "addsheetdata", Today + "#桐乡毛纺#" + Today + "#1$2#75D#灰#60#10#12#1#经编#^"));
        // The order is taken as the latest one of user 1.
        string order = site.Query("select max(order_id) from Orderlist where user_id=1");
        string line = site.Query("select max(orderdetail_id) from OrderDetail where orderlist_id=" + order);
        // Direct database change that lowers user 2's power before the sign-in below.
        site.Query("update userinfo set userpower=0 where user_id=2");
        // Every Get until the finally block runs as this user.
        site.SignIn("zhangsan", "123456");
        try
        {
            // Asks for user 1's orders. The order still must not appear, so the listing goes by
            // the signed-in user and not by the uid parameter.
            Assert.DoesNotContain("<row id=\"" + order + "\">", Get("BookinSheetData.aspx", "type", "getallbookinsheet", "order_valid", "0", "vis", "1", "uid", "1", "page", "1", "rows", "100"));
            // Same check for the order lines offered to production tasks.
            Assert.DoesNotContain("<row id=\"" + line + "\">", Get("saleTask.aspx", "action", "order", "uid", "1", "vis", "1", "ids", "0", "wsp", "1"));
            // The refusal is "false", not the "filefalse" the administrator gets for the same
            // backup name, so it comes before any backup file is looked for.
            Assert.Equal("false", Get("backupdata.aspx", "type", "restoredata", "uid", "1", "remark", "", "bakname", "2001-01-01"));
        }
        finally
        {
            // Signs back in as the administrator even when an assertion fails, so later tests keep
            // full rights.
            site.SignIn("admin", "admin");
        }
        // As the administrator, the same listings with another uid and vis=0 do show the order and
        // the line.
        Assert.Contains("<row id=\"" + order + "\">", Get("BookinSheetData.aspx", "type", "getallbookinsheet", "order_valid", "0", "vis", "0", "uid", "2", "page", "1", "rows", "100"));
        Assert.Contains("<row id=\"" + line + "\">", Get("saleTask.aspx", "action", "order", "uid", "2", "vis", "0", "ids", "0", "wsp", "1"));
    }

    /// <summary>
    /// A whole run: order, production task, production output, delivery note, approval, payment; the arrears
    /// each step leaves, the ledger and the reports that show them.
    /// </summary>
    [Fact]
    public void AnOrderIsProducedDeliveredApprovedAndPaid()
    {
        // Opening arrears of 1000, the base of the 1660 and 1360 checked below.
        string customer = Customer("P001", "嘉兴经编", "1000");
        Get("PContractData.aspx", "type", "addcontract", "conId", "HT-P001", "custom", "嘉兴经编", "ContrantType", "1", "ydata", "2030-12-31", "createData", "2026-01-01",
            "Contractcontent", "c", "mday", "10", "broud", "", "broudin", "", "broudout", "", "limitdata", "", "kaution", "", "cpType", "0", "state", "1");
        Assert.Equal("true", Get("BookinSheetData.aspx", "type", "addsheet", "uid", "1", "addsheetdata", Today + "#嘉兴经编#" + Today + "#1$2#75D#灰#60#10#12#1#经编#^"));
        // The order sheet response carries no id, so the new line is found through this customer's
        // orders.
        string line = site.Query("select max(d.orderdetail_id) from OrderDetail d join Orderlist o on o.order_id=d.orderlist_id where o.custom_id=" + customer);

        // Production task.
        Assert.Contains("<row id=\"" + line + "\">", Get("saleTask.aspx", "action", "order", "uid", "1", "vis", "1", "ids", "0", "wsp", "1"));
        // tid 0 creates a new task. The task list item is the order line id followed by "/60/1".
        Assert.Contains("result :\"1\"", Get("saleTask.aspx", "action", "save", "tid", "0", "tno", "T-P001", "tdate", Today, "tasklist", line + "/60/1", "userid", "1", "del", "0"));
        string task = site.Query("select task_id from tasklist where task_no='T-P001'");
        // Saving the task flags the order line with task_flag 1.
        Assert.Equal("1", site.Query("select task_flag from OrderDetail where orderdetail_id=" + line));
        Assert.Contains("<cell>T-P001</cell>", Get("saleTask.aspx", "action", "main", "uid", "1", "vis", "1", "rows", "10", "page", "1"));
        Assert.Contains("<cell>嘉兴经编</cell>", Get("saleTask.aspx", "action", "sub", "id", task));
        Assert.Contains("<cell>锦纶短纤</cell>", Get("saleTask.aspx", "action", "task", "tid", task));
        // Searching by customer text finds the task with empty text or a part of the name, and not
        // with text the name lacks.
        Assert.Contains("<cell>T-P001</cell>", Get("saleTask.aspx", "action", "tasksearch", "ctm", "", "begin", Today, "end", Today, "rows", "10", "page", "1"));
        Assert.Contains("<cell>T-P001</cell>", Get("saleTask.aspx", "action", "tasksearch", "ctm", "嘉兴", "begin", Today, "end", Today, "rows", "10", "page", "1"));
        Assert.DoesNotContain("<cell>T-P001</cell>", Get("saleTask.aspx", "action", "tasksearch", "ctm", "绍兴", "begin", Today, "end", Today, "rows", "10", "page", "1"));
        // Passing the task id edits the task. Here the list item starts with the task detail id
        // rather than the order line id, and changes 60 to 55.
        Assert.Contains("result :\"1\"", Get("saleTask.aspx", "action", "save", "tid", task, "tno", "T-P001", "tdate", Today, "tasklist",
            site.Query("select taskdetail_id from taskdetail where task_id=" + task) + "/55/2", "userid", "1", "del", "0"));
        // The task has one detail row, so the query returns a single value.
        Assert.Equal("55.00", site.Query("select task_number from taskdetail where task_id=" + task));

        // Production output.
        Assert.Contains("<row id=\"" + line + "\">", Get("producestatics.aspx", "action", "order", "uid", "1", "vis", "1", "rows", "10", "page", "1"));
        Assert.Contains("<row id=\"" + line + "\">", Get("producestatics.aspx", "action", "sorder", "custom", "嘉兴", "model", "75D", "uid", "1", "vis", "1", "rows", "10", "page", "1"));
        // oper add with rowid 0 creates the output record. The edit below uses its produce id and
        // changes the weight from 50 to 55.
        Assert.Contains("result :\"1\"", Get("producestatics.aspx", "action", "save", "oper", "add", "userid", "1", "pw", "50", "pnum", "2", "pdate", Today, "rowid", "0", "oid", line, "pshop", "1"));
        string produce = site.Query("select produce_id from produce where orderdetail_id=" + line);
        Assert.Contains("result :\"1\"", Get("producestatics.aspx", "action", "save", "oper", "edit", "userid", "1", "pw", "55", "pnum", "2", "pdate", Today, "rowid", produce, "oid", line, "pshop", "1"));
        Assert.Equal("55.00", site.Query("select produce_weight from produce where produce_id=" + produce));
        Assert.Contains("<cell>嘉兴经编</cell>", Get("producestatics.aspx", "action", "produce", "uid", "1", "vis", "1", "rows", "10", "page", "1"));

        // Delivery note: made, listed, edited and approved; the approval leaves the running arrears 1000 + 55 × 12 = 1660.
        Assert.Contains("嘉兴经编", Get("saleSendOutGoods.aspx", "type", "get1"));
        Assert.Contains("嘉兴经编", Get("saleSendOutGoods.aspx", "type", "get4", "strid", "0", "strcustid", customer));
        Assert.Contains("嘉兴经编", Get("saleSendOutGoods.aspx", "type", "get9", "strcustname", "嘉兴经编", "startdate", Today, "enddate", Today));
        Assert.Contains("送货", Get("saleSendOutGoods.aspx", "type", "get6"));
        // Creates note D-P001 for the order line with 50.
        Assert.Contains("result :\"1\"", Get("saleSendOutGoods.aspx", "type", "get5", "deliverno", "D-P001", "customerid", customer, "deliverdate", Today, "delivertype", "1", "deliverlist", line + "/50/2/1"));
        string note = site.Query("select deliver_id from DeliverList where deliver_no='D-P001'");
        Assert.Contains("\"D-P001\"", Get("saleSendOutGoods.aspx", "type", "get2"));
        Assert.Contains("\"50.00\"", Get("saleSendOutGoods.aspx", "type", "get3", "strid", note));
        string detail = site.Query("select deliverdetail_id from DeliverDetail where deliver_id=" + note);
        // Edits the note: its detail becomes 55, the type becomes 2, and deliverproval 1 approves
        // it. The money is 660 = 55 × 12.
        Assert.Contains("保存成功", Get("saleSendOutGoods.aspx", "type", "get7", "deliverid", note, "deliverno", "D-P001", "customerid", customer, "deliverdate", Today,
            "delivertype", "2", "deliverproval", "1", "addlist", "", "modilist", detail + "/55/2/1", "dellist", "", "managerid", "1", "subcount", "55", "submoney", "660"));
        Assert.Equal("55.00\t1\t2", site.Query("select d.deliver_weight, l.deliver_proval, l.delivertype_id from DeliverDetail d join DeliverList l on l.deliver_id=d.deliver_id where l.deliver_id=" + note));
        // The latest arrears record carries the new total 1000 + 660 = 1660, along with the note's
        // weight and money.
        Assert.Equal("1660.00\t55.00\t660.00", site.Query("select arrearage_money, weight, balance from HistoryArrearage where custom_id=" + customer + " order by arrearage_id desc limit 1"));
        Assert.Contains("\"已审核\"", Get("saleSendOutGoods.aspx", "type", "get10", "strcustname", "嘉兴经编", "startdate", Today, "enddate", Today));
        // Marks the order line delivered.
        Assert.Contains("保存成功", Get("saleSendOutGoods.aspx", "type", "changedeliverflag", "orderdetailid", line));
        Assert.Equal("1", site.Query("select deliver_flag from OrderDetail where orderdetail_id=" + line));

        // Payment: the arrears go down to 1360; the ledger, the month's arrears and the reports follow.
        Assert.Contains("嘉兴经编", Get("salePayment.aspx", "type", "get2"));
        // Pays 300: 1660 − 300 = 1360. customerid again takes the name.
        Assert.Contains("保存成功", Get("salePayment.aspx", "type", "get3", "customerid", "嘉兴经编", "managerid", "1", "paydate", Today, "payamount", "300", "remark", "回款"));
        Assert.Equal("1360.00", site.Query("select arrearage_money from HistoryArrearage where custom_id=" + customer + " order by arrearage_id desc limit 1"));
        string ledger = Get("salePayment.aspx", "type", "get1", "strcustname", "嘉兴经编", "startdate", Today, "enddate", Today);
        // The delivery's money; each line shows the arrears at the end of its day.
        Assert.Contains("\"锦纶短纤 灰 75D\",\"55.00\",\"12.00\",\"K\",\"660.00\"", ledger);
        // The ledger line for the payment shows the arrears at the end of today.
        Assert.Contains("\"300.00\",\"1360.00\"", ledger);
        // get4 looks up by name up to a date, and get5 by customer and manager id. Both return the
        // current arrears.
        Assert.Equal("{result :\"1\",returnval :\"1360.00\"}", Get("salePayment.aspx", "type", "get4", "strcustname", "嘉兴经编", "enddate", Today));
        Assert.Equal("{result :\"1\",returnval :\"1360.00\"}", Get("salePayment.aspx", "type", "get5", "strcustomerid", customer, "strmanagerid", "1"));
        Assert.Contains("嘉兴经编", Get("saledailyreport.aspx", "type", "get1", "strdate", Today));
        Assert.Contains("<cell>嘉兴经编</cell>", Get("ReportData.aspx", "type", "getreportbymanager", "managerid", "1", "page", "1", "rows", "10"));
        Assert.Contains("<cell>嘉兴经编</cell>", Get("ReportData.aspx", "type", "lookupbymanager", "lookupdate", Today, "managerid", "1", "page", "1", "rows", "10"));
        Assert.Contains("1:'王经理'", Get("ReportData.aspx", "type", "getManager"));
        Assert.Contains("data2:\"嘉兴经编\"", Get("Preportdata.aspx", "type", "getreportbymanager", "managerid", "1"));
        Assert.Contains("data2:\"嘉兴经编\"", Get("Preportdata.aspx", "type", "lookupbymanager", "lookupdate", Today, "managerid", "1"));
        Assert.Contains("嘉兴经编", site.Get("application/test.aspx"));

        // Daily deliveries and the printouts.
        Assert.Contains("<cell>嘉兴经编</cell>", Get("dailydeliver.aspx", "action", "daily", "begin", Today, "end", Today, "kb", "1", "workshop", "1", "pricelist", "-1", "price", "0"));
        // A range starting yesterday, with workshop -1 rather than 1, still includes today's
        // delivery.
        Assert.Contains("<cell>嘉兴经编</cell>", Get("dailydeliver.aspx", "action", "daily", "begin", DateTime.Today.AddDays(-1).ToString("yyyy-MM-dd"), "end", Today, "kb", "1", "workshop", "-1", "pricelist", "-1", "price", "0"));
        Assert.Contains("一号生产线", Get("dailydeliver.aspx", "action", "bind"));
        Assert.Contains("嘉兴经编", Get("print_py.aspx", "action", "get1", "customername", "嘉兴经编", "productid", "2", "startdate", Today, "enddate", Today));
        Assert.Contains("销售回款明细账", Get("print_py.aspx", "action", "get2", "strcustname", "嘉兴经编", "startdate", Today, "enddate", Today, "foot", "1"));
        Assert.Contains("tno:\"T-P001\"", Get("printtemplate.aspx", "action", "saletask", "tid", task));
        Assert.Contains("王经理", Get("printtemplate.aspx", "action", "salereport", "date", Today));
        Assert.Contains("嘉兴经编", Get("printtemplate.aspx", "action", "dailydeliver", "begin", Today, "end", Today, "kb", "-1", "workshop", "-1", "pricelist", "-1", "price", "0"));
        Assert.Contains("嘉兴经编", Get("printtemplate.aspx", "action", "saledailyreport", "strdate", Today));
        Assert.Contains("嘉兴经编", Get("printtemplate.aspx", "action", "salesendout", "deliverid", note));
        Assert.Contains("嘉兴经编", Get("printtemplate.aspx", "action", "custom", "managerid", "1", "cityid", "1"));

        // Deleting the payment and the note gives the arrears back to 1000; the output and the task go too.
        Get("salePayment.aspx", "type", "delpayment", "strid", site.Query("select payment_id from PayMent where custom_id=" + customer));
        Assert.Equal("1660.00", site.Query("select arrearage_money from HistoryArrearage where custom_id=" + customer + " order by arrearage_id desc limit 1"));
        // Deleting the note takes back its 660: 1660 − 660 = 1000.
        Assert.Contains("删除成功", Get("saleSendOutGoods.aspx", "type", "get8", "deliverid", note));
        Assert.Equal("1000.00", site.Query("select arrearage_money from HistoryArrearage where custom_id=" + customer + " order by arrearage_id desc limit 1"));
        // Output and task are removed last, after the note that used the order line.
        Assert.Contains("result :\"1\"", Get("producestatics.aspx", "action", "del", "rowid", produce, "oid", line));
        Assert.Equal("0", site.Query("select count(*) from produce where orderdetail_id=" + line));
        Assert.Contains("result :\"1\"", Get("saleTask.aspx", "action", "del", "tid", task));
        Assert.Equal("0", site.Query("select count(*) from tasklist where task_id=" + task));
    }
}
