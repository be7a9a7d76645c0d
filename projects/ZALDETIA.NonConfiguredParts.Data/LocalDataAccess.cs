/*
 * Reads item catalog data (class names, item rows, prices and lead times) from a Jet database file
 * over OLE DB. Initialize must run before any query. It checks that the file exists, opens the one
 * connection that every query reuses, loads the user when XML is given, and probes once whether
 * the items table has an EffectiveDate column. When that column exists, each item query adds a
 * correlated subquery. For each item number, the subquery keeps only the newest row dated on or
 * before the chosen date, or undated, so older and later versions of an item stay hidden. Lookups
 * that find nothing return zero or a default item, and Dispose releases the connection.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Collections;
using System.IO;
using System.Drawing;
using System.Text;
using System.Globalization;
using ZALDETIA.NonConfiguredParts;
using TormeVex;
namespace ZALDETIA.NonConfiguredParts.Data
{
	public class LocalDataAccess : IDataAccess
	{

		/// <summary>
		/// Created and opened in Initialize and shared by every query method; it stays null until
		/// then, so a query called before Initialize fails.
		/// </summary>
		private OleDbConnection pplusConn;
		private ZALDETIAArrayList preferences;
		private bool debugmode;
		private bool bLeadTimeVisible;

		//5/21/2008 PPLUS ENH - Used EffectiveDate
		private DateTime m_dtEffectiveDate;
		/// <summary>
		/// Set once by Initialize from the column probe; when false, every query leaves out the
		/// effective-date subquery and can return all versions of an item.
		/// </summary>
		private bool m_bHaveEffectiveDate;
		/// <summary>
		/// Stays null when Initialize receives no user XML; null is treated like a non-manufacturer
		/// user, so internal items are filtered out.
		/// </summary>
		private ZALDETIA.User.clsUser oUser;

		public LocalDataAccess()
		{
		}

		/// <summary>
		/// The order of steps matters: the file check runs before the connection is built, and the
		/// column probe needs the open connection. An EffectiveDate of DateTime.MinValue makes
		/// later queries use the date on which each query runs.
		/// </summary>
		public void Initialize(string DataBasePath, ZALDETIAArrayList preferences, string UserObjectXML, DateTime EffectiveDate)
		{

			this.preferences = preferences;
			//5/21/2008 PPLUS ENH - Used EffectiveDate
			m_dtEffectiveDate = EffectiveDate;

			// Throws FileNotFoundException with the path in its message, before any connection is
			// attempted.
			VerifyDataBase(DataBasePath);

			pplusConn = new OleDbConnection();
			//5/21/08 Added a password to master.mdb
			pplusConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=YOUR_DATABASE_PASSWORD;Data Source=" + DataBasePath + ";";

			pplusConn.Open();
			// Null and empty XML are handled alike: no user object is created.
			if ((UserObjectXML != null) && (UserObjectXML.Length > 0))
			{
				oUser = new ZALDETIA.User.clsUser();
				oUser.LoadSerialization(UserObjectXML);
			}
			//EffectiveDate
			m_bHaveEffectiveDate = CheckItemMasterForEffectiveDateColumn();
		}

		/// <summary>
		/// Records the debug flag, then does exactly the same setup as the four-argument overload.
		/// </summary>
		public void Initialize(string DataBaseLocation, ZALDETIAArrayList preferences, bool bdebugmode, string UserObjectXML, DateTime EffectiveDate)
		{
			debugmode = bdebugmode;

			Initialize(DataBaseLocation, preferences, UserObjectXML, EffectiveDate);
		}

		/// <summary>
		/// Only the connection is released; the null check makes this harmless before Initialize.
		/// </summary>
		public void Dispose()
		{
			if (pplusConn != null)
				pplusConn.Dispose();
		}
		public bool DebugMode
		{
			get { return debugmode; }
			set { debugmode = value; }
		}

		public bool LeadTimeVisible
		{
			get { return bLeadTimeVisible; }
			set { bLeadTimeVisible = value; }
		}

		/// <summary>
		/// Returns the distinct class names in the order the query sorts them; null classes are
		/// skipped, so an items table with no classes gives an empty list.
		/// </summary>
		public ArrayList GetAllClasses()
		{
			OleDbDataReader sqlReader;
			ArrayList results = new ArrayList();

			OleDbCommand dataCommand = new OleDbCommand("select distinct Class from items order by class",pplusConn);
			dataCommand.CommandType = CommandType.Text;

			sqlReader = dataCommand.ExecuteReader();

			while(sqlReader.Read())
			{
				if(!sqlReader.IsDBNull(0))
					results.Add(sqlReader.GetString(0));
			}

			sqlReader.Close();

			return results;
		}
		
		/// <summary>
		/// Fills a table named Items, sorted by class and then item number. A manufacturer user
		/// gets every item, and any other user, or no user, gets only rows whose internal flag is 0
		/// or null.
		/// </summary>
		public DataSet GetAllNonConfiguredItems()
		{
			//2/11/2009 PPLUSENH

			string sqlCommand;

			try
			{
				if ((oUser != null) && (oUser.Manufacturer))
				{
					sqlCommand = "select ID, Class, itemnumber, Description, UOM, Price, ExtraData, QuantityCanHaveDecimal from items ";
					// Keeps a row only when its id is the one the subquery chooses for that item
					// number: the top row of the item's rows dated on or before the effective
					// date, or undated, newest first. For example, rows dated D1 and D2 with D1 <
					// effective date < D2 leave only the D1 row. CStr compares both ids as text.
					if (m_bHaveEffectiveDate)
						sqlCommand += " where (select top 1 CStr(id) from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = CStr(items.id)";	
					sqlCommand += " order by class, itemnumber";
				}
				else
				{
					sqlCommand = "select ID, Class, itemnumber, Description, UOM, Price, ExtraData, QuantityCanHaveDecimal from items where (internal = 0 or internal is null) ";
					if (m_bHaveEffectiveDate)
						sqlCommand += " and  (select top 1 CStr(id) from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = CStr(items.id) ";	
					sqlCommand += " order by class, itemnumber";
				}
				OleDbDataAdapter myCommand = new OleDbDataAdapter(new OleDbCommand(sqlCommand, pplusConn) { CommandType = CommandType.Text });

				DataSet results = new DataSet();

				myCommand.Fill(results, "Items");

				return results;
			}		
			catch
			{
				// If the first query throws for any reason, the list is built again without the
				// internal filter, so internal items are then returned whatever the user.
				sqlCommand = "select ID, Class, itemnumber, Description, UOM, Price, ExtraData, QuantityCanHaveDecimal from items ";
				if (m_bHaveEffectiveDate)
					sqlCommand += " where (select top 1 CStr(id) from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = CStr(items.id)";
				sqlCommand += " order by class, itemnumber";
				OleDbDataAdapter myCommand = new OleDbDataAdapter(new OleDbCommand(sqlCommand, pplusConn) { CommandType = CommandType.Text });

				DataSet results = new DataSet();

				myCommand.Fill(results, "Items");

				return results;
			}

		}

		/// <summary>
		/// Looks up one item by code. The trimmed code is compared with the right-trimmed item
		/// number, and only the first matching row is mapped. When nothing matches, a new
		/// NonConfigItem with its default values is returned, not null. A null Code throws at Trim
		/// before any query runs.
		/// </summary>
		public NonConfigItem GetItem(string Code)
		{
			//2/11/2009 PPLUSENH

			string sqlCommand;
			OleDbDataReader sqlReader;
			NonConfigItem results = new NonConfigItem();
			try
			{
				if ((oUser != null) && (oUser.Manufacturer))
				{
					sqlCommand = "select * from items where RTrim(itemnumber) = '" + SafeString(Code.Trim()) + "'";
				}
				else
				{
					sqlCommand = "select * from items where RTrim(itemnumber) = '" + SafeString(Code.Trim()) + "' and (internal is null or internal = 0) ";
				}

				if (m_bHaveEffectiveDate)
					sqlCommand += " and (select top 1 CStr(id) from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = CStr(items.id)";		

				OleDbCommand dataCommand = new OleDbCommand(sqlCommand,pplusConn);
				dataCommand.CommandType = CommandType.Text;

				sqlReader = dataCommand.ExecuteReader();
			}
			catch
			{
				// Same fallback as GetAllNonConfiguredItems: when the first command throws, the
				// lookup runs again without the internal filter.
				sqlCommand = "select * from items where RTrim(itemnumber) = '" + SafeString(Code.Trim()) + "'";

				if (m_bHaveEffectiveDate)
					sqlCommand += " and (select top 1 CStr(id) from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = CStr(items.id)";		

				OleDbCommand dataCommand = new OleDbCommand(sqlCommand,pplusConn);
				dataCommand.CommandType = CommandType.Text;

				sqlReader = dataCommand.ExecuteReader();
			
			}

			try
			{
			if(sqlReader.Read())
			{
				if (sqlReader["Class"] != System.DBNull.Value)
					results.Class = (string)sqlReader["Class"];
				if (sqlReader["Description"] != System.DBNull.Value)
					results.Description = (string)sqlReader["Description"];
				if (sqlReader["ExtraData"] != System.DBNull.Value)
					results.ExtraData =(string)sqlReader["ExtraData"];
				// ID, ItemNumber and Price are read without a null check; a DBNull in any of them
				// throws, and the exception leaves GetItem after the finally closes the reader.
				results.ID = (Guid)sqlReader["ID"];
				results.ItemNumber = (string)sqlReader["ItemNumber"];
				results.Price = Convert.ToSingle(sqlReader["Price"]);
				if (sqlReader["UOM"] != System.DBNull.Value)
					results.UOM = (string)sqlReader["UOM"];

				if (sqlReader["QuantityCanHaveDecimal"] != System.DBNull.Value)
					results.QuantityCanHaveDecimal =  Convert.ToBoolean(sqlReader["QuantityCanHaveDecimal"]);

				// 2008-UPGRADE, the new Cutting Extension requires Item settings
				try
				{
					// Reading a column that the result does not contain throws. The catch then
					// sets all six length settings to their defaults, including any that were
					// already read.
					if (sqlReader["CanHaveLength"] != System.DBNull.Value)
						results.CanHaveLength = Convert.ToBoolean(sqlReader["CanHaveLength"]);
					if (sqlReader["MinLength"] != System.DBNull.Value)
						results.MinLength = Convert.ToSingle(sqlReader["MinLength"]);
					if (sqlReader["MaxLength"] != System.DBNull.Value)
						results.MaxLength = Convert.ToSingle(sqlReader["MaxLength"]);
					if (sqlReader["CanRoundLength"] != System.DBNull.Value)
						results.CanRoundLength = Convert.ToBoolean(sqlReader["CanRoundLength"]);
					if (sqlReader["LengthUOM"] != System.DBNull.Value)
						results.LengthUOM = (UnitOfMeasurement)Convert.ToInt32(sqlReader["LengthUOM"]);
					if (sqlReader["RoundLengthTo"] != System.DBNull.Value)
						results.RoundingType = (RoundingTypes)Convert.ToInt32(sqlReader["RoundLengthTo"]);
				}
				catch
				{
					results.CanHaveLength = false;
					results.MinLength = 0;
					results.MaxLength = 0;
					results.CanRoundLength = false;
					results.RoundingType = RoundingTypes.None;
					results.LengthUOM = UnitOfMeasurement.inches;
				}

				try
				{
					if (sqlReader["UnitDrawing"] != System.DBNull.Value)
					{
						// UnitDrawing holds base64 text. The decoded bytes are written into a
						// MemoryStream, which the Bitmap constructor reads. Any decode or image
						// error is swallowed, and Image keeps its default.
						string myString = (string)sqlReader["UnitDrawing"];
						byte[] aux = Convert.FromBase64String(myString);
						MemoryStream aux2 = new MemoryStream();
						aux2.Write(aux, 0, aux.Length);
						results.Image = new Bitmap(aux2);
					}
				}
				catch
				{
					// 2008-UPGRADE, We are ignoring errors thrown because of Base64 bugs
				}
				try
				{
					// 2008-UPGRADE, the new Cutting Extension requires Item settings
					if (sqlReader["DiscountID"] != System.DBNull.Value)
						results.DiscountID = (Guid)sqlReader["DiscountID"];
				}
				catch
				{
					// A missing column or a value that is not a Guid gives Guid.Empty.
					results.DiscountID = Guid.Empty;
				}
				try
				{
					// The value is unboxed as int before conversion, so only a nonzero int gives
					// true; a value of any other type ends in the catch and gives false.
					if (sqlReader["Taxable"] != System.DBNull.Value)
						results.Taxable = Convert.ToBoolean((int)sqlReader["Taxable"]);
				}
				catch
				{
					results.Taxable = false;
				}
			}
			}
			finally
			{
				// Closes the reader on every path, including when one of the mapping casts above
				// throws.
				sqlReader.Close();
			}
			return results;
		}

		private void VerifyDataBase(string sDataBasePath)
		{
			if (File.Exists(sDataBasePath) == false)
			{
				throw new FileNotFoundException("Database " + sDataBasePath + " is missing"); ;
			}
		}
		/// <summary>
		/// Succeeds only if items has an EffectiveDate column: the where clause matches no rows, so
		/// only the column reference can fail. Any exception, not just a missing column, gives
		/// false.
		/// </summary>
		private bool CheckItemMasterForEffectiveDateColumn()
		{
			bool bReturn = true;
			try
			{
				string sqlQuery;
				sqlQuery = "select EffectiveDate from items where 1=0";
				OleDbCommand myCommand = new OleDbCommand(sqlQuery, pplusConn);
				myCommand.ExecuteNonQuery();

			}
			catch
			{
				bReturn = false;
			}
			return bReturn ;
		}


		/// <summary>
		/// Matches the id as a quoted text literal. Returns 0 when no row matches, when the price
		/// is null, or when the row is filtered out as a non-current version of its item.
		/// </summary>
		public float GetItemPrice(Guid ID)
		{
			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".

			string sqlQuery; 
			OleDbDataReader sqlReader;
			float itemPrice = 0;

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".
			sqlQuery = "select price from items where id = '" + ID.ToString() + "'";

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".
			if (m_bHaveEffectiveDate)
				sqlQuery += " and (select top 1 CStr(id) from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = CStr(items.id)";		
					
			OleDbCommand dataCommand = new OleDbCommand(sqlQuery,pplusConn);
			dataCommand.CommandType = CommandType.Text;

			sqlReader = dataCommand.ExecuteReader();

			if(sqlReader.Read() && !sqlReader.IsDBNull(0))
			{
				itemPrice = Convert.ToSingle(sqlReader[0]);
			}

			sqlReader.Close();
			return itemPrice;
		}


 
		/// <summary>
		/// Same as the Guid overload but by exact item number. Unlike GetItem, no trimming is done,
		/// so trailing spaces in Code prevent a match.
		/// </summary>
		public float GetItemPrice(String Code)
		{

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".

			string sqlQuery;
			OleDbDataReader sqlReader;
			float itemPrice = 0;

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".
			sqlQuery = "select price from items where itemnumber = '" + SafeString(Code) + "'";

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".
			if (m_bHaveEffectiveDate)
				sqlQuery += " and (select top 1 CStr(id) from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = CStr(items.id)";		
					
			OleDbCommand dataCommand = new OleDbCommand(sqlQuery,pplusConn);
			dataCommand.CommandType = CommandType.Text;

			sqlReader = dataCommand.ExecuteReader();

			if(sqlReader.Read() && !sqlReader.IsDBNull(0))
			{
				itemPrice = Convert.ToSingle(sqlReader[0]);
			}

			sqlReader.Close();
			return itemPrice;
		}

		/// <summary>
		/// GetInt32 needs the column to come back as a 32-bit integer. The result is 0 when no
		/// current row matches or the value is null, and a null ItemNumber throws at ToString.
		/// </summary>
		public int GetLeadTime(string ItemNumber)
		{
			//4/6/2008 PPLUSENH - Filters for EffectiveDate For Return "LeadTime".
			string sqlQuery;
			OleDbDataReader sqlReader;

			int leadTime = 0;
			//4/6/2008 PPLUSENH - Filters for EffectiveDate For Return "LeadTime".
			sqlQuery = "select leadtime from items where itemnumber = '" + SafeString(ItemNumber.ToString()) + "'";

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "LeadTime".
			if (m_bHaveEffectiveDate)
				sqlQuery += " and (select top 1 CStr(id) from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = CStr(items.id)";		
					
			OleDbCommand dataCommand = new OleDbCommand(sqlQuery,pplusConn);
			dataCommand.CommandType = CommandType.Text;

			sqlReader = dataCommand.ExecuteReader();

			if(sqlReader.Read() && !sqlReader.IsDBNull(0))
			{
				leadTime = sqlReader.GetInt32(0);
			}

			sqlReader.Close();
			return leadTime;
		}

		/// <summary>
		/// Id form of the lookup above, with the same zero results and the same effective-date
		/// filter.
		/// </summary>
		public int GetLeadTime(Guid ID)
		{
			//4/6/2008 PPLUSENH - Filters for EffectiveDate For Return "LeadTime".
			string sqlQuery;
			OleDbDataReader sqlReader;

			int leadTime = 0;
			//4/6/2008 PPLUSENH - Filters for EffectiveDate For Return "LeadTime".
			sqlQuery = "select leadtime from items where id = '" + ID.ToString() + "'";

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "LeadTime".
			if (m_bHaveEffectiveDate)
				sqlQuery += " and (select top 1 CStr(id) from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = CStr(items.id)";		
					
			OleDbCommand dataCommand = new OleDbCommand(sqlQuery,pplusConn);
			dataCommand.CommandType = CommandType.Text;

			sqlReader = dataCommand.ExecuteReader();

			if(sqlReader.Read() && !sqlReader.IsDBNull(0))
			{
				leadTime = sqlReader.GetInt32(0);
			}

			sqlReader.Close();
			return leadTime;
		}
 
		/// <summary>
		/// Doubles each single quote so the value can sit inside a quoted SQL literal; for example,
		/// 5'X becomes 5''X. Null gives an empty string, which then matches only empty item
		/// numbers.
		/// </summary>
		private string SafeString(String instr)
		{
			String outstr = "";
			if (instr != null)
			{
				outstr = instr.Replace("'","''");
			}
			return outstr;
		}
		
		/// <summary>
		/// Jet date literal in #...# form. MinValue stands for "use today". The literal is always
		/// written month first, as Jet expects, whatever the current culture.
		/// </summary>
		private string FormatCurrentDate()
		{
			// Evaluated on each call, so the MinValue case follows the date on which the query
			// runs, not the date Initialize ran.
			if (m_dtEffectiveDate == DateTime.MinValue)
				return "#" + System.DateTime.Today.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + "#";
			else
				return "#" + m_dtEffectiveDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + "#";
		}
	}
}
