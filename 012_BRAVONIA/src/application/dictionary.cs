/*
 * Static helpers shared by pages. They turn lookup tables into JavaScript object-literal strings,
 * count pages, salt and check passwords, and format numbers. GetDic expects a query with two
 * columns, used as key and value, and the Get* lookups feed it their queries; GetCustom builds an
 * array of id/name objects instead. An empty result gives {flag:'false'} from the object builders
 * but an empty string from the array builder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using DBUnitity;
using System.Data.SqlClient;
using System.Security.Cryptography;


namespace BRAVONIA.application
{
    public class Dictionary
    {
        public static string GetDic(string sqlstr)
        {
            string outStr = "";
            
            DataTable dt = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sqlstr).Tables[0];
            if (dt.Rows.Count == 0)
            {
                outStr = "{flag:'false'}";
                return outStr;
            }
            else
            {
                int i = 0;
                outStr = "{ flag:'true',";
                while (i < dt.Rows.Count)
                {
                    // Rows (1,"A") and (2,"B") build "{ flag:'true',1:'A',2:'B',"; the TrimEnd
                    // below then removes the trailing comma.
                    outStr = outStr + dt.Rows[i][0].ToString() + ":'" + dt.Rows[i][1].ToString() + "',";
                    i++;
                }
                outStr = outStr.TrimEnd(',');
                outStr += "}";
                return outStr;
            }
        }

        public static string GetContractType()
        {
            string sqlstr = "select ContractType_id,ContractType_name from ContractType where ContractType_delete=0";
            return GetDic(sqlstr);
        }

        public static string GetProduct()
        {
            string sqlstr = "select Product_id,product_name from product where product_delete=0";
            return GetDic(sqlstr);
        }

        public static string GetWorkShop()
        {
            string sqlstr = "select f_id,f_name from workshop where f_delete=0";
            return GetDic(sqlstr);
        }

        public static string GetManager()
        {
            string sqlstr = "select manager_id,manager_name from Manager where manager_delete=0";
            return GetDic(sqlstr);
        }

        public static string GetCustom()
        {
            string sqlstr = "select Custom_id,Custom_name from Custom where custom_delete=0";
            DataTable dt = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sqlstr).Tables[0];
            return GetJsonFromDataTable(dt);
        }

        /// <summary>  
        /// 根据DataTable转化为Json 
        /// </summary>  
        /// <param name="dt"></param>  
        /// <returns></returns>  
        public static string GetJsonFromDataTable(DataTable dt)
        {
            // Both null and no rows return an empty string, not "[]".
            if (dt == null)
            {
                return "";
            }
            if (dt.Rows.Count == 0)
            {
                return "";
            }

            StringBuilder jsonBuilder = new StringBuilder();
            string strJson = "";
            jsonBuilder.Append("[");
            foreach (DataRow row in dt.Rows)
            {
                strJson = "";
                jsonBuilder.Append("{");

                // Only the first two columns are used, by position, as id and name.
                strJson = "id:\"" + row[0].ToString() + "\",name:\"" + row[1].ToString() + "\"";
                jsonBuilder.Append(strJson + "},");
            }
            strJson = jsonBuilder.ToString();
            strJson = strJson.TrimEnd(',');
            return strJson + "]";
        }

        public static string getrestriction(string restriction_id)
        {
            // A null id is searched as an empty string, and quotes are doubled.
            string sqlstr = "select * from Restriction where restriction_id='" + (restriction_id ?? "").Replace("'", "''") + "'";
            string outStr = "";

            DataTable dt = DBUnitity.SQLHelper.Query(DBUnitity.SQLHelper.txtConnectionString, sqlstr).Tables[0];
            if (dt.Rows.Count == 0)
            {
                outStr = "{flag:'false'}";
                return outStr;
            }
            else
            {
                int i = 0;
                outStr = "{ flag:'true',";
                while (i < dt.Rows.Count)
                {
                    // Columns 1 to 3 are read by position. Each extra row repeats the same keys.
                    outStr = outStr + "bounds:'"+dt.Rows[i][1].ToString() + "',ltpolicy:'"
                        +dt.Rows[i][2].ToString() + "',gtpolicy:'"+dt.Rows[i][3].ToString() + "',";
                    i++;
                }
                outStr = outStr.TrimEnd(',');
                outStr += "}";
                return outStr;
            }
        }

        /// <summary>
        /// Rounds the division up: 45 rows at 20 per page gives 2 remainder 5, so 3 pages; 40 rows
        /// gives 2; 0 rows gives "0". A page size of 0 throws DivideByZeroException.
        /// </summary>
        public static string getpage(int t_rows, int p_rows)
        {
            int pages = 1;
            pages = t_rows / p_rows;
            if (t_rows % p_rows > 0)
            {//如果有余数的话，页数就加1
                pages++;
            }
            return pages.ToString();
        }

        /// <summary>
        /// A password as userinfo stores it: a random salt and the PBKDF2 hash of the password, in Base64.
        /// </summary>
        public static string HashPassword(string password)
        {
            // A 16-byte random salt and 10000 PBKDF2 iterations produce 20 bytes, stored as
            // "salt:hash" in Base64.
            byte[] salt = new byte[16];
            using (RandomNumberGenerator random = RandomNumberGenerator.Create())
            {
                random.GetBytes(salt);
            }
            return Convert.ToBase64String(salt) + ":" + Convert.ToBase64String(new Rfc2898DeriveBytes(password, salt, 10000).GetBytes(20));
        }

        public static bool CheckPassword(string password, string stored)
        {
            // A stored value that does not split into exactly two parts fails the check. A salt
            // that is not valid Base64 throws FormatException. The check recomputes the hash with
            // the same salt and iterations and compares the strings.
            string[] parts = stored.Split(':');
            return parts.Length == 2 && Convert.ToBase64String(new Rfc2898DeriveBytes(password, Convert.FromBase64String(parts[0]), 10000).GetBytes(20)) == parts[1];
        }

        public static string Precision(string number)
        {
            // A blank input returns a single space. A number is fixed to two decimals, so "3.456"
            // gives "3.46". Text that is not a number is returned unchanged.
            if (number.Trim().Length == 0) return " ";
            string temp = "";
            try
            {
                decimal p = Convert.ToDecimal(number.Trim());
                temp = p.ToString("0.00");
            }
            catch 
            {
                temp = number;
            }

            return temp;
        }
    }
}
