using System.Data;
using System.Data.Common;

namespace DBUnitity
{
    /// <summary>
    /// 数据访问：在 web.config 的连接串 "BRAVONIA" 上执行 SQL（提供程序由该连接串的 providerName 指定）。
    /// </summary>
    public class DBConn
    {
        public DBConn()
        {
        }

        public DBConn(string sql)
        {
        }

        /// <summary>Every result set of the batch, one table each (Table, Table1, …).</summary>
        public DataSet getDataSet(string sql)
        {
            return SQLHelper.Query(SQLHelper.txtConnectionString, sql);
        }

        /// <summary>The first column of the first row as text, "" when there is none.</summary>
        public string Scalar(string sql)
        {
            object value = SQLHelper.ExecuteScalar(SQLHelper.txtConnectionString, CommandType.Text, sql);
            return value == null ? "" : value.ToString();
        }

        /// <summary>The number of rows the statement changed.</summary>
        public int Insert(string sql)
        {
            return SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, sql);
        }

        public int Update(string sql)
        {
            return SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, sql);
        }

        public int Delete(string sql)
        {
            return SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, sql);
        }
    }
}
