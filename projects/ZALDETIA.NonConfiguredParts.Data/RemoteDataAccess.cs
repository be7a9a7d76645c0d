/*
 * Performs the same item lookups as the Jet-backed class, against SQL Server through one
 * SqlConnection. That connection's connection string is passed to Initialize as DataBaseLocation.
 * Initialize opens the connection, loads the user when XML is given, and probes for an
 * EffectiveDate column, and the queries depend on that setup. Most lookups fill a DataSet table
 * named Items rather than reading row by row. The effective-date subquery compares ids directly,
 * and dates enter the SQL as quoted yyyy-MM-dd strings.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Drawing;
using TormeVex;
using ZALDETIA.NonConfiguredParts.Data;
namespace ZALDETIA.NonConfiguredParts.Data
{
	public class RemoteDataAccess : IDataAccess
	{
		/// <summary>
		/// Opened in Initialize and reused by every query; the adapters find it open and leave it
		/// open after Fill.
		/// </summary>
		private SqlConnection pplusConn;
		private ZALDETIAArrayList preferences;
		private bool debugmode;
		private bool bLeadTimeVisible;
		/// <summary>
		/// Stays null without user XML, which gives the non-manufacturer filtering.
		/// </summary>
		private ZALDETIA.User.clsUser oUser;

		//5/21/2008 PPLUSENH
		private DateTime m_dtEffectiveDate;
		/// <summary>
		/// Set once by Initialize from the column probe and checked by every item query.
		/// </summary>
		private bool m_bHaveEffectiveDate;
		/// <summary>
		/// Keeps the connection string that Initialize received.
		/// </summary>
		private string sDataBaseLocation;
		public RemoteDataAccess()
		{
		}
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
		/// Records the debug flag, then does the same setup as the four-argument overload.
		/// </summary>
		public void Initialize(string DataBaseLocation, ZALDETIAArrayList preferences, bool bdebugmode, string UserObjectXML, DateTime EffectiveDate)
		{
			debugmode = bdebugmode;

			Initialize(DataBaseLocation, preferences, UserObjectXML, EffectiveDate);
		}

		/// <summary>
		/// Unlike the Jet version, there is no file check here. DataBaseLocation is used directly
		/// as the connection string, and Open throws if the connection cannot be made. A MinValue
		/// EffectiveDate makes queries use the date on which each one runs.
		/// </summary>
		public void Initialize(string DataBaseLocation, ZALDETIAArrayList preferences, string UserObjectXML, DateTime EffectiveDate)
		{
			this.preferences = preferences;
			sDataBaseLocation = DataBaseLocation;
			//5/21/2008 PPLUSENH
			m_dtEffectiveDate = EffectiveDate;

			pplusConn = new SqlConnection();
			pplusConn.ConnectionString = DataBaseLocation;

			pplusConn.Open();
			if ((UserObjectXML != null) && (UserObjectXML.Length > 0))
			{
				oUser = new ZALDETIA.User.clsUser();
				oUser.LoadSerialization(UserObjectXML);
			}

			//EffectiveDate
			m_bHaveEffectiveDate = CheckItemMasterForEffectiveDateColumn();
		}


		/// <summary>
		/// Fills a DataSet with the distinct classes, then copies the non-null values in query
		/// order; no classes gives an empty list.
		/// </summary>
		public ArrayList GetAllClasses()
		{
			DataSet dataSet;
			ArrayList results = new ArrayList();

			SqlDataAdapter myCommand = new SqlDataAdapter(new SqlCommand("select distinct Class from items order by class",pplusConn) { CommandType = System.Data.CommandType.Text} );

			dataSet = new DataSet();

			myCommand.Fill(dataSet,"Items");

			foreach(DataRow aRow in dataSet.Tables[0].Rows)
			{
				if (!aRow.IsNull(0))
					results.Add((string)aRow[0]);
			}

			return results;
		}

		/// <summary>
		/// Returns 0 when no row matches or the price is null. With the effective-date filter, an
		/// order by clause is also added, but only the first row is read.
		/// </summary>
		public float GetItemPrice(Guid ID)
		{
			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".

			string sqlQuery; 
			SqlDataReader sqlReader;
			float itemPrice = 0;

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".
			sqlQuery = "select price from items where id = '" + ID.ToString() + "'";

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".
			if (m_bHaveEffectiveDate)
				{
					sqlQuery = sqlQuery + " and (select top 1 id from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = items.id";		
					sqlQuery += " order by class, itemnumber";
				}
					
			SqlCommand dataCommand = new SqlCommand(sqlQuery,pplusConn);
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
		/// Picks the current price in its own way, without the subquery. It takes every row for the
		/// item number dated on or before the effective date, or undated, newest first, and reads
		/// the first. For example, rows dated D1 &lt; D2 with the effective date after D2 give the
		/// D2 price. SQL Server sorts nulls last in descending order, so an undated row wins only
		/// when no dated row qualifies.
		/// </summary>
		public float GetItemPrice(String Code)
		{
			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".

			string sqlQuery;
			SqlDataReader sqlReader;
			float itemPrice = 0;

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".
			sqlQuery = "select price from items where itemnumber = '" + SafeString(Code) + "'";

			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "Price".
			if (m_bHaveEffectiveDate)
				{
					sqlQuery += " and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null)";		
					sqlQuery += " order by effectivedate desc";
				}
					
			SqlCommand dataCommand = new SqlCommand(sqlQuery,pplusConn);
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
		/// Builds the Items table sorted by class and then item number. Manufacturers see every
		/// item, and other users, or no user, see only rows whose internal flag is 0 or null.
		/// </summary>
		public DataSet GetAllNonConfiguredItems()
		{
			string sqlCommand;
			DataSet results;
			//2/11/2009 PPLUSENH
			try {
					   
				if ((oUser != null) && (oUser.Manufacturer))
				{
					sqlCommand = "select ID, Class, itemnumber, Description, UOM, Price, ExtraData, QuantityCanHaveDecimal from items ";
					
					if (m_bHaveEffectiveDate)
					{
						// Keeps the row whose id the subquery chooses: among the item number's
						// rows dated on or before the effective date, or undated, the top one by
						// newest date. Rows dated D1 < effective date < D2 leave only D1.
						sqlCommand += " where (select top 1 id from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = items.id";		
					}
						
					sqlCommand += " order by class, itemnumber";					
				}
				else
				{
					sqlCommand = "select ID, Class, itemnumber, Description, UOM, Price, ExtraData, QuantityCanHaveDecimal from items where (internal = 0 or internal is null) ";
					
					if (m_bHaveEffectiveDate)
					{
						sqlCommand += " and (select top 1 id from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = items.id";		
					}						
					sqlCommand += " order by class, itemnumber";
				}

				SqlDataAdapter myCommand = new SqlDataAdapter(new SqlCommand(sqlCommand,pplusConn) { CommandType = CommandType.Text } );
				results = new DataSet();

				myCommand.Fill(results,"Items");

				return results;
			}
			catch
			{
				// If the first query throws for any reason, the list is rebuilt without the
				// internal filter, so internal items are then shown to every user.
				sqlCommand = "select ID, Class, itemnumber, Description, UOM, Price, ExtraData, QuantityCanHaveDecimal from items ";

				if (m_bHaveEffectiveDate)
				{
					sqlCommand += " where (select top 1 id from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = items.id";		
				}						
				sqlCommand += " order by class, itemnumber";

				SqlDataAdapter myCommand = new SqlDataAdapter(new SqlCommand(sqlCommand,pplusConn) { CommandType = CommandType.Text } );
				results = new DataSet();
				myCommand.Fill(results,"Items");
				return results;
			}

		}	


		/// <summary>
		/// Looks up one item by trimmed code against the right-trimmed item number. When nothing
		/// matches, a NonConfigItem with default values is returned; a null Code throws at Trim.
		/// </summary>
		public NonConfigItem GetItem(string Code)
		{
			//2/11/2009 PPLUSENH
			string sqlCommand;
			DataSet dataSet;
			NonConfigItem results = new NonConfigItem();


			//2/11/2009 PPLUSENH
			try
			{
				if ((oUser != null) && (oUser.Manufacturer))
				{
					sqlCommand = "select * from items where RTrim(itemnumber) = '" + SafeString(Code.Trim()) + "' ";
				}
				else
				{
					sqlCommand = "select * from items where RTrim(itemnumber) = '" + SafeString(Code.Trim()) + "' and (internal is null or internal = 0) ";
				}

				//4/5/2008 PPLUSENH - Filters for EffectiveDate
				if (m_bHaveEffectiveDate)
				{
					sqlCommand += " and (select top 1 id from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = items.id";		
				}

					
				SqlDataAdapter myCommand = new SqlDataAdapter(new SqlCommand(sqlCommand,pplusConn) { CommandType = CommandType.Text });

				dataSet = new DataSet();

				myCommand.Fill(dataSet,"Items");
			}
			catch
			{
				// Fallback that runs when the first query throws; it drops the internal filter.
				sqlCommand = "select * from items where RTrim(itemnumber) = '" + SafeString(Code.Trim()) + "'";

				//4/5/2008 PPLUSENH - Filters for EffectiveDate
				if (m_bHaveEffectiveDate)
					sqlCommand += " and (select top 1 id from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = items.id";		
				
				SqlDataAdapter myCommand = new SqlDataAdapter(new SqlCommand(sqlCommand,pplusConn) { CommandType = CommandType.Text });

				dataSet = new DataSet();

				myCommand.Fill(dataSet,"Items");
				
			}

			// Only the first row of the filled table is mapped.
			if (dataSet.Tables[0].Rows.Count > 0)
			{
				if (!dataSet.Tables[0].Rows[0].IsNull("Class"))
					results.Class = (string)dataSet.Tables[0].Rows[0]["Class"];
				if (!dataSet.Tables[0].Rows[0].IsNull("Description"))
					results.Description = (string)dataSet.Tables[0].Rows[0]["Description"];
				if (!dataSet.Tables[0].Rows[0].IsNull("ExtraData"))
					results.ExtraData = (string)dataSet.Tables[0].Rows[0]["ExtraData"];
				// ID, ItemNumber and Price have no null check; a DBNull in any of them throws out
				// of GetItem.
				results.ID = (Guid)dataSet.Tables[0].Rows[0]["ID"];
				results.ItemNumber = (string)dataSet.Tables[0].Rows[0]["ItemNumber"];
				results.Price = Convert.ToSingle(dataSet.Tables[0].Rows[0]["Price"]);
				if (!dataSet.Tables[0].Rows[0].IsNull("UOM"))
					results.UOM = (string)dataSet.Tables[0].Rows[0]["UOM"];
				if (!dataSet.Tables[0].Rows[0].IsNull("QuantityCanHaveDecimal"))
					results.QuantityCanHaveDecimal =  Convert.ToBoolean(dataSet.Tables[0].Rows[0]["QuantityCanHaveDecimal"]);
				
				// 2008-UPGRADE, the new Cutting Extension requires Item settings
				if (!dataSet.Tables[0].Rows[0].IsNull("CanHaveLength"))
					results.CanHaveLength = Convert.ToBoolean(dataSet.Tables[0].Rows[0]["CanHaveLength"]);
				// These length reads, together with CanHaveLength just above, are not inside a
				// try. If a column is missing, IsNull throws and GetItem fails, whereas the Jet
				// version falls back to default values.
				if (!dataSet.Tables[0].Rows[0].IsNull("MinLength"))
					results.MinLength = Convert.ToSingle(dataSet.Tables[0].Rows[0]["MinLength"]);
				if (!dataSet.Tables[0].Rows[0].IsNull("MaxLength"))
					results.MaxLength = Convert.ToSingle(dataSet.Tables[0].Rows[0]["MaxLength"]);
				if (!dataSet.Tables[0].Rows[0].IsNull("CanRoundLength"))
					results.CanRoundLength = Convert.ToBoolean(dataSet.Tables[0].Rows[0]["CanRoundLength"]);
				if (!dataSet.Tables[0].Rows[0].IsNull("LengthUOM"))
					results.LengthUOM = (UnitOfMeasurement)Convert.ToInt32(dataSet.Tables[0].Rows[0]["LengthUOM"]);
				if (!dataSet.Tables[0].Rows[0].IsNull("RoundLengthTo"))
					results.RoundingType = (RoundingTypes)Convert.ToInt32(dataSet.Tables[0].Rows[0]["RoundLengthTo"]);

				try
				{
				// 2008-UPGRADE, the new Cutting Extension requires Item settings	
					if (dataSet.Tables[0].Rows[0]["DiscountID"] != System.DBNull.Value)
						results.DiscountID = (Guid)dataSet.Tables[0].Rows[0]["DiscountID"];
				}
				catch
				{
					// A missing DiscountID column or a value that is not a Guid gives Guid.Empty.
					results.DiscountID = Guid.Empty;
				}
				try
				{
					// 2008-UPGRADE, the new Cutting Extension requires Item settings
					if (dataSet.Tables[0].Rows[0]["Taxable"] != System.DBNull.Value)
						results.Taxable = Convert.ToBoolean((int)dataSet.Tables[0].Rows[0]["Taxable"]);
				}
				catch
				{
					// Taxable is unboxed as int, so only an int value converts; a value of any
					// other type gives false here.
					results.Taxable = false;
				}

				try
				{
					if (dataSet.Tables[0].Rows[0]["UnitDrawing"] != System.DBNull.Value)
					{
						// Decodes base64 text into a bitmap through a MemoryStream; decode or
						// image errors are swallowed, and Image keeps its default.
						string myString = (string)dataSet.Tables[0].Rows[0]["UnitDrawing"];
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
			}
			
			return results;
		}
		/// <summary>
		/// Returns 0 only when no row matches. A null leadtime makes the (int) unboxing throw
		/// InvalidCastException instead of giving 0.
		/// </summary>
		public int GetLeadTime(Guid ID)
		{
			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "LeadTime".
			string sqlQuery;
			DataSet myResults;
	
			int dataResult = 0;
			sqlQuery = "select leadtime from items where id = '" + ID.ToString() + "'";

			if (m_bHaveEffectiveDate)
			{
				sqlQuery = sqlQuery + " and (select top 1 id from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = items.id";		
			}
				
			SqlDataAdapter myCommand = new SqlDataAdapter(new SqlCommand(sqlQuery,pplusConn) { CommandType = CommandType.Text });

			myResults = new DataSet();

			myCommand.Fill(myResults,"Items");

			if (myResults.Tables[0].Rows.Count > 0)
			{
				dataResult = (int)myResults.Tables[0].Rows[0][0];
			}

			return dataResult;
		}
		/// <summary>
		/// Item-number form of the lookup above, with the same 0 result and the same throw on a
		/// null leadtime; a null ItemNumber throws at ToString.
		/// </summary>
		public int GetLeadTime(string ItemNumber)
		{
			//4/5/2008 PPLUSENH - Filters for EffectiveDate For Return "LeadTime".
			string sqlQuery;
			DataSet myResults;
	
			int dataResult = 0;
			sqlQuery = "select leadtime from items where itemnumber = '" + SafeString(ItemNumber.ToString()) + "'";

			if (m_bHaveEffectiveDate)
			{
				sqlQuery = sqlQuery + " and (select top 1 id from items as temptable where items.itemnumber = temptable.itemnumber and ((EffectiveDate <= " + FormatCurrentDate() + ") or EffectiveDate is null) order by effectivedate desc) = items.id";		
			}
				
			SqlDataAdapter myCommand = new SqlDataAdapter(new SqlCommand(sqlQuery,pplusConn) { CommandType = CommandType.Text });

			myResults = new DataSet();

			myCommand.Fill(myResults,"Items");

			if (myResults.Tables[0].Rows.Count > 0)
			{
				dataResult = (int)myResults.Tables[0].Rows[0][0];
			}

			return dataResult;
		}
		//4/5/2008 PPLUSENH
		private bool CheckItemMasterForEffectiveDateColumn()
		{
			// Starts true and turns false on any exception from the probe, which selects the
			// column but matches no rows.
			bool bReturn = true;
			try
			{
				string sqlQuery;
				sqlQuery = "select EffectiveDate from items where 1=0";
				SqlCommand myCommand = new SqlCommand(sqlQuery, pplusConn);
				myCommand.ExecuteNonQuery();

			}
			catch
			{
				bReturn = false;
			}
			return bReturn ;
		}
		/// <summary>
		/// Doubles each single quote for use inside a quoted SQL literal; null gives an empty
		/// string.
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
		/// Returns the effective date, or the current date when it is MinValue, as a quoted
		/// yyyy-MM-dd literal for comparison with EffectiveDate. It is recomputed on each call.
		/// </summary>
		private string FormatCurrentDate()
		{
			if (m_dtEffectiveDate == DateTime.MinValue)
				return "'" + System.DateTime.Today.ToString("yyyy-MM-dd") + "'";
			else
				return "'" + m_dtEffectiveDate.ToString("yyyy-MM-dd") + "'";
		}
	}
}
