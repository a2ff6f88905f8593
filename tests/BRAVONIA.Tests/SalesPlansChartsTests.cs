/*
 * Checks the sales plan, sales board, comparison, report, backup and chart pages against data the
 * tests write straight into the database. Sales() replaces every delivery and payment row with a
 * fixed set, so the totals the pages compute can be worked out by hand. Row builds the exact grid
 * row the plan pages must contain. The chart test also downloads each image a chart page produces
 * and counts its coloured pixels. Tests share the database with the other class in the collection,
 * so Sales() and the plan test first clear the tables they fill.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

/// <summary>
/// Running in the same collection keeps these table wipes from overlapping the other class's tests.
/// </summary>
[Collection("site")]
public class SalesPlansChartsTests
{
    private readonly Site site;

    public SalesPlansChartsTests(Site site) { this.site = site; }

    /// <summary>
    /// Same query building as the other test class, but the caller gives the full relative path
    /// including its folder.
    /// </summary>
    string Get(string page, params string[] pairs)
    {
        var q = new System.Text.StringBuilder(page + "?");
        for (int i = 0; i < pairs.Length; i += 2) q.Append(pairs[i]).Append('=').Append(Uri.EscapeDataString(pairs[i + 1])).Append('&');
        return site.Get(q.ToString());
    }

    static readonly string Today = DateTime.Today.ToString("yyyy-MM-dd");
    /// <summary>
    /// Month number from 1 to 12. Row puts the value in this month's cell.
    /// </summary>
    static readonly int Month = DateTime.Today.Month;

    /// <summary>A grid row of the plan page: the name, 12 month cells (one of them filled) and the total.</summary>
    static string Row(string id, string name, int month, string value)
    {
        // The given month holds the value, and every other month holds a single space. The total
        // cell equals the value, since only one month is filled. Example: month 3 with "50.00"
        // gives two spaces, "50.00", nine spaces, then "50.00".
        return "<row id=\"" + id + "\"><cell>" + name + "</cell>" + string.Concat(Enumerable.Range(1, 12).Select(m => "<cell>" + (m == month ? value : " ") + "</cell>"))
            + "<cell>" + value + "</cell></row>";
    }

    /// <summary>
    /// Approved delivery notes this month: manager 1 30 t of 涤纶长丝 and 20 t of 锦纶短纤, manager 2 15 t of 涤纶长丝; one of
    /// last year and one not approved, which this year's sales leave out; a payment of 400 by manager 1 (customer 999, whom
    /// no other test has).
    /// </summary>
    void Sales()
    {
        site.Query("delete from DeliverDetail; delete from DeliverList; delete from PayMent; delete from OrderDetail where orderdetail_id>900;"
            + "insert into OrderDetail (orderdetail_id, orderlist_id, product_id) values (901, 0, 1), (902, 0, 2);"
            + "insert into DeliverList (deliver_id, deliver_no, custom_id, deliver_date, manager_id, deliver_proval) values"
            + " (901, 'S1', 999, curdate(), 1, 1), (902, 'S2', 999, curdate(), 2, 1), (903, 'S3', 999, curdate(), 1, 0), (904, 'S4', 999, curdate() - interval 1 year, 1, 1);"
            + "insert into DeliverDetail (deliver_id, orderdetail_id, deliver_weight) values (901, 901, 30), (901, 902, 20), (902, 901, 15), (903, 901, 99), (904, 901, 7);"
            + "insert into PayMent (custom_id, manager_id, payment_money, payment_date) values (999, 1, 400, curdate());");
    }

    [Fact]
    public void SalesShowPerManagerProductAndMonth()
    {
        Sales();
        string mine = Get("application/saleplan.aspx", "action", "sale", "date", Today, "mid", "1");
        // Total row id -1 is manager 1's 30 + 20.
        Assert.Contains(Row("-1", "总销售", Month, "50.00"), mine);
        Assert.Contains(Row("1", "涤纶长丝", Month, "30.00"), mine);
        Assert.Contains(Row("2", "锦纶短纤", Month, "20.00"), mine);
        // Company-wide sales with no manager: product 1 is 30 + 15.
        Assert.Contains(Row("1", "涤纶长丝", Month, "45.00"), Get("application/saleplan.aspx", "action", "csale", "date", Today));
        // A year back, manager 1 has only note 904's 7.
        Assert.Contains("<cell>7.00</cell>", Get("application/saleplan.aspx", "action", "sale", "date", DateTime.Today.AddYears(-1).ToString("yyyy-MM-dd"), "mid", "1"));

        Assert.Contains("<item id=\"2\" classname=\"李经理\" />", Get("application/saleplanboard.aspx", "action", "tree"));
        // mid 0 covers all managers: 50 + 15 = 65. The cell is an HTML link, escaped inside the
        // XML.
        Assert.Contains("<cell>-1</cell><cell>&lt;a href='../pages/saledetail.htm?date=all&amp;pid=-1&amp;mid=0'&gt;总销售&lt;/a&gt;</cell><cell>65.00</cell>", Get("application/saleplanboard.aspx", "action", "total", "mid", "0"));
        Assert.Contains("总销售&lt;/a&gt;</cell><cell>50.00</cell>", Get("application/saleplanboard.aspx", "action", "total", "mid", "1"));
        Assert.Contains("涤纶长丝&lt;/a&gt;</cell><cell>45.00</cell>", Get("application/saleplanboard.aspx", "action", "month", "mid", "0"));
        Assert.Contains("锦纶短纤&lt;/a&gt;</cell><cell>20.00</cell>", Get("application/saleplanboard.aspx", "action", "month", "mid", "1"));

        // A range from yesterday to today. Manager 1 shows 50 delivered and the 400 paid, and
        // manager 2 shows 15 and no payment.
        Assert.Contains("<row id=\"1\"><cell>1</cell><cell>王经理</cell><cell>50.00</cell><cell>400.00</cell></row><row id=\"2\"><cell>2</cell><cell>李经理</cell><cell>15.00</cell><cell>0.00</cell></row>",
            Get("application/salecomparison.aspx", "action", "main", "begin", DateTime.Today.AddDays(-1).ToString("yyyy-MM-dd"), "end", Today, "rows", "10", "page", "1"));
        Assert.Contains("<row id=\"2\"><cell>2</cell><cell>锦纶短纤</cell><cell>20.00</cell>", Get("application/salecomparison.aspx", "action", "sub", "mid", "1", "begin", Today, "end", Today));
        // Any four numbers may sit between the name and the payments.
        Assert.Matches("<row id=\"1\"><cell>1</cell><cell>王经理</cell>(<cell>[0-9.]+</cell>){4}<cell>400.00</cell>", Get("application/salereport.aspx", "action", "manager", "date", Today, "rows", "10", "page", "1"));
    }

    [Fact]
    public void PlansAreAddedChangedAndListed()
    {
        // Empties all three plan tables, so counts and single-row queries below are exact.
        site.Query("delete from CompanyPlan; delete from PersonPlan; delete from PersonallPlan;");
        string year = DateTime.Today.Year + "-01-01";
        Assert.Contains("'id':'2','val':'锦纶短纤'", Get("application/saleplan.aspx", "action", "bind"));
        Assert.Contains("<item id=\"1\" classname=\"王经理\" />", Get("application/saleplan.aspx", "action", "tree"));

        Assert.Contains("公司计划添加成功", Get("application/saleplan.aspx", "action", "company", "oper", "pcadd", "pid", "1", "pnum", "500", "pdate", year, "rowid", ""));
        // A second company plan for the same product and year is refused, even with another
        // amount.
        Assert.Contains("计划已经存在", Get("application/saleplan.aspx", "action", "company", "oper", "pcadd", "pid", "1", "pnum", "600", "pdate", year, "rowid", ""));
        string plan = site.Query("select companyplan_id from CompanyPlan");
        // Editing by row id changes both the product and the amount.
        Assert.Contains("公司计划修改成功", Get("application/saleplan.aspx", "action", "company", "oper", "pcedit", "pid", "2", "pnum", "300", "pdate", year, "rowid", plan));
        Assert.Contains("<cell>锦纶短纤</cell><cell>300.00</cell><cell>" + year + "</cell>", Get("application/saleplan.aspx", "action", "cplan"));
        Assert.Contains("删除公司计划成功", Get("application/saleplan.aspx", "action", "cdel", "rowid", plan));
        Assert.Equal("0", site.Query("select count(*) from CompanyPlan"));

        Assert.Contains("公司计划添加成功", Get("application/saleplan.aspx", "action", "person", "mid", "1", "oper", "padd", "pid", "1", "pnum", "40", "pdate", Today));
        Assert.Contains("公司计划添加成功", Get("application/saleplan.aspx", "action", "person", "mid", "1", "oper", "pdetail", "pid", "1", "pnum", "100", "pdate", Today));
        // A second month total for the same manager, product and date is refused.
        Assert.Contains("月份总计划已经存在", Get("application/saleplan.aspx", "action", "person", "mid", "1", "oper", "pdetail", "pid", "1", "pnum", "100", "pdate", Today));
        // A cell is written, then changed; its column is the month + 1.
        string column = (Month + 1).ToString();
        Assert.Contains("个人计划修改成功", Get("application/saleplan.aspx", "action", "cell", "rowid", "2", "mid", "1", "icol", column, "value", "60"));
        // The second write replaces 60 with 70 in the same PersonPlan row, as the query below
        // confirms.
        Assert.Contains("个人计划修改成功", Get("application/saleplan.aspx", "action", "cell", "rowid", "2", "mid", "1", "icol", column, "value", "70"));
        // Row -1 is the total plan row.
        Assert.Contains("个人计划修改成功", Get("application/saleplan.aspx", "action", "cell", "rowid", "-1", "mid", "1", "icol", column, "value", "90"));
        string grid = Get("application/saleplan.aspx", "action", "plan", "mid", "1");
        Assert.Contains(Row("2", "锦纶短纤", Month, "70.00"), grid);
        // The 40 given through padd shows in the month cell for product 1.
        Assert.Contains(Row("1", "涤纶长丝", Month, "40.00"), grid);
        Assert.Contains(Row("-1", "总计划", Month, "90.00"), grid);
        Assert.Equal("70.00", site.Query("select personplan_num from PersonPlan where product_id=2"));
        // Another manager's plans for the same product and month are that manager's own.
        Assert.Contains("公司计划添加成功", Get("application/saleplan.aspx", "action", "person", "mid", "2", "oper", "padd", "pid", "1", "pnum", "30", "pdate", Today));
        Assert.Contains("公司计划添加成功", Get("application/saleplan.aspx", "action", "person", "mid", "2", "oper", "pdetail", "pid", "1", "pnum", "80", "pdate", Today));
        // Rows come back joined by newlines.
        Assert.Equal("1\n2", site.Query("select manager_id from PersonPlan where product_id=1 order by manager_id"));
        Assert.Equal("80.00", site.Query("select personallplan_num from PersonallPlan where manager_id=2"));
        // Deleting a missing plan id gives result 0.
        Assert.Contains("result :\"0\"", Get("application/saleplan.aspx", "action", "cdel", "rowid", "999999"));
    }

    [Fact]
    public void ABackupThenAChangeThenARestoreGivesTheDatabaseBack()
    {
        // The '&' in the remark is URL-escaped by Get, stored as it is, and shown as &amp; in the
        // XML grid below.
        Assert.Equal("true", Get("application/backupdata.aspx", "type", "backupdata", "uid", "1", "remark", "夜&间"));
        // Time of the latest backup, formatted so it can be parsed and also passed back as the
        // backup name.
        string taken = site.Query("select date_format(max(backupdate), '%Y-%m-%d %H:%i:%s') from backupinfo where backuptype='备份'");
        // The backup file is named after that time as yyyyMMddHHmmss.bak, under src/backup in
        // Site.Root.
        Assert.True(File.Exists(Path.Combine(Site.Root, "src", "backup", DateTime.Parse(taken).ToString("yyyyMMddHHmmss") + ".bak")));
        Assert.Contains("<cell>备份</cell><cell>1</cell><cell>admin</cell><cell>夜&amp;间</cell>", Get("application/backupdata.aspx", "type", "getallbackup", "page", "1", "rows", "10"));
        Assert.Contains("<cell>夜&amp;间</cell>", Get("application/backupdata.aspx", "type", "getbackupbydate", "backupDate", Today, "page", "1", "rows", "10"));
        Assert.Contains("无数据", Get("application/backupdata.aspx", "type", "getbackupbydate", "backupDate", "2001-01-01", "page", "1", "rows", "10"));

        // Change made after the backup, which the restore must undo.
        site.Query("update Product set product_name='改过' where product_id=1");
        Assert.Equal("true", Get("application/backupdata.aspx", "type", "restoredata", "uid", "1", "remark", "还原", "bakname", taken));
        Assert.Equal("涤纶长丝", site.Query("select product_name from Product where product_id=1"));
        // The restore itself is logged as the newest backupinfo row.
        Assert.Equal("还原", site.Query("select backuptype from backupinfo order by backupinfo_id desc limit 1"));
        // An unknown backup name gives "filefalse".
        Assert.Equal("filefalse", Get("application/backupdata.aspx", "type", "restoredata", "uid", "1", "remark", "", "bakname", "2001-01-01"));
    }

    [Fact]
    public void EachChartPageWritesItsImage()
    {
        Sales();
        // A company plan for product 1 this year, so the plan-based charts have data next to the
        // sales.
        site.Query("insert into CompanyPlan (product_id, companyplan_num, companyplan_year) values (1, 300, curdate());");
        var images = new System.Collections.Generic.List<string>();
        foreach (string page in new[] { "compmanagerchart.aspx?type=comp&mid=0&begin=" + Today + "&end=" + Today,
            "comptimechart.aspx?type=comptime&mid=0&begin=" + DateTime.Today.AddYears(-1).ToString("yyyy-MM-dd") + "&end=" + Today,
            "monthchart.aspx?type=month&mid=0&title=cboard", "monthchart.aspx?type=month&mid=1&title=pboard",
            "totalchart.aspx?type=total&mid=0&title=cboard", "totalchart.aspx?type=total&mid=1&title=pboard" })
        {
            // The page answers with an img path relative to pages/. The captured part under
            // application/temp is fetched from the site root.
            Match img = Regex.Match(site.Get("pages/" + page), "<img src='\\.\\./(application/temp/\\w+\\.jpg)'");
            Assert.True(img.Success, page);
            // Each request gets an image of its own, however close together the requests come.
            Assert.DoesNotContain(img.Groups[1].Value, images);
            images.Add(img.Groups[1].Value);
            // Blocks on the download and decodes the bytes as a bitmap.
            using (var image = new Bitmap(new MemoryStream(site.Http.GetByteArrayAsync(img.Groups[1].Value).Result)))
            {
                // Bars, lines or slices in colour on the white ground.
                int coloured = 0;
                // Samples every other pixel in both directions, a quarter of the image.
                for (int x = 0; x < image.Width; x += 2)
                    for (int y = 0; y < image.Height; y += 2)
                    {
                        Color c = image.GetPixel(x, y);
                        // A pixel's colourfulness is its largest channel minus its smallest.
                        // (255,0,0) gives 255 and counts, while grey (128,128,128) or white gives
                        // 0 and doesn't.
                        if (Math.Max(c.R, Math.Max(c.G, c.B)) - Math.Min(c.R, Math.Min(c.G, c.B)) > 60) coloured++;
                    }
                // More than 100 sampled pixels must be coloured.
                Assert.True(coloured > 100, page);
            }
        }
    }

    [Fact]
    public void SeriesKeepTheChartsColoursWhenNoColoursAreConfigured()
    {
        // One series with no colour set.
        var series = new dotnetCHARTING.SeriesCollection { new dotnetCHARTING.Series() };
        var colours = new BRAVONIA.application.dotnetCHARTINGManagement();
        // The first call's result is ignored. The second call must return the very collection it
        // was given.
        colours.SetSeriesColor(series);
        Assert.Same(series, colours.SetSeriesColor(series));
    }
}
