/*
 * Checks the BRAVONIA data access in two ways. RewritingTests calls TSql.Rewrite directly and
 * compares each T-SQL input with the exact MariaDB text expected back, where every statement ends
 * in a semicolon and a newline. UsersAndDictionariesTests joins the "site" collection, so all its
 * tests share one Site, its cookie-held admin session and the database loaded when that Site was
 * built. Those tests drive the .aspx pages over HTTP, then read the tables through Site.Query to
 * confirm what each page wrote.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using DBUnitity;
using TSqlOnMariaDb;
using Xunit;

public class RewritingTests
{
    [Fact]
    public void TheStandInRewritesTheTSqlConstructsThePagesUse()
    {
        // Bracketed identifiers become backticks, but brackets inside a quoted literal are left as
        // they are.
        Assert.Equal("select f_id from `Level` where f_name='[x]';\n", TSql.Rewrite("select f_id from [Level] where f_name='[x]'"));
        // exec becomes CALL and its bare arguments are wrapped in parentheses.
        Assert.Equal("CALL p_power(5);\n", TSql.Rewrite("exec p_power 5"));
        // The dbo. prefix is dropped, and the doubled quotes inside the SQL string argument stay
        // doubled.
        Assert.Equal("CALL p_page_split('select 1 where a=''b''',1,10);\n", TSql.Rewrite("exec dbo.p_page_split 'select 1 where a=''b''',1,10"));
        Assert.Equal("select IFNULL(sum(x),0), NOW() from t;\n", TSql.Rewrite("select isnull(sum(x),0), getdate() from dbo.t"));
        // Two statements become two lines, and @@IDENTITY maps to LAST_INSERT_ID().
        Assert.Equal("insert into t values(1);\nselect LAST_INSERT_ID();\n", TSql.Rewrite("insert into t values(1);select @@IDENTITY"));
        // The convert style number picks the format: 23 gives dashes and 111 gives slashes.
        Assert.Equal("select DATE_FORMAT(d,'%Y-%m-%d'), DATE_FORMAT(e,'%Y/%m/%d') from t;\n", TSql.Rewrite("select convert(varchar(100),d,23), CONVERT(varchar,e,111) from t"));
        // Function names and semicolons inside a string literal are not rewritten or split.
        Assert.Equal("select 'getdate() ; isnull(' from t;\n", TSql.Rewrite("select 'getdate() ; isnull(' from t"));
        // Two SELECTs with no separator between them are split into two statements, while the
        // INSERT ... SELECT on the next line stays as one.
        Assert.Equal("SELECT a FROM m;\nSELECT b FROM p;\n", TSql.Rewrite("SELECT a FROM m SELECT b FROM p"));
        Assert.Equal("insert into t (a) select b from u;\n", TSql.Rewrite("insert into t (a) select b from u"));
        // datediff(day,...) becomes DATEDIFF with its two dates swapped; datediff(month,...)
        // becomes the difference of year*12+month counts.
        Assert.Equal("select DATEDIFF(NOW(), d), ((YEAR(NOW())*12+MONTH(NOW()))-(YEAR(o)*12+MONTH(o))) from t;\n",
            TSql.Rewrite("select datediff(day,d,getdate()), datediff(month,o,getdate()) from t"));
        Assert.Equal("select a from t order by a LIMIT 1;\n", TSql.Rewrite("select top 1 a from t order by a"));
        // top 1 is moved to a LIMIT 1 at the end of its own query, including inside a subquery.
        Assert.Equal("select b, IFNULL((select c from u where u.a = t.a order by d desc LIMIT 1),0) from t;\n", TSql.Rewrite("select b, isnull((select top 1 c from u where u.a = t.a order by d desc),0) from t"));
        // Concatenation with + becomes CONCAT, and a hex literal cast to nvarchar is read as
        // UTF-16LE bytes and converted to utf8mb4.
        Assert.Equal("select 1 where n like CONCAT('%',CONVERT(CONVERT(X'61006200' USING utf16le) USING utf8mb4),'%');\n", TSql.Rewrite("select 1 where n like '%'+cast(0x61006200 as nvarchar(4000))+'%'"));
        // An empty hex literal still yields an empty X'' literal rather than an error.
        Assert.Equal("select 1 where n like CONCAT('%',CONVERT(CONVERT(X'' USING utf16le) USING utf8mb4),'%');\n", TSql.Rewrite("select 1 where n like '%'+cast(0x as nvarchar(4000))+'%'"));
        // convert(varchar(n),...) becomes CAST AS CHAR(n), and the + between strings becomes
        // CONCAT, while the numeric +1 stays a plus.
        Assert.Equal("select a from t where d=CONCAT(CAST(Year(NOW()) AS CHAR(4)),'-',CAST(Month(NOW()) AS CHAR(2))) and (YEAR(NOW())*12+MONTH(NOW()))>IFNULL(b,'0')+1;\n",
            TSql.Rewrite("select a from t where d=convert(varchar(4),Year(getdate()))+'-'+convert(varchar(2),Month(getdate())) and (YEAR(getdate())*12+MONTH(getdate()))>isnull(b,'0')+1"));
        // A month/day/year literal with a 12-hour clock is rewritten to year-month-day with a
        // 24-hour time.
        Assert.Equal("insert into t values ('2026-12-05 16:30:00');\n", TSql.Rewrite("insert into t values ('12/5/2026 4:30:00 PM')"));
        // The Replace turns the quoted page numbers into bare ones before rewriting. The result
        // shows that, unlike an ordinary literal, the query string passed to p_page_split is
        // rewritten itself.
        Assert.Equal("CALL p_page_split('select IFNULL(a,''x'') from t',1,10);\n", TSql.Rewrite("exec p_page_split 'select isnull(a,''x'') from t','1','10'".Replace("'1','10'", "1,10")));
    }
}

[Collection("site")]
public class UsersAndDictionariesTests
{
    /// <summary>
    /// The shared fixture, built once for the collection and signed in as admin.
    /// </summary>
    private readonly Site site;

    public UsersAndDictionariesTests(Site site) { this.site = site; }

    [Fact]
    public void TheDataLayerReadsSeveralResultSetsAndCountsChangedRows()
    {
        // Two statements in one call must come back as two tables in a single DataSet.
        DataSet ds = new DBConn().getDataSet("select f_name from Province order by f_id; select f_name from City where f_provinceid=1 order by f_id");
        Assert.Equal(2, ds.Tables.Count);
        Assert.Equal("浙江省", ds.Tables[0].Rows[0][0]);
        Assert.Equal(2, ds.Tables[1].Rows.Count);
        // Scalar gives its value as a string, so the count is compared as "5".
        Assert.Equal("5", new DBConn().Scalar("select count(*) from ContractType"));
        // Insert and Update return the number of affected rows, one each here.
        Assert.Equal(1, new DBConn().Insert("insert into DeliverType (f_name) values ('快递')"));
        Assert.Equal(1, new DBConn().Update("update DeliverType set f_delete=-1 where f_name='快递'"));
        // SqlClient parameter types must still work against the MariaDB connection string.
        object id = SQLHelper.ExecuteScalar(SQLHelper.txtConnectionString, CommandType.Text,
            "select f_id from Province where f_name=@name", new SqlParameter("@name", "江苏省"));
        Assert.Equal("2", id.ToString());
        // A failing statement surfaces the MariaDB client exception rather than being swallowed.
        Assert.Throws<MySqlConnector.MySqlException>(() => new DBConn().getDataSet("select * from no_such_table"));
    }

    [Fact]
    public void LoginAnswersForARightPasswordAWrongOneAndAnUnknownUser()
    {
        // A right password returns the user id and the visibility flag as name/value pairs, both 1
        // for admin.
        Assert.Equal("{result :\"1\",returnval:[{'name':'user_id','val':'1'},{'name':'user_vis','val':'1'}]}", site.Get("application/login.aspx?action=login&username=admin&password=admin"));
        // Result codes: 1 for success, 0 for a wrong password, -1 for an unknown user name.
        Assert.StartsWith("{result :\"0\"", site.Get("application/login.aspx?action=login&username=admin&password=wrong"));
        Assert.StartsWith("{result :\"-1\"", site.Get("application/login.aspx?action=login&username=nobody&password=x"));
    }

    [Fact]
    public void UsersAndTheirModulesAreManaged()
    {
        // The pvis action gives user 1's visibility flag.
        Assert.Equal("{result :\"1\",returnval :\"1\"}", site.Get("application/moduledivision.aspx?action=pvis&uid=1"));
        // Each row of the power grid is module id, module name and whether user 2 holds that
        // module (1 or 0).
        string power = site.Get("application/moduledivision.aspx?action=power&uid=2");
        Assert.Contains("<row id=\"1\"><cell>1</cell><cell>客户档案</cell><cell>1</cell></row>", power);
        Assert.Contains("<row id=\"2\"><cell>2</cell><cell>合同管理</cell><cell>0</cell></row>", power);
        Assert.Contains("<item id=\"2\" classname=\"zhangsan\" />", site.Get("application/moduledivision.aspx?action=tree"));

        // The list starts with a placeholder the page skips: user 2 keeps 1, gains 2 and 5, loses 3.
        Assert.Contains("计划保存成功", site.Get("application/moduledivision.aspx?action=save&uid=2&list=,1,2,5&pvis=1"));
        // Batch output (-B -N) puts one value per line with no header, so the kept modules read as
        // 1, 2 and 5.
        Assert.Equal("1\n2\n5", site.Query("select module_id from power where user_id=2 order by module_id"));
        // pvis=1 from the save is stored as userpower.
        Assert.Equal("1", site.Query("select userpower from userinfo where user_id=2"));
        // Saving the same modules again changes only the visibility, and that is a success too.
        Assert.Contains("result :\"1\",returnval :\"计划保存成功", site.Get("application/moduledivision.aspx?action=save&uid=2&list=,1,2,5&pvis=1"));

        // uid=0 with oper=add creates the user; the id is then read back from the table.
        Assert.Contains("保存成功", site.Get("application/moduledivision.aspx?action=user&uid=0&oper=add&uname=wangwu&psw=pw"));
        string id = site.Query("select user_id from userinfo where username='wangwu'");
        // Adding the same user name a second time is refused with result 0.
        Assert.Contains("result :\"0\"", site.Get("application/moduledivision.aspx?action=user&uid=0&oper=add&uname=wangwu&psw=pw"));
        site.Get("application/moduledivision.aspx?action=user&uid=" + id + "&oper=edit&uname=wangwu2&psw=pw2");
        // Only a salted hash of the password is stored, and the user signs in with the password.
        Assert.Equal("wangwu2", site.Query("select username from userinfo where user_id=" + id));
        Assert.DoesNotContain("pw2", site.Query("select password from userinfo where user_id=" + id));
        // After the edit, the old password gives result 0.
        Assert.StartsWith("{result :\"0\"", site.Get("application/login.aspx?action=login&username=wangwu2&password=pw"));
        // The session now belongs to wangwu2, so admin must sign in again before the delete.
        site.SignIn("wangwu2", "pw2");
        site.SignIn("admin", "admin");
        site.Get("application/moduledivision.aspx?action=del&uid=" + id);
        // Deleting only marks the user with user_delete = -1; the row stays.
        Assert.Equal("-1", site.Query("select user_delete from userinfo where user_id=" + id));
    }

    [Fact]
    public void EveryDictionaryListsReadsAddsUpdatesAndDeletes()
    {
        const string page = "application/dictionarymaintain.aspx?";
        // With an empty id and action, each dictionary type returns its tree, which must hold item
        // 1.
        foreach (string type in new[] { "manager", "product", "area", "contractType", "level", "workshopType", "pworkshopType", "deliverType" })
        {
            Assert.Contains("<item id=\"1\"", site.Get(page + "type=" + type + "&id=&action="));
        }
        // With an id, the page returns that record's fields as c0, c1 and so on in a JSON-like
        // object.
        Assert.Equal("{ c0:'王经理',c1:'M001',c2:'2020-03-01',c3:'杭州市西湖区',c4:'330100198001010011',c5:'13800000001',c6:'华东',c7:''}", site.Get(page + "type=manager&id=1&action="));
        Assert.Contains("<cell>宁波市</cell>", site.Get(page + "type=area&id=1&action="));
        Assert.Equal("{ c0:'A级',c1:'500000.00',c2:'300.00'}", site.Get(page + "type=level&id=1&action="));
        // The tree root and deleted records have no row: the object is empty.
        Assert.Equal("{ }", site.Get(page + "type=level&id=0&action="));
        Assert.Equal("{ c0:'限期合同',c1:'1',c2:'到期失效'}", site.Get(page + "type=contractType&id=5&action="));

        // Each case names the page type, its table, key, name and deleted-flag columns, and the
        // query strings for the add and the update; the update's first value is the name checked
        // at the end.
        var cases = new[]
        {
            new { type = "product", table = "Product", key = "product_id", name = "product_name", del = "product_delete", add = "productName=丙纶", update = "productName=丙纶长丝" },
            new { type = "manager", table = "Manager", key = "manager_id", name = "manager_name", del = "manager_delete",
                add = "manager=赵经理&enumber=M003&time=2024-01-02&address=a&pid=1&mobilphone=1&area=华南&note=", update = "manager=赵总&enumber=M003&time=2024-01-02&address=a&pid=1&mobilphone=1&area=华南&note=" },
            new { type = "provice", table = "Province", key = "f_id", name = "f_name", del = "f_delete", add = "provice=广东省", update = "provice=广东" },
            new { type = "level", table = "Level", key = "f_id", name = "f_name", del = "f_delete", add = "level=D级&money=10&num=5", update = "level=E级&money=10&num=5" },
            new { type = "workshopType", table = "workshop", key = "f_id", name = "f_name", del = "f_delete", add = "workshopname=织造车间", update = "workshopname=织布车间" },
            new { type = "pworkshopType", table = "pworkshop", key = "f_id", name = "f_name", del = "f_delete", add = "pworkshopname=三号线", update = "pworkshopname=四号线" },
            new { type = "deliverType", table = "DeliverType", key = "f_id", name = "f_name", del = "f_delete", add = "deliverName=物流", update = "deliverName=快运" },
        };
        // Each dictionary runs add, duplicate add, update and delete in that order. The id is
        // max(key), on the assumption that the row just added has the highest key.
        foreach (var c in cases)
        {
            Assert.Contains("result :\"1\"", site.Get(page + "type=" + c.type + "&id=0&action=add&" + c.add));
            // The same add again returns result 0, so duplicate names are refused.
            Assert.Contains("result :\"0\"", site.Get(page + "type=" + c.type + "&id=0&action=add&" + c.add));
            string id = site.Query("select max(" + c.key + ") from " + c.table);
            Assert.Contains("result :\"1\"", site.Get(page + "type=" + c.type + "&id=" + id + "&action=update&" + c.update));
            Assert.Contains("result :\"1\"", site.Get(page + "type=" + c.type + "&id=" + id + "&action=del"));
            // Batch output separates columns with a tab; the deleted row keeps its updated name
            // and has its flag set to -1.
            Assert.Equal(c.update.Split('&')[0].Split('=')[1] + "\t-1", site.Query("select " + c.name + ", " + c.del + " from " + c.table + " where " + c.key + "=" + id));
        }
        // A city is added under the province given as id.
        Assert.Contains("result :\"1\"", site.Get(page + "type=city&id=2&action=add&cityName=无锡市"));
        // The city's province id comes from the id parameter, 2 here.
        Assert.Equal("2", site.Query("select f_provinceid from City where f_name='无锡市'"));
    }

    [Fact]
    public void TheIndexPageRenders()
    {
        // Only the status code is checked; the page body is not compared.
        var response = site.Http.GetAsync("view_index_main.aspx").Result;
        Assert.Equal(System.Net.HttpStatusCode.OK, response.StatusCode);
    }
}
