/*
 * Runs a customer import over three requests, chosen by the "action" parameter. "upload" saves a
 * posted .xls or .xlsx workbook under the page's import folder and keeps its full path in
 * Session["phyFileName"]. "get" reads that workbook back as grid XML for a preview, and "custom"
 * inserts each sheet row as a customer. The session path is the only link between these requests,
 * so an upload must come first in the same session. Both reading paths go through ExcelToDS, which
 * turns the workbook into a DataTable whose header row names the columns.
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
using System.Data.OleDb;
using System.IO;
using System.Diagnostics;
using System.Xml;
using DBUnitity;

namespace BRAVONIA.application
{
    public partial class import : System.Web.UI.Page
    {
        /// <summary>
        /// Response body shared by the handlers; importexcel and getcustom overwrite it and return
        /// it, and Page_Load writes whatever it holds.
        /// </summary>
        string result = string.Empty;

        protected void Page_Load(object sender, EventArgs e)
        {
            string action = Request.Params["action"].ToString();
            // An action other than these three leaves result empty, so the response is an empty
            // text/xml body.
            switch (action)
            {
                case "upload":
                    // upload ends the request itself through Response.Redirect, which stops the
                    // page before the write below runs.
                    upload();
                    break;
                case "custom":
                    result = importcustom();
                    break;
                case "get":
                    result = getcustom();
                    break;
            }
            // Both the XML preview and the brace-delimited import result go out under this content
            // type, and Response.End stops the page right after the write.
            Response.ContentType = "text/xml";
            Response.Write(result);
            Response.End();
        }
        #region 导入客户
        /// <summary>
        /// Takes the "MyUpFile" part of a multipart post and sends the browser back to the import
        /// page whether or not the file is stored; a file is stored only when its name passes the
        /// checks below.
        /// </summary>
        private void upload()
        {
            HttpPostedFile UpFile = Request.Files["MyUpFile"];
            // An upload with no content stores nothing and returns to the form.
            if (UpFile.ContentLength == 0)
            {
                Response.Redirect("../pages/import.htm");
            }
            else
            {
                //fileName是上传的文件名
                string saveFile = Path.GetFileName(UpFile.FileName);

                // The folder path gets a trailing separator so that the prefix test below cannot
                // accept a sibling folder such as "import2", whose path text also starts with the
                // folder's path.
                string baseDir = Path.GetFullPath(Server.MapPath("import\\"));
                if (!baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
                {
                    baseDir += Path.DirectorySeparatorChar;
                }
                string phyFileName = Path.GetFullPath(Path.Combine(baseDir, saveFile));

                // Only the workbooks that the import reads are stored.
                string extension = Path.GetExtension(saveFile).ToLowerInvariant();
                // Rejects an empty name, a path that resolves outside the folder or onto the
                // folder itself, and any extension other than .xls or .xlsx. The extension is
                // lower-cased first, so "Book.XLSX" passes, while "book.csv" is sent back without
                // being saved.
                if (saveFile.Length == 0 || !phyFileName.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) || phyFileName.Length <= baseDir.Length
                    || (extension != ".xls" && extension != ".xlsx"))
                {
                    Response.Redirect("../pages/import.htm");
                    return;
                }

                //把phyFileName的值记录到session中
                Session["phyFileName"] = phyFileName;

                //实现文件的保存
                UpFile.SaveAs(phyFileName);
                // The session already holds the path by the time the file is written, and this
                // redirect ends the request.
                Response.Redirect("../pages/import.htm");

            }
        }

        #region 导入excel格式为sheet1$,
        /// <summary>
        ///字段顺序为大区 编码 客户名称  省份 城市 地址 手机 固定电话 联系人  传真  公司地址 邮寄地址  期初欠款
        /// </summary>
        /// <returns></returns>
        private string importcustom()
        {
            string filename = "";
            try
            {
                // If this session has no earlier upload, the entry is null and ToString throws.
                // The catch then reports result "1" with a "no file uploaded or data error"
                // message and skips the import.
                filename = Session["phyFileName"].ToString();
            }
            catch (Exception ex)
            {
                return @"{result :""1"",returnval:""未上传文件或者数据错误""}";
            }

            // The outcome of importexcel is passed back unchanged.
            result = importexcel(filename);
            return result;
        }

        /// <summary>
        /// Imports each data row of the sheet as a customer. Column 0 is looked up as a manager
        /// name, 1 is the customer number, 2 the customer name, 3 the province and 4 the city.
        /// Columns 5 to 11 fill the text fields in the order of the insert below, and column 12 is
        /// the opening arrears. Each database call is a separate DBConn request, so rows that pass
        /// are stored even when others fail; a failure only appends a message to _returnval.
        /// </summary>
        protected string importexcel(string filename)
        {
            string sqlstr = string.Empty;
            string customid = string.Empty;
            string manageid = string.Empty;
            string cityid = string.Empty;
            string provinceid = string.Empty;
            string _arr = string.Empty;
            string _returnval = string.Empty;
            string _warnmoney = string.Empty;
            try
            {
                //根据Excle里表名列以及sheet名为导入Excel数据
                sqlstr = "select * from [sheet1$]";
                // ExcelToDS throws if the file is missing or unreadable, which lands in the outer
                // catch with result "-1".
                DataSet ds = ExcelToDS(filename, sqlstr);

                DataTable dt = ds.Tables[0];
                // A sheet with a header but no non-blank data rows gives result "0" with an "excel
                // data empty" message.
                if (ds.Tables[0].Rows.Count < 1)
                {
                    result = @"{result :""0"",returnval:""excel数据为空""}";
                    return result;
                }
                _returnval = "";
                _arr = "";
                // Messages number rows from 1, so the first data row after the header is reported
                // as row 1.
                for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                {
                    bool flag = true;
                    string colstr0 = ds.Tables[0].Rows[i][0].ToString();
                    string colstr1 = ds.Tables[0].Rows[i][1].ToString();
                    string colstr2 = ds.Tables[0].Rows[i][2].ToString();
                    string colstr3 = ds.Tables[0].Rows[i][3].ToString();
                    string colstr4 = ds.Tables[0].Rows[i][4].ToString();

                    //输入客户名是否重复
                    sqlstr = "select custom_id from custom where custom_name='" + colstr2.Replace("'", "''") + "'";
                    DataSet cds1 = new DBConn().getDataSet(sqlstr);

                    // Checks run in a fixed order: name, then number, then manager. The first
                    // failure skips the rest for that row, and its message is appended with no
                    // separator. Accepted rows are inserted inside this loop, so a name repeated
                    // later in the same workbook is also reported as already existing.
                    if (cds1.Tables[0].Rows.Count > 0)
                    {
                        flag = false;
                        _arr = _returnval + "第" + (i + 1) + "行（" + colstr2 + "）客户数据库已存在";
                        _returnval = _arr;
                    }
                    else
                    {
                        sqlstr = "select custom_id from custom where custom_no='" + colstr1.Replace("'", "''") + "'";
                        DataSet cds0 = new DBConn().getDataSet(sqlstr);

                        if (cds0.Tables[0].Rows.Count > 0)
                        {
                            flag = false;
                            _arr = _returnval + "第" + (i + 1) + "行（" + colstr2 + "）编号数据库已存在";
                            _returnval = _arr;
                        }
                        else
                        {
                            //取客户经理ID
                            sqlstr = "select manager_id from manager where manager_name='" + colstr0.Replace("'", "''") + "'";
                            DataSet cds = new DBConn().getDataSet(sqlstr);
                            // Only a row whose manager name matches an existing manager gets
                            // province and city ids; an unknown manager rejects the row instead of
                            // creating one.
                            if (cds.Tables[0].Rows.Count > 0)
                            {
                                manageid = cds.Tables[0].Rows[0][0].ToString(); //客户经理ID

                                sqlstr = "select f_id from province where f_name='" + colstr3.Replace("'", "''") + "'";
                                DataSet pds1 = new DBConn().getDataSet(sqlstr);
                                if (pds1.Tables[0].Rows.Count > 0)
                                {
                                    provinceid = pds1.Tables[0].Rows[0][0].ToString();
                                }
                                else
                                {
                                    // A province missing from the table is created on the fly. The
                                    // batch "insert ... select @@identity" returns the new
                                    // identity as the first cell of its result, and that value
                                    // becomes the id.
                                    sqlstr = "insert into province (f_name) values('" + colstr3.Replace("'", "''") + "') select @@identity";
                                    provinceid = new DBConn().getDataSet(sqlstr).Tables[0].Rows[0][0].ToString();
                                }
                                sqlstr = "select f_id from city where f_name='" + colstr4.Replace("'", "''") + "'";
                                DataSet cityds = new DBConn().getDataSet(sqlstr);
                                if (cityds.Tables[0].Rows.Count > 0)
                                {
                                    cityid = cityds.Tables[0].Rows[0][0].ToString();
                                }
                                else
                                {
                                    // A new city is linked to the province id found or created
                                    // just above, while an existing city is reused by name alone,
                                    // whatever province it belongs to.
                                    sqlstr = "insert into city (f_name,f_provinceid) values('" + colstr4.Replace("'", "''") + "'," + provinceid + ") select @@identity";
                                    cityid = new DBConn().getDataSet(sqlstr).Tables[0].Rows[0][0].ToString();
                                }
                            }
                            else
                            {
                                flag = false;
                                _arr = _returnval + "第" + (i + 1) + "行（" + colstr2 + "）业务经理数据库不存在";
                                _returnval = _arr;
                            }
                        }
                    }

                    if (flag)
                    {
                        if (ds.Tables[0].Rows[i][12].ToString() == string.Empty || ds.Tables[0].Rows[i][12].ToString() == "")
                        {
                            _warnmoney = "0.0";
                        }
                        else
                        {
                            try
                            {
                                double tin1 = Convert.ToDouble(ds.Tables[0].Rows[i][12].ToString());
                                _warnmoney = tin1.ToString();
                            }
                            catch (Exception ex)
                            {
                                _warnmoney = "0.0";
                            }
                        }
                        // The province id is not stored on the customer; only the city id links
                        // it. Columns 5 to 11 become quoted text with single quotes doubled, while
                        // the manager and city ids are placed unquoted.
                        sqlstr = "insert into custom ( custom_name,custom_no,manager_id,custom_city,custom_address,custom_moblie,custom_tele,custom_contactor,custom_fax,custom_busaddress,custom_mailaddress)" +
                                                  " values('" + colstr2.Replace("'", "''") + "','" + colstr1.Replace("'", "''") + "'," + manageid + "," + cityid + ",'" + ds.Tables[0].Rows[i][5].ToString().Replace("'", "''") + "','" + ds.Tables[0].Rows[i][6].ToString().Replace("'", "''") + "'," +
                                                 "'" + ds.Tables[0].Rows[i][7].ToString().Replace("'", "''") + "','" + ds.Tables[0].Rows[i][8].ToString().Replace("'", "''") + "','" + ds.Tables[0].Rows[i][9].ToString().Replace("'", "''") + "','" + ds.Tables[0].Rows[i][10].ToString().Replace("'", "''") + "',"
                                                 + "'" + ds.Tables[0].Rows[i][11].ToString().Replace("'", "''") + "') select @@identity";
                        customid = new DBConn().getDataSet(sqlstr).Tables[0].Rows[0][0].ToString();
                        // A customer insert that yields empty identity text records a "customer
                        // insert error" message for the row and writes no arrears row.
                        if (customid != string.Empty || customid != "")
                        {
                            // Each imported customer gets one arrears history row holding the
                            // column-12 amount, its manager and the database server's current
                            // time.
                            sqlstr = "insert into historyArrearage (custom_id,manager_id,arrearage_money,recorddate) values(" + customid + "," + manageid + ",'" + _warnmoney + "',getdate())";
                            new DBConn().Insert(sqlstr);
                        }
                        else
                        {
                            _arr = _returnval + "第" + (i + 1) + "行（" + colstr2 + "）客户信息插入出错";
                            _returnval = _arr;
                        }
                    }
                }
                // Any collected message makes the overall result "0", even when other rows were
                // inserted; only a run with no messages reports "1" with "import succeeded".
                if (_returnval.Length > 0)
                {
                    result = @"{result :""0"",returnval:""" + _returnval + @"""}";
                }
                else
                {
                    result = @"{result :""1"",returnval:""导入成功""}";
                }
            }
            catch (Exception ex)
            {
                // Any exception gives result "-1", whether it comes from an unreadable file, a
                // missing column index or a failed SQL statement. Rows inserted before the failure
                // stay in the database.
                result = @"{result :""-1"",returnval:""excel连接异常，可能数据格式不正确""}";
            }
            return result;
        }

        //Excel转DataSet
        public DataSet ExcelToDS(string Path, string sqlexcel)
        {
            // The workbook's first sheet (the [sheet1$] the queries name), its first row as the column names,
            // read with ExcelDataReader: .xls and .xlsx alike.
            DataSet ds = new DataSet();
            // The one table is named "table1", and callers read it as Tables[0].
            DataTable table = ds.Tables.Add("table1");
            // The file is opened read-only, and both the stream and the reader are disposed on
            // exit, also when reading throws.
            using (FileStream stream = File.Open(Path, FileMode.Open, FileAccess.Read))
            using (ExcelDataReader.IExcelDataReader reader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream))
            {
                while (reader.Read())
                {
                    object[] values = new object[reader.FieldCount];
                    for (int i = 0; i < values.Length; i++) values[i] = reader.GetValue(i);
                    // The first row read supplies the column names. Convert.ToString turns a null
                    // header cell into an empty name, which DataTable replaces with a default
                    // name, while two equal header texts make Columns.Add throw.
                    if (table.Columns.Count == 0)
                    {
                        foreach (object name in values) table.Columns.Add(Convert.ToString(name));
                        continue;
                    }
                    // Rows in which every cell is null or whitespace are dropped, so blank rows at
                    // the end of a sheet neither count as data nor reach the import.
                    if (Array.TrueForAll(values, v => v == null || Convert.ToString(v).Trim() == "")) continue;
                    // Cells beyond the header's column count are cut off and nulls become DBNull,
                    // so a three-column header keeps only the first three cells of each row.
                    table.Rows.Add(values.Take(table.Columns.Count).Select(v => v ?? DBNull.Value).ToArray());
                }
            }
            return ds;
        }

        /// <summary>
        /// Opens a Jet OLE DB connection to the workbook at Path and closes it at once, writing
        /// nothing to the file. It returns true when the open succeeds and false on an
        /// OleDbException; other exception types reach the caller.
        /// </summary>
        public bool SaveFP2toExcel(string Path)
        {
            try
            {
                string filepath = "Provider=Microsoft.Jet.OLEDB.4.0;" +
                              "Data Source=" + Path + ";" +
                              "Extended Properties=Excel 8.0;";
                OleDbConnection Conn = new OleDbConnection(filepath);
                Conn.Open();
                OleDbCommand cmd = new OleDbCommand();
                cmd.Connection = Conn;
                Conn.Close();
                return true;
            }
            catch (OleDbException Ex)
            {
                //发生错误时编辑具体信息
                System.Diagnostics.Debug.WriteLine("写入Excel发生错误：" + Ex.Message);
            }
            return false;
        }
        #endregion
        #endregion
        #region 获取客户
        /// <summary>
        /// Builds the preview grid XML from the uploaded workbook: a rows element with page, total
        /// and records, followed by one row element for each data row.
        /// </summary>
        private string getcustom()
        {
            string filename = string.Empty;
            // With no upload in the session the name stays empty, ExcelToDS throws, and the catch
            // below produces an empty grid with records 0.
            if (Session["phyFileName"] != null)
            {
                filename = Session["phyFileName"].ToString();
            }
            XmlDocument xmlDoc1 = new XmlDocument();
            XmlElement root = xmlDoc1.CreateElement("rows");
            try
            {
                //根据Excle里表名列以及sheet名为导入Excel数据
                string str = "select * from [sheet1$]";

                DataSet ds = ExcelToDS(filename, str);

                DataTable dt = ds.Tables[0];
                // A workbook with data is shown as one page: total is fixed at "1" and records is
                // the data row count.
                if (ds.Tables[0].Rows.Count >= 1)
                {
                    XmlElement res = xmlDoc1.CreateElement("page");
                    res.InnerText = "1";
                    root.AppendChild(res);

                    res = xmlDoc1.CreateElement("total");
                    res.InnerText = "1";
                    root.AppendChild(res);

                    res = xmlDoc1.CreateElement("records");
                    res.InnerText = ds.Tables[0].Rows.Count.ToString();
                    root.AppendChild(res);

                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        XmlElement res1 = xmlDoc1.CreateElement("row");
                        // Row ids start at 0 while the first cell shows a 1-based number, so three
                        // data rows get ids 0, 1, 2 and leading cells 1, 2, 3. Each row then lists
                        // every sheet column in order.
                        res1.SetAttribute("id", i.ToString());

                        XmlElement res2 = xmlDoc1.CreateElement("cell");
                        res2.InnerText = (i + 1).ToString();
                        res1.AppendChild(res2);
                        for (int j = 0; j < ds.Tables[0].Columns.Count; j++)
                        {
                            res2 = xmlDoc1.CreateElement("cell");
                            res2.InnerText = ds.Tables[0].Rows[i][j].ToString();
                            res1.AppendChild(res2);
                        }
                        root.AppendChild(res1);
                    }
                }
                else
                {
                    // With no data rows the grid reports total 0 and still contains one empty row
                    // element.
                    XmlElement res = xmlDoc1.CreateElement("page");
                    res.InnerText = "1";
                    root.AppendChild(res);

                    res = xmlDoc1.CreateElement("total");
                    res.InnerText = "0";
                    root.AppendChild(res);

                    res = xmlDoc1.CreateElement("records");
                    res.InnerText = ds.Tables[0].Rows.Count.ToString();
                    root.AppendChild(res);

                    XmlElement res1 = xmlDoc1.CreateElement("row");
                    root.AppendChild(res1);
                }
            }
            catch (Exception ex)
            {
                // Any reading error gives the same shape as an empty sheet, with records fixed at
                // 0.
                XmlElement res = xmlDoc1.CreateElement("page");
                res.InnerText = "1";
                root.AppendChild(res);

                res = xmlDoc1.CreateElement("total");
                res.InnerText = "0";
                root.AppendChild(res);

                res = xmlDoc1.CreateElement("records");
                res.InnerText = "0";
                root.AppendChild(res);

                XmlElement res1 = xmlDoc1.CreateElement("row");
                root.AppendChild(res1);
            }
            xmlDoc1.AppendChild(root);
            // The document has no declaration node, so InnerXml has none, and the UTF-8
            // declaration is written in front by hand.
            result = @"<?xml version=""1.0"" encoding=""UTF-8""?>";
            result += xmlDoc1.InnerXml;
            return result;
        }
        #endregion

    }
}
