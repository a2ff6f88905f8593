/*
 * Answers the page's data requests for orders and their lines. Page_Load picks a handler from the
 * "type" query value, and each handler builds SQL text, runs it through SQLHelper and writes a
 * plain reply: status words, single-quoted object text, or XML grid rows. An order header
 * (orderlist) owns its lines (OrderDetail) through orderlist_id. A customer's max_ordernum, when
 * above zero, caps the summed product_weight of its visible orders with order_valid=0 in a month;
 * an order that goes over gets order_valid=1 and order_proval=0 until passsheet decides it.
 * Numeric inputs go through SqlNumber, while text inputs have their quotes doubled before being
 * placed in the SQL.
 */
namespace BRAVONIA.application
{
    using DBUnitity;
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;
    using System.Security;
    using System.Web.UI;

    /// <summary>
    /// Every handler writes the whole response body itself, and Page_Load ends the response once
    /// the handler returns.
    /// </summary>
    public class BookinSheetData : Page
    {
        /// <summary>
        /// A missing or unknown "type" matches no case, so the reply is empty.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            switch (Request.QueryString["type"])
            {
                case "getallbookinsheet":
                
                {
                    // Starting from " 1=1" lets each filter be added as " and ...".
                    string conditions = " 1=1";
                    string strOderValid = " order_proval=0 and order_valid=1";
                    // Any order_valid value other than "0" lists orders awaiting approval for
                    // every user. A missing order_valid gives null, and ToString on it throws.
                    // Returning here skips the Response.End below.
                    if (Request.QueryString["order_valid"].ToString() != "0")
                    {
                        this.getBookinSheet(strOderValid);
                        return;
                    }
                    else
                    {
                        // Whose orders are listed comes from the signed-in user, not from the request.
                        if (Convert.ToString(Session["uservis"]) != "1")
                        {
                            // A uservis of "1" sees every user's orders. A missing or non-numeric
                            // session userid makes SqlNumber throw instead of listing.
                            conditions = conditions + " and user_id=" + SqlNumber(Convert.ToString(Session["userid"]));
                        }
                        if (Request.QueryString["order_valid"].ToString() == "0")
                        {
                            this.getBookinSheet(conditions);
                        }
                    }
                    break;
                }
                case "getdetail":
                {
                    this.getdetail(" d.orderlist_id=" + SqlNumber(Request.QueryString["orderid"].ToString()));
                    break;
                }
                case "getproducts":
                {
                    this.getproducts();
                    break;
                }
                case "getcustom":
                {
                    this.getcustom();
                    break;
                }
                case "getworkshop":
                {
                    this.getworkshop();
                    break;
                }
                case "delsheetbyid":
                {
                    this.deletesheetbyId(Request.QueryString["sheet_id"].ToString());
                    break;
                }
                case "getcustomnamebookinsheet":
                {
                    // Quotes are doubled twice because getBookinSheet puts the whole condition
                    // inside another quoted literal for p_page_split. For example, O'Neil becomes
                    // O''''Neil here, O''Neil in the procedure's dynamic SQL, and the literal
                    // O'Neil there. The '' around the pattern likewise become single quotes.
                    string conditions = " order_proval=0 and order_valid=1 and custom_name like ''%" + Request.QueryString["customName"].ToString().Replace("'", "''''") + "%''";
                    this.getBookinSheet(conditions);
                    break;
                }
                case "lookupbookinsheet":
                {
                    this.lookupbookinsheet();
                    break;
                }
                case "pass":
                {
                    this.passsheet();
                    break;
                }
                case "addsheet":
                {
                    // The new order is recorded under the session user, not under a request value.
                    this.addsheet(Convert.ToString(Session["userid"]));
                    break;
                }
                case "getcustomerinfo":
                {
                    this.getcustomerinfo();
                    break;
                }
                case "delsheetdetailbyid":
                {
                    this.delsheetdetailbyid();
                    break;
                }
                case "updateeditsheet":
                {
                    this.updateeditsheet();
                    break;
                }
                case "addeditsheet":
                {
                    this.addeditsheet();
                    break;
                }
                case "updateeditdetailssheet":
                    this.updateeditdetailssheet();
                    break;
		
            }
		

            Response.End();
        }
		/// <summary>
		/// NumberStyles.Float accepts surrounding whitespace, a leading sign, a decimal point and
		/// an exponent, but no thousands separators. For example, "-1.5e2" passes and "1,000"
		/// fails. Null fails without parsing.
		/// </summary>
		private static bool IsNumber(string value)
		{
			decimal number;
			return value != null && decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out number);
		}
		/// <summary>
		/// Returns the input string unchanged, so "1e3" goes into the SQL as written. The
		/// FormatException is not caught by these handlers. In addsheet's line-insert block the
		/// finally still runs before the exception leaves.
		/// </summary>
		private static string SqlNumber(string value)
		{
			if (!IsNumber(value))
			{
				throw new FormatException("Invalid numeric value.");
			}
			return value;
		}
		private void lookupbookinsheet()
		{
			string conditions = " 1=1";
			if (Request.QueryString["customName"].ToString() != "")
			{
				conditions =conditions + " and custom_name like ''%" + Request.QueryString["customName"].ToString().Replace("'", "''''") + "%'' ";	
			}
			// Convert.ToDateTime parses with the server culture and throws on empty or unreadable
			// text.
			DateTime endorderdate = System.Convert.ToDateTime(Request.QueryString["endorderdate"].ToString().Trim());				
			// Adding one day lets BETWEEN take in orders stamped at any time on the end day D,
			// since D+1 at midnight becomes the upper bound. An order at exactly that midnight is
			// also included.
			endorderdate=endorderdate.AddDays(1);			
			// orderdate is double-escaped for the same nested literal as customName. It is passed
			// as text for SQL Server to read as a date.
			conditions = conditions + 
				" and (order_date between ''" + Request.QueryString["orderdate"].ToString().Replace("'", "''''") + 
				"'' and ''" + endorderdate.ToString("yyyy-MM-dd") + "'')";

			if (Convert.ToString(Session["uservis"]) != "1")
			{
				conditions =conditions + " and user_id=" + SqlNumber(Convert.ToString(Session["userid"]));	
			}
			getBookinSheet(conditions);	
		}
		/// <summary>
		/// Replies "false" when the line is missing or nothing is updated. Replies "provalyes" when
		/// raising the weight pushes the month over quota, and "provalno" when an order already
		/// over quota now fits again. Otherwise it replies "true".
		/// </summary>
		private void  updateeditdetailssheet()
		{
			string info = "true";
			//验证是否超额
			string strquerysql = "select d.orderlist_id, l.custom_id,c.max_ordernum,d.product_weight,l.order_valid,l.order_date from" + 
				" OrderDetail as d inner join orderlist as l on d.orderlist_id=l.order_id inner join custom as c" + 
				" on c.custom_id=l.custom_id  where d.orderdetail_id=" + SqlNumber(Request.Params["edetailid"].Trim());

			// The join carries the line's order, customer, quota, old weight, validity and order
			// date into one row.
			DataTable tableresult = SQLHelper.Query(SQLHelper.txtConnectionString,strquerysql).Tables[0];

			if (tableresult.Rows.Count == 0)
			{				
				this.Response.Write("false");
			}
			else
			{
				//获取客户订单最大可下单数和当月下单数，判断
				string queryhavCountOrder = "select sum(product_weight) from OrderDetail as d,Orderlist as l where d.orderlist_id=l.order_id " +
					"and l.order_visual=0 and l.order_valid=0 and custom_id=" + 
					tableresult.Rows[0]["custom_id"].ToString().Trim() + " and datediff(month,'"+tableresult.Rows[0]["order_date"].ToString().Trim()+"',l.order_date)=0";
				// hadCount sums visible, valid lines of this customer in the calendar month of
				// this order's order_date. SUM over no rows yields DBNull, whose ToString is "",
				// so it becomes "0".
				object strCount= SQLHelper.ExecuteScalar(SQLHelper.txtConnectionString,CommandType.Text, queryhavCountOrder);
				if (strCount == null || strCount.ToString() == "")
				{
					strCount = "0";
				}

				// A max_ordernum of zero or less means no quota, because both checks below require
				// it to be above zero.
				decimal customMaxOrderNum = System.Convert.ToDecimal(tableresult.Rows[0]["max_ordernum"].ToString().Trim());
				decimal orderWeightOld = System.Convert.ToDecimal(tableresult.Rows[0]["product_weight"].ToString().Trim());
				decimal newweight = System.Convert.ToDecimal(Request.Params["editnum"].Trim());
				decimal hadCount = System.Convert.ToDecimal(strCount);
				bool isproval = false;
				// Only an increase can push the month over. For example, with quota 100, hadCount
				// 90 including this line's old 10, and a new 25: 90-10+25 = 105 > 100, so the
				// reply is provalyes.
				if (customMaxOrderNum > 0)
				{
					if (newweight > orderWeightOld)
					{
						if ((hadCount - orderWeightOld + newweight) > customMaxOrderNum)
						{
							isproval = true;
							info = "provalyes";
						}
					}
				}
				// Text fields have single quotes doubled and ASCII commas replaced by full-width
				// commas. Numeric fields must pass SqlNumber, or the request throws before
				// anything is written.
				string strUpdate = "update OrderDetail set product_id=" + SqlNumber(Request.Params["enameid"].Trim()) + 
					",product_size='" + Request.Params["etype"].Trim().Replace("'","''").Replace(",","，") + 
					"',product_color='" + Request.Params["ecolor"].Trim().Replace("'","''").Replace(",","，") + 
					"',product_weight=" + SqlNumber(Request.Params["editnum"].Trim()) + 
					",product_price=" + SqlNumber(Request.Params["ebasicprice"].Trim()) +
					",product_saleprice=" + SqlNumber(Request.Params["esaleprice"].Trim()) + 
					",product_uses='" + Request.Params["eusertype"].Trim().Replace("'","''").Replace(",","，") + 
					"',remark='" + Request.Params["eremark"].Trim().Replace("'","''").Replace(",","，") + 
					"',product_workshop=" + SqlNumber(Request.Params["eworkshopid"].Trim()) +
					" where orderdetail_id=" +
					SqlNumber(Request.Params["edetailid"].Trim()); 
				
				string currentvalidid = tableresult.Rows[0]["orderlist_id"].ToString().Trim();
				if (customMaxOrderNum > 0)
				{
					if (tableresult.Rows[0]["order_valid"].ToString().Trim() == "1")
					{
						// An order over its quota is not in hadCount, so all of its own lines are added.
						decimal orderWeight = System.Convert.ToDecimal(SQLHelper.ExecuteScalar(SQLHelper.txtConnectionString, CommandType.Text,
							"select sum(product_weight) from OrderDetail where orderlist_id=@id", new SqlParameter("@id", currentvalidid)));
						// orderWeight already holds the old line weight, so the old weight is
						// subtracted once. For example, quota 100, hadCount 70, order total 30
						// with old 10 and new 5: 70+30-10+5 = 95 ≤ 100, so the order is made valid
						// again.
						if ((hadCount + orderWeight - orderWeightOld + newweight) <= customMaxOrderNum)
						{
							// Appended to the same batch as the line update, so both run in one
							// call.
							strUpdate = strUpdate + ";update orderlist set order_valid=0,order_proval=0 where order_id=" + currentvalidid;
							info = "provalno";
						}
					}
				}
				// This statement is appended last, so it runs after any restore appended above.
				if (isproval)
				{
					strUpdate = strUpdate + ";update orderlist set order_valid=1,order_proval=0 where order_id=" + currentvalidid;
				}
				// For a batch, ExecuteNonQuery returns the total rows affected by all its
				// statements.
				if (SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, strUpdate) > 0)
				{
					this.Response.Write(info);	
				}
				else
				{
					this.Response.Write("false");
				}
			}
		}
		/// <summary>
		/// Adds one line to an existing order. Replies "proval" when the new weight takes the month
		/// over quota, which also flags the order for approval; otherwise it replies "true", or
		/// "false" on failure.
		/// </summary>
		private void addeditsheet()
		{		
			string info ="true";

			//2: 查询客户的基本信息、累计订单数，判断订单是否超额
			string strquerysql = "select l.order_id, l.custom_id,c.max_ordernum,l.order_date from"+ 
				" orderlist as l inner join custom as c on c.custom_id=l.custom_id "+
				" where l.order_id=" + SqlNumber(Request.Params["eorderid"].Trim());

			DataTable tableresult = SQLHelper.Query(SQLHelper.txtConnectionString,strquerysql).Tables[0];

			if (tableresult.Rows.Count == 0)
			{				
				this.Response.Write("false");
			}
			else
			{
				//获取客户订单最大可下单数和当月下单数，判断
				string queryhavCountOrder = "select sum(product_weight) from OrderDetail as d,Orderlist as l where d.orderlist_id=l.order_id " +
					"and l.order_visual=0 and l.order_valid=0 and custom_id=" + 
					tableresult.Rows[0]["custom_id"].ToString().Trim() + " and datediff(month,'"+tableresult.Rows[0]["order_date"].ToString().Trim()+"',l.order_date)=0";
				// This is the same month total as in updateeditdetailssheet, keyed on the order's
				// order_date. This order's own lines count only while it has order_valid=0.
				object strCount= SQLHelper.ExecuteScalar(SQLHelper.txtConnectionString,CommandType.Text, queryhavCountOrder);
				if (strCount == null || strCount.ToString() == "")
				{
					strCount = "0";
				}
				decimal customMaxOrderNum = System.Convert.ToDecimal(tableresult.Rows[0]["max_ordernum"].ToString().Trim());
				decimal newweight = System.Convert.ToDecimal(Request.Params["editnum"].Trim());
				decimal hadCount = System.Convert.ToDecimal(strCount);
				bool isproval = false;
				if (customMaxOrderNum > 0)
				{
					// For example, quota 100, hadCount 95 and a new line of 10 give 105 > 100, so
					// the order is flagged.
					if (hadCount + newweight > customMaxOrderNum)
					{
						isproval = true;
						info = "proval";
					}
				}

				// submitdate is DateTime.Now formatted in the server culture and stored as text.
				string strinsertOderDetail = "insert into OrderDetail(product_id,product_size,product_color,product_weight,product_price,product_saleprice,product_uses,remark,submitdate,orderlist_id,product_workshop)"+ 
					" values(" + SqlNumber(Request.Params["enameid"].Trim()) + 
					",'" + Request.Params["etype"].Trim().Replace("'","''").Replace(",","，") +
					"','" + Request.Params["ecolor"].Trim().Replace("'","''").Replace(",","，") + "'," +
					SqlNumber(Request.Params["editnum"].Trim()) + "," + SqlNumber(Request.Params["ebasicprice"].Trim()) + "," +
					SqlNumber(Request.Params["esaleprice"].Trim()) + ",'" + Request.Params["eusertype"].Trim().Replace("'","''").Replace(",","，") + "','" +
					Request.Params["eremark"].Trim().Replace("'","''").Replace(",","，") + "','" +
					System.DateTime.Now.ToString() + "'," +
					SqlNumber(Request.Params["eorderid"].Trim()) + "," + SqlNumber(Request.Params["eworkshopid"].Trim()) + 
					") ";
				// Adding any line resets order_task and order_produce to 0, whether or not the
				// quota is exceeded.
				string strUpdateOrderList = "update orderlist set order_task=0,order_produce=0 ";
				if (isproval)
				{
					strUpdateOrderList += ",order_valid=1,order_proval=0 ";
				}
				strUpdateOrderList = strUpdateOrderList + " where order_id=" + tableresult.Rows[0]["order_id"].ToString().Trim(); 

				// The insert and the header update go in one batch, and the affected counts of
				// both add up.
				if (SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, strinsertOderDetail + ";" + strUpdateOrderList) > 0)
				{
					this.Response.Write(info);	
				}
				else
				{
					this.Response.Write("false");
				}
			}
		}
		/// <summary>
		/// Changes only the header's dates and order_kp. The dates are passed as text for SQL
		/// Server to parse, and neither the quota nor the validity is re-evaluated.
		/// </summary>
		private void updateeditsheet()
		{
			string strsql = "update Orderlist set receive_date='" + Request.Params["ereceivedate"].Trim().Replace("'","''") +
				"',submit_date='" + Request.Params["esubmitdate"].Trim().Replace("'","''") + "',order_kp=" +
				SqlNumber(Request.Params["ekp"].Trim()) + " where order_id=" + SqlNumber(Request.Params["eorderid"].Trim()); 
			
			if (SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, strsql) > 0)
			{
				this.Response.Write("true");	
			}
			else
			{
				this.Response.Write("false");
			}

		}
		//删除从表二信息
		private void delsheetdetailbyid()
		{
			// This removes the row itself rather than hiding it, and the order's quota state is
			// left as it is.
			string sheetdetail_id = Request.QueryString["sheetdetail_id"].ToString();
		
			string updatestr = "delete from orderDetail where orderdetail_id=" + SqlNumber(sheetdetail_id) + ";";
			if (SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, updatestr) > 0)
			{
				this.Response.Write("true");
			}
			else
			{
				this.Response.Write("false");
			}				
			
		}
		/// <summary>
		/// Replies with single-quoted object text rather than strict JSON. A non-numeric id, no
		/// active contract, or any exception gives {flag:'false'}.
		/// </summary>
		private void getcustomerinfo()
		{
			string coustomerid = Request.Params["coustomerid"].ToString();
			if (!IsNumber(coustomerid))
			{
				this.Response.Write("{flag:'false'}");
				return;
			}
			// Only a contract with isactive=1 whose contract_validate is today or later matches,
			// and only the first returned row is used.
			string strContract = "select a.contract_no,a.tip_date, a.contract_validate,c.contracttype_id,c.contracttype_name,a.contract_text, b.custom_name,b.max_ordernum from contract as a , custom as b, contracttype as c " +
				" where a.custom_id=b.custom_id and c.contracttype_id=a.contracttype_id and a.isactive=1 and datediff(day,a.contract_validate,getdate())<=0 and a.custom_id=" + 
				coustomerid;
			// Unlike the edit handlers, this month total is keyed on receive_date within the
			// current month.
			string queryhavCount = "select sum(product_weight) from OrderDetail as d,Orderlist as l where d.orderlist_id=l.order_id " +
				"and l.order_visual=0 and l.order_valid=0 and custom_id=" + 
				coustomerid + " and datediff(month,getdate(),l.receive_date)=0";
			try
			{
				DataTable table = SQLHelper.Query(SQLHelper.txtConnectionString,strContract).Tables[0];
				object strCount= SQLHelper.ExecuteScalar(SQLHelper.txtConnectionString,CommandType.Text, queryhavCount);
				if (strCount == null || strCount.ToString() == "")
				{
					strCount = "0";
				}
				if (table.Rows.Count > 0)
				{
					string prompt = "设置期限为" + table.Rows[0]["tip_date"].ToString().Trim() + "的前两天提醒";
					// Contract type "5" keeps the first prompt wording built from tip_date, and
					// every other type gets the monthly wording.
					if (table.Rows[0]["contracttype_id"].ToString().Trim() != "5")
					{
						prompt = "每月" + table.Rows[0]["tip_date"].ToString().Trim() + "号的前两天提醒";
					}
					string strRes = "{flag:'true',contractnum:'" + table.Rows[0]["contract_no"].ToString().Trim() +
						"',coustomname:'" + table.Rows[0]["custom_name"].ToString() + "',contracttext:'"+
						table.Rows[0]["contract_text"].ToString() + "',contracttype:'" +  table.Rows[0]["contracttype_name"].ToString() +
						"',tip:'" + prompt + "',activedate:'" + this.convertdate(table.Rows[0]["contract_validate"].ToString().Trim()) +
						"',boundweight:'" + table.Rows[0]["max_ordernum"].ToString() + "',monthweight:'" + strCount.ToString() + "'}";
					
					this.Response.Write(strRes);
				}
				else
				{					
					this.Response.Write("{flag:'false'}");
				}
			}
			catch
			{
				this.Response.Write("{flag:'false'}");
			}
		}
		/// <summary>
		/// addsheetdata is "header$lines". The header splits on '#' into receive_date, customer
		/// name, submit_date and order_kp. Lines split on '^', and each line splits on '#' into
		/// product_id, size, color, weight, price, sale price, workshop, uses and remark. For
		/// example, "R#CustA#S#1$7#L#red#12.5#3#4#2#wear#none". A body without '$', or fewer than
		/// four header fields, throws IndexOutOfRangeException.
		/// </summary>
		private void addsheet(string userid)
		{
			string customerid="0",delicustomerid="0";
			string info = Request.Params["addsheetdata"].ToString();
			string[] data,containerinfo, containerbody;

			int i;

			data = info.Split('$');
			containerinfo = data[0].Split('#');
			containerbody = data[1].Split('^');

			// Any blank one of the first four header fields stops the request with "Tidak" before
			// any query runs.
			for(i=0;i<4;i++)
			{
				if (containerinfo[i] == "")
				{
					this.Response.Write("Tidak");
					return;
				}				
			}
			//1： 验证筛选货号在客户档案中是否存在
			string strCustomer  = "select custom_id,manager_id,max_ordernum from custom where custom_name='" + containerinfo[1].Trim().Replace("'","''") + "'";

			#region 代码折叠
			DataTable table;
			// A failed customer query gives the same "customfalse" reply as a name with no match.
			try
			{
				table = SQLHelper.Query(SQLHelper.txtConnectionString,	strCustomer).Tables[0];
			}
			catch(Exception)
			{
				this.Response.Write("customfalse");
				return;
			}
			if (table.Rows.Count > 0)
			{
				// The customer is matched by exact name, and with duplicates only the first row is
				// used.
				customerid = table.Rows[0]["custom_id"].ToString();					
				delicustomerid = table.Rows[0]["manager_id"].ToString();

				//2: 验证这个货号的客户合同是否过期
				string strContract = "select * from contract where isactive=1 and datediff(day,contract_validate,getdate())<=0 and "+
					" custom_id=" + customerid;

				// Without an active contract valid through today, nothing is inserted and the
				// reply is "contractfalse".
				DataTable table1 = SQLHelper.Query(SQLHelper.txtConnectionString,	strContract).Tables[0];
				
			
				if (table1.Rows.Count > 0)
				{
					//3: 查询是否超额
					string	queryhavCount = "select sum(product_weight) from OrderDetail as d,Orderlist as l where d.orderlist_id=l.order_id" + 
						" and l.order_visual=0 and l.order_valid=0 and custom_id=" + customerid + " and datediff(month,getdate(),l.receive_date)=0";
					object strCount= SQLHelper.ExecuteScalar(SQLHelper.txtConnectionString,CommandType.Text, queryhavCount);
					if (strCount == null || strCount.ToString() == "")
					{
						strCount = 0;
					}

					//计算订票一共的下单量（重量）
					float count = 0;
					// Weight is field 3 of every non-empty line with at least four fields. Only
					// lines with at least nine fields are inserted below.
					for(i=0;i<containerbody.Length;i++)
					{
						if (containerbody[i].Length > 0)
						{
							string[] sub = containerbody[i].Split('#');
					
							if (sub.Length > 3)
							{
								count += System.Convert.ToSingle(sub[3]);
							}
						}					
					}
					//查询所选客户是否已经超过当月最大可下单量,如果是，则订单无效
					string isvalidstr = "0";
					// For example, quota 100, month total 90 and this order's 15 give 105 > 100,
					// so the order is stored with order_valid 1 and awaits approval. A quota of 0
					// always leaves it at 0.
					if (System.Convert.ToSingle(table.Rows[0]["max_ordernum"])>0 && System.Convert.ToSingle(strCount) + count >System.Convert.ToSingle(table.Rows[0]["max_ordernum"]))
					{
						isvalidstr = "1";
					}

					// SCOPE_IDENTITY in the same batch returns the id this insert generated.
					// order_date is the server's current time as text.
					string insertbody = "insert into orderlist(custom_id,manager_id,"+
						"order_valid,order_kp,order_proval,user_id,order_date,receive_date,submit_date)"+
						" values (" +
						customerid + ","+  delicustomerid + ","+
						isvalidstr + "," +
						SqlNumber(containerinfo[3]) +
						",0," + SqlNumber(userid) + ",'" + System.DateTime.Now.ToString() + "','" + containerinfo[0].Replace("'","''") + "','" + containerinfo[2].Replace("'","''") + "');SELECT SCOPE_IDENTITY();" ;

					// The INSERT produces no result set, so ExecuteScalar returns the value from
					// the SELECT.
					object orderlistid = SQLHelper.ExecuteScalar(SQLHelper.txtConnectionString, CommandType.Text, insertbody);
					if (orderlistid == null || orderlistid.ToString() == "")
					{
						this.Response.Write("false");
					}
					else
					{
						if (System.Convert.ToInt64(orderlistid) > 0)
						{
							//写入表二
							string strinsertdetail = "";
							int iaffects = 0;
						
								
							// The order is stored only with its lines: without any, or when they fail, it is removed again.
							try
							{
								for(i=0;i<containerbody.Length;i++)
								{
									if (containerbody[i].Length > 0)
									{
										string[] sub = containerbody[i].Split('#');
										// Field 6 goes to product_workshop, while fields 7 and 8
										// go to uses and remark, which is not the order of the
										// columns.
										if (sub.Length > 8)
										{
											strinsertdetail += "insert into orderdetail(product_id,product_size,product_color,"+
												"product_weight,product_price,product_saleprice," + 
												"product_uses,remark,orderlist_id,product_workshop) values("+
												SqlNumber(sub[0]) + ",'" + 
												sub[1].Replace("'","''").Replace(",","，") + "','" +  
												sub[2].Replace("'","''").Replace(",","，") + "'," + SqlNumber(sub[3]) +
												"," + SqlNumber(sub[4]) + "," +  SqlNumber(sub[5]) + ",'" + 
												sub[7].Replace("'","''").Replace(",","，") + "','" +   
												sub[8].Replace("'","''").Replace(",","，") + "'," + orderlistid.ToString() + "," +
												SqlNumber(sub[6]) + ");";
										}
									}					
								}
								if (strinsertdetail.Length > 0)
								{
									// All line inserts run as one batch, and iaffects is their
									// combined row count.
									iaffects = SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, strinsertdetail);
								}
							}
							finally
							{
								// This also runs when SqlNumber throws partway through the lines,
								// so the header is deleted before the exception propagates.
								if (iaffects == 0)
								{
									SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, "delete from orderlist where order_id=@id", new SqlParameter("@id", orderlistid));
								}
							}
							if (strinsertdetail.Length > 0)
							{
								if (iaffects > 0)
								{
									this.Response.Write("true");
								}
								else
								{
									this.Response.Write("false");
								}
							}
							else
							{
								// A body with no insertable line gets the same "Tidak" reply as a
								// blank header field, after its header has been removed.
								this.Response.Write("Tidak");
								return;
							}										
								
						}
						else
						{
							this.Response.Write("false");
						}
					}


				}
				else//合同过期
				{
					this.Response.Write("contractfalse");
				}
				
			}
			else
			{
				this.Response.Write("customfalse");					
			}	
			#endregion
		}
		
		
		//获得客户
        private void getcustom()
        {           
			// Whatever Dictionary.GetCustom returns is written as the whole reply.
			this.Response.Write(Dictionary.GetCustom());
        }
		//通过该订票 order_valid order_proval
		private void passsheet()
		{
			string flag = Request.Params["flag"].ToString();
			// flag is written straight into order_valid. order_proval=1 takes the order out of the
			// awaiting-approval list, which requires order_proval=0.
			string strsql = "update orderlist set order_valid=" + SqlNumber(flag) + ",order_proval=1 where order_id=" + SqlNumber(Request.Params["orderid"].ToString());
			
			if (SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, strsql) > 0)
			{
				this.Response.Write("true");
			}
			else
			{
				this.Response.Write("false");
			}
		}
		//通过订单id删除
		private void deletesheetbyId(string orderid)
		{
			#region 代码折叠
			// This hides the order rather than deleting it. order_visual=1 drops it from
			// getBookinSheet and from every quota sum, while its lines stay stored.
			string updatestr = "update orderlist set order_visual=1 where order_id=" + SqlNumber(orderid);

			if (SQLHelper.ExecuteNonQuery(SQLHelper.txtConnectionString, CommandType.Text, updatestr) > 0)
			{
				this.Response.Write("true");
			}
			else
			{
				this.Response.Write("false");
			}				
			#endregion
		}
		private void getworkshop()
		{
			this.Response.Write(Dictionary.GetWorkShop());
		}
		//货品档案列表
		private void getproducts()
		{
			this.Response.Write(Dictionary.GetProduct());

		}


        /// <summary>
        /// Builds grid XML with 12 cells per row, the same count as the placeholder row written
        /// when there is no data.
        /// </summary>
        private void getdetail(string conditions)
        {
			string xmlstring = string.Empty; 
			Response.ContentType = "text/XML";

			string errReturn = "<?xml version=\"1.0\" encoding=\"UTF-8\"?><rows>";
			errReturn += "<row id=\"0\"><cell>0</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell></row>";
			errReturn += "</rows>";

			// An orderid of "0" returns the placeholder without a query. Page_Load has already
			// checked that orderid is numeric.
			if (Request.Params["orderid"].ToString() == "0")
			{
				this.Response.Write(errReturn);
			}
			else
			{
				int i = 0;
				// The inner joins leave out any line whose product or workshop row is missing.
				string sql = "select orderdetail_id,p.product_id,product_name,product_size,product_color,product_weight,"+
					"product_price,product_saleprice,d.product_workshop,f_name,"+
					"product_uses,remark from orderDetail d ,product p,workshop w where p.product_id=d.product_id and d.product_workshop=w.f_id  and " + conditions;

				DataTable table = SQLHelper.Query(SQLHelper.txtConnectionString, sql).Tables[0];
				if (table.Rows.Count == 0)
				{
					this.Response.Write(errReturn);
				}
				else
				{
					xmlstring = "<?xml version=\"1.0\" encoding=\"UTF-8\"?> ";
					
					xmlstring = xmlstring + "<rows>";
					for(i=0;i<table.Rows.Count;i++)
					{
						xmlstring = xmlstring + "<row id=\"" + table.Rows[i]["orderdetail_id"].ToString() + "\">";
						xmlstring = xmlstring + "<cell>" + table.Rows[i]["orderdetail_id"].ToString() + "</cell>";
						xmlstring = xmlstring + "<cell>" + table.Rows[i]["product_id"].ToString() + "</cell>";
						// Text columns are passed through SecurityElement.Escape for XML. Ids and
						// weights are written as they are, and prices go through
						// Dictionary.Precision.
						xmlstring = xmlstring + "<cell>" +  SecurityElement.Escape(table.Rows[i]["product_name"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" +  SecurityElement.Escape(table.Rows[i]["product_size"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" +  SecurityElement.Escape(table.Rows[i]["product_color"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" +  table.Rows[i]["product_weight"].ToString() + "</cell>";
						xmlstring = xmlstring + "<cell>" + Dictionary.Precision(table.Rows[i]["product_price"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" + Dictionary.Precision(table.Rows[i]["product_saleprice"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" + table.Rows[i]["product_workshop"].ToString() + "</cell>";
						xmlstring = xmlstring + "<cell>" + SecurityElement.Escape(table.Rows[i]["f_name"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" + SecurityElement.Escape(table.Rows[i]["product_uses"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" + SecurityElement.Escape(table.Rows[i]["remark"].ToString()) + "</cell></row>";
					}
					xmlstring = xmlstring + "</rows>";
					this.Response.Write(xmlstring);
				}
			}


        }
        /// <summary>
        /// Writes one page of order headers as grid XML with 8 cells per row. The no-data
        /// placeholder has 8 cells as well, but has no page, total or records elements.
        /// </summary>
        private void getBookinSheet(string conditions)
        {
			string xmlstring = string.Empty; 
			Response.ContentType = "text/XML";

			string errReturn = "<?xml version=\"1.0\" encoding=\"UTF-8\"?><rows>";
			errReturn += "<row id=\"0\"><cell>0</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell>";
			errReturn += "<cell>无数据</cell></row>";
			errReturn += "</rows>";


				int i = 0;				
				string page = Request.Params["page"].ToString();
				string rows = Request.Params["rows"].ToString();

				// The caller's conditions are appended directly. Hidden orders and orders with
				// order_delivery other than 0 are left out, and the newest receive_date comes
				// first.
				string allsql = "select receive_date,o.custom_id,custom_no,custom_name,order_kp,submit_date,order_date,order_id from orderlist o,custom as c where o.custom_id=c.custom_id and order_visual=0 and  order_delivery=0 and " + conditions + " order by receive_date"  + " DESC";

				// The whole query goes in as one quoted argument, which is why callers quote their
				// literals twice. page and rows are quoted only once.
				string orderBy = "exec p_page_split '" + allsql + "','" + page.Replace("'", "''") + "','" + rows.Replace("'", "''") +"'";


				DataSet dsp1 = SQLHelper.Query(SQLHelper.txtConnectionString, orderBy);
				// Rows come from the procedure's second result set, and the record count from the
				// first cell of its third.
				DataTable table = dsp1.Tables[1];
				if (table.Rows.Count == 0)
				{
					this.Response.Write(errReturn);
				}
				else
				{
					xmlstring = "<?xml version=\"1.0\" encoding=\"UTF-8\"?> ";


					// The total page count comes from Dictionary.getpage(records, rows). A rows
					// value that is not an integer makes Convert.ToInt32 throw.
					xmlstring = xmlstring + "<rows><page>" + page + "</page><total>" + 
						Dictionary.getpage(System.Convert.ToInt32(dsp1.Tables[2].Rows[0][0].ToString()),System.Convert.ToInt32(rows)) + "</total><records>" + 
						dsp1.Tables[2].Rows[0][0].ToString() + "</records>";

					for(i=0;i<table.Rows.Count;i++)
					{
						xmlstring = xmlstring + "<row id=\"" + table.Rows[i]["order_id"].ToString() + "\">";
						xmlstring = xmlstring + "<cell>" + table.Rows[i]["order_id"].ToString() + "</cell>";						
						xmlstring = xmlstring + "<cell>" + this.convertdate(table.Rows[i]["receive_date"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" + table.Rows[i]["custom_id"].ToString() + "</cell>";
						xmlstring = xmlstring + "<cell>" +  SecurityElement.Escape(table.Rows[i]["custom_no"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" +  SecurityElement.Escape(table.Rows[i]["custom_name"].ToString()) + "</cell>";
						string strkp = "K";
						// An order_kp of "0" is shown as B, and any other value as K.
						if (table.Rows[i]["order_kp"].ToString() == "0")
						{
							strkp = "B";
						}
						xmlstring = xmlstring + "<cell>" + strkp + "</cell>";
						xmlstring = xmlstring + "<cell>" + this.convertdate(table.Rows[i]["submit_date"].ToString()) + "</cell>";
						xmlstring = xmlstring + "<cell>" + this.convertdate(table.Rows[i]["order_date"].ToString()) + "</cell></row>";
					}
					xmlstring = xmlstring + "</rows>";
					this.Response.Write(xmlstring);
				}
				

        }


		/// <summary>
		/// Parses with the server culture and returns yyyy-MM-dd. A NULL date column arrives as "",
		/// which makes Convert.ToDateTime throw.
		/// </summary>
		private string convertdate(string datestr)
		{
			return System.Convert.ToDateTime(datestr).ToString("yyyy-MM-dd");
		}
    }
}
