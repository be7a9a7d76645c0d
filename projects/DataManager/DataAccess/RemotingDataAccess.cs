using System;
using System.Data;
using System.Runtime.Remoting;
using EldaRix;
using ZALDETIAShared;
using ZALDETIAShared.BLL;
using ZALDETIAShared.Components;

namespace DataManager.DataAccess
{
	/// <summary>
	/// Class to handle the remoting to a lower level DataServices server
	/// </summary>
	public class RemotingDataAccess : IDataAccess
	{
		/// <summary>
		/// Member variable to hold the DbConnect instance
		/// </summary>
		private DbConnect m_pDbConnect;
		/// <summary>
		/// Member variable to hold the connection string
		/// </summary>
		private string m_sConnectionString;
		/// <summary>
		/// Member variable to hold the zip manager instance
		/// </summary>
		private ZipManager m_pZipManager;
		/// <summary>
		/// Member variable to hold the user name
		/// </summary>
		private string m_sUserName;
		/// <summary>
		/// Member variable to hold the password
		/// </summary>
		private string m_sPassword;
		/// <summary>
		/// Member variable to hold the senquel server IP address
		/// p plus server
		/// </summary>
		private string m_sSqlServerPPlusIP;
		/// <summary>
		/// Member variable to hold the senquel server IP address
		/// braberen
		/// </summary>
		private string m_sSqlServerBrabeRenIP;
		/// <summary>
		/// Member variable to hold the senquel server IP address
		/// integration
		/// </summary>
		private string m_sSqlServerIntegration;
		/// <summary>
		/// Member variable to hold the senquel server IP address
		/// NonConfigured
		/// </summary>
		private string m_sSqlServerNonConfigured;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="user">user name data manager</param>
		/// <param name="password">user password for data manager</param>
		/// <param name="url">url to the dataservices remoting instance</param>
		/// <param name="sqlServerPPlusIP">sql server ip address to use</param>
		public RemotingDataAccess( string user, string password, string url, string sqlServerPPlusIP, string sqlServerBrabeRenIP, string sqlServerIntegration, string sqlServerNonConfigured )
		{
			// Registration must come before the new on the next line: once DbConnect is registered
			// as a well-known client type for this url, new DbConnect() returns a proxy to the
			// remote object instead of a local instance. The registration applies to the whole
			// AppDomain, so constructing a second RemotingDataAccess registers DbConnect again.
			// .NET Remoting rejects a second redirection of an already registered type with a
			// RemotingException.
			RemotingConfiguration.RegisterWellKnownClientType(typeof(DbConnect), url );
			m_pDbConnect = new DbConnect();

			m_sUserName = user;
			m_sPassword = password;
			m_sSqlServerPPlusIP = sqlServerPPlusIP;
			m_sSqlServerBrabeRenIP = sqlServerBrabeRenIP;
			m_sSqlServerIntegration = sqlServerIntegration;
			m_sSqlServerNonConfigured = sqlServerNonConfigured;
			// One ZipManager serves every call on this instance. Every Update*Zip method sends
			// what it compresses here, and every Get*Zip method decompresses through it, so both
			// directions always use the same compression.
			m_pZipManager = new ZipManager();
		}
		/// <summary>
		/// Method to set the connection string
		/// </summary>
		/// <param name="connectionString">connection string to set</param>
		public void SetConnectionString(string connectionString )
		{
			//If SQL Ip not specified, return
			if(m_sSqlServerPPlusIP.Trim().Length == 0)
			{
				// When no override address is configured, the caller's connection string is kept
				// unchanged. A null override address is not treated as empty: Trim() on it throws
				// a NullReferenceException before this check is reached.
				m_sConnectionString = connectionString;
				return;
			}

			//Find index of = character and then of ;
			int startIndex = connectionString.IndexOf("=") + 1;
			// The server name is taken as the text between the first '=' and the first ';'. For
			// "Data Source=DBHOST;Initial Catalog=X", startIndex is 11 + 1 = 12 and endIndex is
			// 18, so oldServerName is "DBHOST". This only works when the server key/value pair
			// comes first in the string. With no '=', startIndex becomes 0. With no ';', endIndex
			// is -1 and Substring throws an ArgumentOutOfRangeException.
			int endIndex = connectionString.IndexOf(";");
			// Replace swaps every occurrence of oldServerName, not only the first. A database name
			// or other value containing the same text is rewritten as well.
			string oldServerName = connectionString.Substring(startIndex, endIndex - startIndex );

			//Repplace old server name with the IP address
			m_sConnectionString = connectionString.Replace(oldServerName, m_sSqlServerPPlusIP );
		}
		
		/// <summary>
		/// Method to set the connection string
		/// </summary>
		/// <param name="connectionString">connection string to set</param>
		public void SetConnectionStringBrabeRen(string connectionString )
		{
			//If SQL Ip not specified, return
			if(m_sSqlServerBrabeRenIP.Trim().Length == 0)
			{
				// This is the same rewrite as SetConnectionString, but it uses the BrabeRen
				// override address. All four setters write the one shared m_sConnectionString, so
				// whichever setter ran last decides the target for every later call.
				m_sConnectionString = connectionString;
				return;
			}

			//Find index of = character and then of ;
			int startIndex = connectionString.IndexOf("=") + 1;
			// The server name is the text from just after the first '=' up to the first ';'. The
			// same ordering requirement and the same exceptions apply as in SetConnectionString.
			int endIndex = connectionString.IndexOf(";");
			string oldServerName = connectionString.Substring(startIndex, endIndex - startIndex );

			//Repplace old server name with the IP address
			m_sConnectionString = connectionString.Replace(oldServerName, m_sSqlServerBrabeRenIP );
		}
		
		/// <summary>
		/// Method to set the connection string
		/// </summary>
		/// <param name="connectionString">connection string to set</param>
		public void SetConnectionStringIntegration(string connectionString )
		{
			//If SQL Ip not specified, return
			if(m_sSqlServerIntegration.Trim().Length == 0)
			{
				// Integration variant: it falls back to the given string unchanged when the
				// Integration override is blank. It overwrites the same shared field as the other
				// setters.
				m_sConnectionString = connectionString;
				return;
			}

			//Find index of = character and then of ;
			int startIndex = connectionString.IndexOf("=") + 1;
			// The server name is the text between the first '=' and the first ';'. A string
			// without ';' throws in the Substring below.
			int endIndex = connectionString.IndexOf(";");
			string oldServerName = connectionString.Substring(startIndex, endIndex - startIndex );

			//Repplace old server name with the IP address
			m_sConnectionString = connectionString.Replace(oldServerName, m_sSqlServerIntegration );
		}
		
		/// <summary>
		/// Method to set the connection string
		/// </summary>
		/// <param name="connectionString">connection string to set</param>
		public void SetConnectionStringNonConfigured(string connectionString )
		{
			//If SQL Ip not specified, return
			if(m_sSqlServerNonConfigured.Trim().Length == 0)
			{
				// NonConfigured variant: it falls back to the given string unchanged when the
				// NonConfigured override is blank. It overwrites the same shared field as the
				// other setters.
				m_sConnectionString = connectionString;
				return;
			}

			//Find index of = character and then of ;
			int startIndex = connectionString.IndexOf("=") + 1;
			// The server name is the text between the first '=' and the first ';'. A string
			// without ';' throws in the Substring below.
			int endIndex = connectionString.IndexOf(";");
			string oldServerName = connectionString.Substring(startIndex, endIndex - startIndex );

			//Repplace old server name with the IP address
			m_sConnectionString = connectionString.Replace(oldServerName, m_sSqlServerNonConfigured );
		}
		
		/// <summary>
		/// Get the name of the user
		/// </summary>
		/// <returns>Returns the user name</returns>
		public string GetUserName( Guid UserID, string BrabeRenConnection )
		{
			//If SQL Ip not specified, use the connection as is
			string conn;
			// The connection for this lookup is built locally and is never stored in
			// m_sConnectionString. Calling GetUserName therefore does not change the target of any
			// other method.
			if(m_sSqlServerBrabeRenIP.Trim().Length == 0)
			{
				// This uses the given BrabeRen connection as is, because no BrabeRen
				// override address is configured.
				conn = BrabeRenConnection;
			}
			else
			{
				//Find index of = character and then of ;
				int startIndex = BrabeRenConnection.IndexOf("=") + 1;
				// This is the same server-name extraction as the setters: the text between the
				// first '=' and the first ';'. For example, "Server=A;..." yields "A".
				int endIndex = BrabeRenConnection.IndexOf(";");
				string oldServerName = BrabeRenConnection.Substring(startIndex, endIndex - startIndex );
				
				//Repplace old server name with the IP address
				conn = BrabeRenConnection.Replace(oldServerName, m_sSqlServerBrabeRenIP );
			}
			// The connection string is encrypted before it is sent through the remoting proxy.
			// This call encrypts the locally built BrabeRen string, not the shared field.
			return m_pDbConnect.GetUserName(EnCryptConnectionString(conn), m_sUserName, UserID );
		}

		/// <summary>
		/// Encrypt the connection string
		/// </summary>
		/// <returns>Returns encrypted connection string</returns>
		private string EnCryptConnectionString()
		{
			// This encrypts whatever m_sConnectionString holds at the moment of the call. One of
			// the SetConnectionString* methods must therefore have run first; until then the field
			// is null.
			return DataProtection.Encrypt(m_sConnectionString); 
		}

		/// <summary>
		/// Encrypt the connection string
		/// </summary>
		/// <returns>Returns encrypted connection string</returns>
		private string EnCryptConnectionString( string input )
		{
			// This overload encrypts a connection string given by the caller, independent of the
			// stored one.
			return DataProtection.Encrypt(input); 
		}
		#region Common Project

		/// <summary>
		/// get common project lock id
		/// </summary>
		/// <returns>returns put down time</returns>
		public CommonObj GetCommonLock()
		{
			// Every remote call below passes the encrypted connection string together with the
			// user name. The target database is therefore the one chosen by the most recent
			// SetConnectionString* call.
			return m_pDbConnect.GetCommonLock(EnCryptConnectionString(), m_sUserName);
		}


		/// <summary>
		/// get common project 
		/// </summary>
		/// <returns>returns string project</returns>
		public string GetCommonProjectZip()
		{
			string sProject = "";
			int len = 0;
			// The remote side returns the compressed bytes, and through the ref parameter it also
			// returns a length. That length is handed straight to DecompressString along with the
			// bytes.
			byte[] zip = m_pDbConnect.GetCommonProjectZip(EnCryptConnectionString(), m_sUserName, ref len);
			// The text is only rebuilt once both the bytes and the length from the same remote
			// call are available.
			sProject = m_pZipManager.DecompressString(zip, len);
			return sProject;
		}

		/// <summary>
		/// get common script
		/// </summary>
		/// <returns>returns string script</returns>
		public string GetCommonScriptZip()
		{
			string sScript = "";
			int len = 0;
			byte[] zip = m_pDbConnect.GetCommonScriptZip(EnCryptConnectionString(), m_sUserName, ref len);
			sScript = m_pZipManager.DecompressString(zip, len);
			return sScript;
		}

		/// <summary>
		/// Get lead time for the grille
		/// </summary>
		/// <returns>Returns an int with the lead time</returns>
		public int GetCommonLeadTime()
		{
			return m_pDbConnect.GetCommonLeadTime(EnCryptConnectionString(), m_sUserName);
		}

		/// <summary>
		/// Get moniker
		/// </summary>
		/// <returns>Returns a string with the moniker</returns>
		public string GetCommonMoniker()
		{
			return m_pDbConnect.GetCommonMoniker(EnCryptConnectionString(), m_sUserName);
		}

		/// <summary>
		/// Get script length
		/// </summary>
		/// <returns>Returns an int with the script length</returns>
		public int GetCommonScriptLen()
		{
			return m_pDbConnect.GetCommonScriptLen(EnCryptConnectionString(), m_sUserName);
		}
		/// <summary>
		/// Update the lead time
		/// </summary>
		/// <param name="nLeadTime">int to set the lead time to</param>
		/// <returns>Returns an int of the number of record affected</returns>
		public int UpdateLeadTime(int nLeadTime)
		{
			return m_pDbConnect.UpdateLeadTime(EnCryptConnectionString(), m_sUserName, nLeadTime);
		}
		/// <summary>
		/// Update the project's lock id
		/// </summary>
		/// <param name="lockId">guid to set the lock id to</param>
		/// <returns>Returns an int with the number of records affected</returns>
		public int UpdateCommonLock(Guid lockId, DateTime lockDate)
		{
			return m_pDbConnect.UpdateCommonLock(EnCryptConnectionString(), m_sUserName, lockId, lockDate);
		}

		/// <summary>
		/// update the common project
		/// </summary>
		/// <param name="sProject">string to set the project to</param>
		/// <returns>Returns an int with the number of records affected</returns>
		public int UpdateCommonProjectZip( string sProject)
		{
			int len = 0;
			// CompressString reports a length through len. That length travels with the bytes so
			// the reading side can pass it back to DecompressString.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			// The compressed bytes and their reported length are sent together. The stored record
			// is read back by GetCommonProjectZip.
			return m_pDbConnect.UpdateCommonProjectZip(EnCryptConnectionString(), m_sUserName, zip, len);
		}

		/// <summary>
		/// update the common script
		/// </summary>
		/// <param name="sScript">string to set the script to</param>
		/// <returns>returns an int with the number of records affected</returns>
		/// 
		public int UpdateCommonScriptZip( string sScript)
		{
			int len = 0;
			// The script goes through the same compress-then-send pattern as the project. The
			// bytes and the length must stay paired.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateCommonScriptZip(EnCryptConnectionString(), m_sUserName, zip, len);
		}


		#endregion Common Project

		#region Library Project 

		/// <summary>
		/// Get the desired project
		/// </summary>
		/// <returns>Returns a string with the project</returns>
		public string GetLibraryProjectZip()
		{
			string sProject = "";
			int len = 0;
			// The library project is read back with the length that was stored by
			// UpdateLibraryProjectZip.
			byte[] zip = m_pDbConnect.GetLibraryProjectZip(EnCryptConnectionString(), m_sUserName, ref len);
			sProject = m_pZipManager.DecompressString(zip, len);
			return sProject;
		}
		/// <summary>
		/// Get the desired script
		/// </summary>
		/// <returns>Returns a string with the script</returns>
		public string GetLibraryScriptZip()
		{
			string sScript = "";
			int len = 0;
			// The library script is read back with the length that was stored by
			// UpdateLibraryScriptZip.
			byte[] zip = m_pDbConnect.GetLibraryScriptZip(EnCryptConnectionString(), m_sUserName, ref len);
			sScript = m_pZipManager.DecompressString(zip, len);
			return sScript;
		}
		/// <summary>
		/// Get the desired moniker
		/// </summary>
		/// <returns>Returns a string with the moniker</returns>
		public string GetLibraryMoniker()
		{
			return m_pDbConnect.GetLibraryMoniker(EnCryptConnectionString(), m_sUserName);
		}
		/// <summary>
		/// Get the length of the script
		/// </summary>
		/// <returns>Returns an int with the length</returns>
		public int GetLibraryScriptLen()
		{
			return m_pDbConnect.GetLibraryScriptLen(EnCryptConnectionString(), m_sUserName);
		}
		/// <summary>
		/// Check to see if library exists in the databases
		/// </summary>
		/// <returns>Returns true if it does exists</returns>
		public bool IsLibraryExists()
		{
			return m_pDbConnect.IsLibraryExists(EnCryptConnectionString(), m_sUserName);
		}
		/// <summary>
		/// Create a new library
		/// </summary>
		/// <returns></returns>
		public int CreateNewLibrary(string sMoniker)
		{
			return m_pDbConnect.CreateNewLibrary(EnCryptConnectionString(), m_sUserName, sMoniker);
		}
		/// <summary>
		/// update the library script
		/// </summary>
		/// <param name="sScript">string to set the script to</param>
		/// <returns>returns an int with the number of records affected</returns>
		/// 
		public int UpdateLibraryScriptZip( string sScript)
		{
			int len = 0;
			// The script is compressed and sent together with its length.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateLibraryScriptZip(EnCryptConnectionString(), m_sUserName, zip, len);
		}
		/// <summary>
		/// update the Library project
		/// </summary>
		/// <param name="sProject">string to set the project to</param>
		/// <returns>Returns an int with the number of records affected</returns>
		public int UpdateLibraryProjectZip( string sProject)
		{
			int len = 0;
			// The project is compressed and sent together with its length.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdateLibraryProjectZip(EnCryptConnectionString(), m_sUserName, zip, len);
		}

		/// <summary>
		/// Sql object corresponding to a library project
		/// </summary>
		/// <param name="sProject"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdatePKLibraryProjectZip( string sProject, string sMoniker)
		{
			int len = 0;
			// The project is compressed here. The moniker is passed after the length, so the
			// parameter order here differs from the order in the matching Get method.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdatePKLibraryProjectZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}

		/// <summary>
		/// Sql object corresponding to a library script
		/// </summary>
		/// <param name="sScript"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdatePKLibraryScriptZip(string sScript, string sMoniker)
		{
			int len = 0;
			// The script is compressed here. The moniker is passed after the length.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdatePKLibraryScriptZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}

		/// <summary>
		/// Overloaded method to return a libary married to a grille app
		/// </summary>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public string GetPKLibraryProjectZip(string sMoniker)
		{
			int len = 0;
			// In the Get direction the moniker comes before the ref length, the reverse of the
			// Update call order.
			byte[] zip = m_pDbConnect.GetPKLibraryProjectZip(EnCryptConnectionString(), m_sUserName, sMoniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}

		/// <summary>
		/// Get the desired library script for a grille app
		/// </summary>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public string GetPKLibraryScriptZip(string sMoniker)
		{
			int len = 0;
			// In the Get direction the moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetPKLibraryScriptZip(EnCryptConnectionString(), m_sUserName, sMoniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Check to see if a library for a particular grille application already exists
		/// </summary>
		/// <returns></returns>
		public bool CheckDuplicatePKLibraryName(string Name, int ID)
		{
			//Return whether the macror been renamed already exists
			return m_pDbConnect.IsDuplicatePKLibraryName(EnCryptConnectionString(), m_sUserName, Name, ID);
		}

		/// <summary>
		/// Get the Zip'ed library list
		/// </summary>
		/// <returns>Returns a dataset with library list</returns>
		public DataSet GetPKLibraryListZip()
		{
			// Lists arrive as a DataSetObj and are expanded into a DataSet on the client by
			// ZipManager.
			DataSetObj o = m_pDbConnect.GetPKLibraryListZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}

		/// <summary>
		/// Add pk library
		/// </summary>
		/// <param name="Name"></param>
		/// <returns></returns>
		public int AddPKLibrary(string Name)
		{
			return m_pDbConnect.AddPKLibrary(EnCryptConnectionString(), m_sUserName, Name);
		}
		/// <summary>
		/// Update pk library
		/// </summary>
		/// <param name="ID"></param>
		/// <param name="Name"></param>
		/// <returns></returns>
		public int UpdatePKLibrary(int ID, string Name)
		{
			return m_pDbConnect.UpdatePKLibrary(EnCryptConnectionString(), m_sUserName, ID, Name);
		}
		/// <summary>
		/// Delete a pk library
		/// </summary>
		/// <param name="ID"></param>
		/// <returns></returns>
		public int DeletePKLibrary(int ID)
		{
			return m_pDbConnect.DeletePKLibrary(EnCryptConnectionString(), m_sUserName, ID);
		}
		/// <summary>
		/// Unlock a pk library
		/// </summary>
		/// <param name="ID"></param>
		/// <returns></returns>
		public int UnlockPKLibrary(int ID)
		{
			return m_pDbConnect.UnlockPKLibrary(EnCryptConnectionString(), m_sUserName, ID);
		}
		/// <summary>
		/// Lock a pk library
		/// </summary>
		/// <param name="ID"></param>
		/// <param name="LockID"></param>
		/// <returns></returns>
		public int LockPKLibrary(int ID, Guid LockID)
		{
			return m_pDbConnect.LockPKLibrary(EnCryptConnectionString(), m_sUserName, ID, LockID);
		}
		/// <summary>
		/// See if pk is locked
		/// </summary>
		/// <param name="ID"></param>
		/// <returns></returns>
		public bool IsPKLibraryLocked(int ID)
		{
			return m_pDbConnect.IsPKLibraryLocked(EnCryptConnectionString(), m_sUserName, ID);
		}
		/// <summary>
		/// Returns lockID to see if it matches the requested host
		/// </summary>
		/// <param name="ID"></param>
		/// <returns></returns>
		public Guid GetPKLibraryLockID(int ID)
		{
			return m_pDbConnect.GetPKLibraryLockID(EnCryptConnectionString(), m_sUserName, ID);
		}
		#endregion library project

		#region Client ZIP

		/// <summary>
		/// Get the client zip dataset
		/// </summary>
		/// <returns>Returns an uncompresed dataset</returns>
		public DataSet GetClientZip()
		{
			// The client list arrives compressed and is expanded locally.
			DataSetObj dso = m_pDbConnect.GetClientZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(dso);
		}

		/// <summary>
		/// Add the discounts to clients
		/// </summary>
		/// <param name="obj">Discounts2ClientObj</param>
		/// <returns>Returns the number of records affected</returns>
		public int AddDiscounts2Clients(Discounts2ClientsObj obj)
		{
			return m_pDbConnect.AddDiscounts2Clients(EnCryptConnectionString(), m_sUserName, obj);
		}
		/// <summary>
		/// Update the discounts to clients
		/// </summary>
		/// <param name="obj">Discounts2ClientObj</param>
		/// <returns>Returns the number of records affected</returns>
		public int UpdateDiscounts2Clients(Discounts2ClientsObj obj)
		{
			return m_pDbConnect.UpdateDiscounts2Clients(EnCryptConnectionString(), m_sUserName, obj);
		}
		/// <summary>
		/// Delete the discounts to clients
		/// </summary>
		/// <param name="clientID">Guid to set the id to</param>
		/// <param name="discountID">Guid to set the discount id to</param>
		/// <returns></returns>
		public int DeleteDiscounts2Clients(Guid clientID, Guid discountID)
		{
			return m_pDbConnect.DeleteDiscounts2Clients(EnCryptConnectionString(), m_sUserName, clientID, discountID);
		}

		#endregion Client ZIP

		#region ParadimgEDI
		/// <summary>
		/// Get the zip'd version of the list.xml 
		/// </summary>
		/// <returns></returns>
		public DataSet GetParadigmEDIZip()
		{
			// The EDI list arrives compressed and is expanded locally.
			DataSetObj dsObj = m_pDbConnect.GetParadigmEDIZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(dsObj);
		}


		/// <summary>
		/// Get the desired MasterParts xml file
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public string GetParadigmEDIXMLZip(string id)
		{
			int len = 0;
			// The id selects which XML is fetched. The ref len pairs with the returned bytes for
			// decompression.
			byte[] zip = m_pDbConnect.GetParadigmEDIXMLZip(EnCryptConnectionString(), m_sUserName, id, ref len);
			string sMasterParts = m_pZipManager.DecompressString(zip, len);
			return sMasterParts;
		}
		#endregion ParadimgEDI

		#region GrilleApp
		/// <summary>
		/// Add the grille app
		/// </summary>
		/// <param name="obj">grille app object</param>
		/// <returns>Returns an int with the number of records affected</returns>
		public int AddGrilleApp(GrilleAppObj obj)
		{
			return m_pDbConnect.AddGrilleApp(EnCryptConnectionString(), m_sUserName, obj);
		}
		/// <summary>
		/// Get the grille app for a specified grille app id
		/// </summary>
		/// <param name="nGAI">Grille app id</param>
		/// <returns>Returns a dataset of grille apps</returns>
		public DataSet GetGrilleAppByGAI(int nGAI)
		{
			// Only this Get call uses the Zip remote method; the result is decompressed before it
			// is returned.
			DataSetObj o = m_pDbConnect.GetGrilleAppByGAIZip(EnCryptConnectionString(), m_sUserName, nGAI);
			return m_pZipManager.DecompressDataSet(o);
		}
		/// <summary>
		/// Update the grille app
		/// </summary>
		/// <param name="obj">grille app object containing the information</param>
		/// <returns></returns>
		public int UpdateGrilleApp(GrilleAppObj obj)
		{
			return m_pDbConnect.UpdateGrilleApp(EnCryptConnectionString(), m_sUserName, obj);
		}
		/// <summary>
		/// Get all grille apps
		/// </summary>
		/// <returns>returns a dataset of grille apps</returns>
		public DataSet GetGrilleAppZip()
		{
			DataSetObj o = m_pDbConnect.GetGrilleAppZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}
		/// <summary>
		/// get the grille app script
		/// </summary>
		/// <param name="sMoniker">grille app moniker</param>
		/// <returns>string with script</returns>
		/// 
		public string GetGrilleAppScriptZip(string sMoniker)
		{
			int len = 0;
			// The moniker selects the grille app. The length comes back through ref.
			byte[] zip = m_pDbConnect.GetGrilleAppScriptZip(EnCryptConnectionString(), m_sUserName, sMoniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// get the grille app project
		/// </summary>
		/// <param name="sMoniker">grille app moniker</param>
		/// <returns>string with project</returns>
		public string GetGrilleAppProjectZip(string sMoniker)
		{
			int len = 0;
			// The moniker selects the grille app. The length comes back through ref.
			byte[] zip = m_pDbConnect.GetGrilleAppProjectZip(EnCryptConnectionString(), m_sUserName, sMoniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Update the grille app script
		/// </summary>
		/// <param name="sScript">string script</param>
		/// <param name="sMoniker">grille app moniker</param>
		/// <returns>returns an int for the number of records affected</returns>
		/// 
		public int UpdateGrilleAppScriptZip( string sScript, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length in Update calls.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateGrilleAppScriptZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}

		/// <summary>
		/// Update the grille app project
		/// </summary>
		/// <param name="sProject">string project</param>
		/// <param name="sMoniker">grille app moniker</param>
		/// <returns>Returns an int with the number of records affected</returns>
		/// 
		public int UpdateGrilleAppProjectZip(string sProject, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length in Update calls.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdateGrilleAppProjectZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		/// <summary>
		/// Delete the grille application
		/// </summary>
		/// <param name="nGAI">grille app id</param>
		/// <returns>return number of records affected</returns>
		public int DeleteGrilleApp(int nGAI)
		{
			return m_pDbConnect.DeleteGrilleApp(EnCryptConnectionString(), m_sUserName, nGAI);
		}
		/// <summary>
		/// Delete a grille app question
		/// </summary>
		/// <param name="questionId">question id</param>
		/// <returns>return number of records affected</returns>
		public int DeleteGrilleAppQuestion(Guid questionId)
		{
			return m_pDbConnect.DeleteGrilleAppQuestion(EnCryptConnectionString(), m_sUserName, questionId);
		}
		#endregion GrilleApp

		#region Configurators

		/// <summary>
		/// Get the configurator's global changes
		/// </summary>
		/// <param name="configuratorID">configurator Id</param>
		/// <returns>Returns a string of the configurator's global changes</returns>
		/// 
		public string GetConfiguratorsGlobalChangesZip( Guid configuratorID)
		{
			int len = 0;
			// The configurator id comes before the ref length.
			byte[] zip = m_pDbConnect.GetConfiguratorsGlobalChangesZip(EnCryptConnectionString(), m_sUserName, configuratorID, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}

		/// <summary>
		/// get the configurator's preferences 
		/// </summary>
		/// <param name="configuratorID">configurator id</param>
		/// <returns>returns a string containing the preferences</returns>
		/// 
		public string GetConfiguratorsPreferencesZip(Guid configuratorID)
		{
			int len = 0;
			// The configurator id comes before the ref length.
			byte[] zip = m_pDbConnect.GetConfiguratorsPreferencesZip(EnCryptConnectionString(), m_sUserName, configuratorID, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}


		/// <summary>
		/// get all the questions
		/// </summary>
		/// <returns>Returns a dataset of all questions</returns>
		public DataSet GetAllQuestionsZip()
		{
			DataSetObj o = m_pDbConnect.GetAllQuestionsZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}
		/// <summary>
		/// Get all answers
		/// </summary>
		/// <returns>Returns a dataset of all answers</returns>
		public DataSet GetAllAnswersZip()
		{
			DataSetObj o = m_pDbConnect.GetAllAnswersZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}

		/// <summary>
		/// update the configurators' preferences
		/// </summary>
		/// <param name="input">input string preferencesXML to set to</param>
		/// <param name="configuratorID">configurator Id</param>
		/// <returns>Returns an int with the number of records affected</returns>
		public int UpdateConfiguratorsPreferencesZip(string input, System.Guid configuratorID)
		{
			int len = 0;
			// For configurator updates, the length is the last argument, after configuratorID.
			// Other Update*Zip calls put the length right after the bytes.
			byte[] zip = m_pZipManager.CompressString(input, ref len);
			return m_pDbConnect.UpdateConfiguratorsPreferencesZip(EnCryptConnectionString(), m_sUserName, zip, configuratorID, len);
		}
		/// <summary>
		/// update the configurators' global changes
		/// </summary>
		/// <param name="input">input string globalChangesXML to set to</param>
		/// <param name="configuratorID">configurator Id</param>
		/// <returns>Returns an int with the number of records affected</returns>
		/// 
		public int UpdateConfiguratorsGlobalChangesZip(string input, System.Guid configuratorID)
		{
			int len = 0;
			// As with preferences, the length is passed last, after configuratorID.
			byte[] zip = m_pZipManager.CompressString(input, ref len);
			return m_pDbConnect.UpdateConfiguratorsGlobalChangesZip(EnCryptConnectionString(), m_sUserName, zip, configuratorID, len);
		}


		#endregion Configurators

		#region GrillePattern Project
		/// <summary>
		/// Get the grille pattern table
		/// </summary>
		/// <returns>Returns a dataset of grille patterns</returns>
		public DataSet GetGrillePattern()
		{
			// This DataSet is returned straight from the remote call, with no decompression step.
			return m_pDbConnect.GetGrillePattern(EnCryptConnectionString(), m_sUserName);
		}
		/// <summary>
		/// Add a grille pattern
		/// </summary>
		/// <param name="obj">grille pattern object</param>
		/// <returns>Returns an in with the number of records affected</returns>
		public int AddGrillePattern(GrillePatternObj obj)
		{
			return m_pDbConnect.AddGrillePattern(EnCryptConnectionString(), m_sUserName, obj);
		}
		/// <summary>
		/// Update the grille pattern
		/// </summary>
		/// <param name="obj">grille pattern object</param>
		/// <returns>Returns an int with the number of records affected</returns>
		public int UpdateGrillePattern(GrillePatternObj obj)
		{
			return m_pDbConnect.UpdateGrillePattern(EnCryptConnectionString(), m_sUserName, obj);
		}


		/// <summary>
		/// Get the grille pattern project
		/// </summary>
		/// <param name="sMoniker">grille pattern moniker</param>
		/// <returns>Returns an string with the project</returns>
		public string GetGrillePatternProjectZip(string sMoniker)
		{
			int len = 0;
			// The moniker selects the pattern. The length comes back through ref.
			byte[] zip = m_pDbConnect.GetGrillePatternProjectZip(EnCryptConnectionString(), m_sUserName, sMoniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the grille pattern script
		/// </summary>
		/// <param name="sMoniker">grille pattern script</param>
		/// <returns>Returns an string with the script</returns>
		public string GetGrillePatternScriptZip(string sMoniker)
		{
			int len = 0;
			// The moniker selects the pattern. The length comes back through ref.
			byte[] zip = m_pDbConnect.GetGrillePatternScriptZip(EnCryptConnectionString(), m_sUserName, sMoniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the length of the grille pattern script
		/// </summary>
		/// <param name="nGPI">grille pattern id</param>
		/// <returns>Returns an int with the length</returns>
		public int GetGrillePatternScriptLen(int nGPI)
		{
			// Length lookups take a numeric id, while script and project fetches take a moniker.
			return m_pDbConnect.GetGrillePatternScriptLen(EnCryptConnectionString(), m_sUserName, nGPI);
		}
		/// <summary>
		/// Get the length of the grille pattern project
		/// </summary>
		/// <param name="nGPI">grille pattern id</param>
		/// <returns>Returns an int with the length</returns>
		public int GetGrillePatternProjectLen(int nGPI)
		{
			return m_pDbConnect.GetGrillePatternProjectLen(EnCryptConnectionString(), m_sUserName, nGPI);
		}
		/// <summary>
		/// Update the grille pattern script
		/// </summary>
		/// <param name="sScript">string with the updated script</param>
		/// <param name="sMoniker">grille pattern moniker</param>
		/// <returns>returns an int with the number of records affected</returns>
		/// 
		public int UpdateGrillePatternScriptZip( string sScript, string sMoniker)
		{
			int len = 0;
			// The script is compressed and sent together with its length and moniker.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateGrillePatternScriptZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		/// <summary>
		/// Update the grille pattern project
		/// </summary>
		/// <param name="sProject">string with the updated project</param>
		/// <param name="sMoniker">grille pattern moniker</param>
		/// <returns>returns an int with the number of records affected</returns>
		public int UpdateGrillePatternProjectZip( string sProject, string sMoniker)
		{
			int len = 0;
			// The project is compressed and sent together with its length and moniker.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdateGrillePatternProjectZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}

		#endregion GrillePattern Project

		#region Projects for Grille Engine
		/// <summary>
		/// Create a grille engine
		/// </summary>
		/// <param name="sMoniker">moniker of grille engine</param>
		/// <returns>number of records affected</returns>
		public int CreateGrilleEngine(string sMoniker)
		{
			return m_pDbConnect.CreateGrilleEngine(EnCryptConnectionString(), m_sUserName, sMoniker);
		}
		/// <summary>
		/// Get the grille engine moniker
		/// </summary>
		/// <returns>Returns a string with grille engine moniker</returns>
		public string GetGrilleEngineMoniker()
		{
			return m_pDbConnect.GetGrilleEngineMoniker(EnCryptConnectionString(), m_sUserName);
		}
		/// <summary>
		/// Get the grille engine project
		/// </summary>
		/// <param name="sMoniker">grille engine moniker</param>
		/// <returns>Returns a string with the grille engine projec</returns>
		public string GetGrilleEngineProjectZip(string sMoniker)
		{
			int len = 0;
			// The moniker selects the engine. The length comes back through ref.
			byte[] zip = m_pDbConnect.GetGrilleEngineProjectZip(EnCryptConnectionString(), m_sUserName, sMoniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the grille engine script
		/// </summary>
		/// <param name="sMoniker">grille engine moniker</param>
		/// <returns>Returns a string with the grille engine script</returns>
		public string GetGrilleEngineScriptZip(string sMoniker)
		{
			int len = 0;
			// The moniker selects the engine. The length comes back through ref.
			byte[] zip = m_pDbConnect.GetGrilleEngineScriptZip(EnCryptConnectionString(), m_sUserName, sMoniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the length of the grille engine script
		/// </summary>
		/// <param name="sMoniker">the moniker of the grille engine script</param>
		/// <returns>Returns the int length of the grille engine script</returns>
		public int GetGrilleEngineScriptLen(string sMoniker)
		{
			// For the grille engine, length lookups take the moniker rather than an id.
			return m_pDbConnect.GetGrilleEngineScriptLen(EnCryptConnectionString(), m_sUserName, sMoniker);
		}
		/// <summary>
		/// Get the length of the grille engine project
		/// </summary>
		/// <param name="sMoniker">the moniker of the grille engine project</param>
		/// <returns>Returns the int length of the grille engine project</returns>
		public int GetGrilleEngineProjectLen(string sMoniker)
		{
			return m_pDbConnect.GetGrilleEngineProjectLen(EnCryptConnectionString(), m_sUserName, sMoniker);
		}
		/// <summary>
		/// Update the grille engine script
		/// </summary>
		/// <param name="sScript">string of the grille engine script</param>
		/// <param name="sMoniker">moniker of the grille engine</param>
		/// <returns>int with the number of records affected</returns>
		public int UpdateGrilleEngineScriptZip( string sScript, string sMoniker)
		{
			int len = 0;
			// The script is compressed and sent together with its length and moniker.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateGrilleEngineScriptZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		/// <summary>
		/// Update the grille engine project
		/// </summary>
		/// <param name="sProject">string of the grille engine project</param>
		/// <param name="sMoniker">moniker of the grille engine</param>
		/// <returns>int with the number of records affected</returns>
		/// 
		public int UpdateGrilleEngineProjectZip( string sProject, string sMoniker)
		{
			int len = 0;
			// The project is compressed and sent together with its length and moniker.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdateGrilleEngineProjectZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		#endregion

		#region Parmetrics

		/// <summary>
		/// Get the trees zip
		/// </summary>
		/// <returns>Returns the dataset decompressed</returns>
		public DataSet GetAllTreesZip()
		{
			// The trees list arrives compressed and is expanded locally.
			DataSetObj o = m_pDbConnect.GetAllTreesZip(EnCryptConnectionString(), m_sUserName);
			DataSet d = m_pZipManager.DecompressDataSet(o);
			return d;
		}
		/// <summary>
		/// Add a tree
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public int AddTree(TreeObj obj)
		{
			return m_pDbConnect.AddTree(EnCryptConnectionString(), m_sUserName, obj);
		}
		
		/// <summary>
		/// Get the parametrics zip
		/// </summary>
		/// <returns></returns>
		public DataSet GetParametricsZip()
		{
			DataSetObj o = m_pDbConnect.GetParametricsZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}
		/// <summary>
		/// add the parametric
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public int AddParametrics(ParametricsObj obj)
		{
			return m_pDbConnect.AddParametrics(EnCryptConnectionString(), m_sUserName, obj);
		}
		/// <summary>
		/// update the parameterics
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public int UpdateParametrics(ParametricsObj obj)
		{
			return m_pDbConnect.UpdateParametrics(EnCryptConnectionString(), m_sUserName, obj);
		}
		/// <summary>
		/// Get the parametrics moniker
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public string GetParametricsMoniker(int id)
		{
			return m_pDbConnect.GetParametricsMoniker(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Get the parametrics script
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetParametricsScriptZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetParametricsScriptZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the parametrics project
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetParametricsProjectZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetParametricsProjectZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the script length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetParametricsScriptLen(int id)
		{
			return m_pDbConnect.GetParametricsScriptLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Get the project length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetParametricsProjectLen(int id)
		{
			return m_pDbConnect.GetParametricsProjectLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Update the script
		/// </summary>
		/// <param name="sScript"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateParametricsScriptZip(string sScript, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateParametricsScriptZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		/// <summary>
		/// update the project
		/// </summary>
		/// <param name="sProject"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateParametricsProjectZip(string sProject, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdateParametricsProjectZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		#endregion Parametrics

		#region Wrapping

		/// <summary>
		/// Get the wrapping moniker
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public string GetWrappingMoniker(int id)
		{
			return m_pDbConnect.GetWrappingMoniker(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Get the Wrapping script
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetWrappingScriptZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetWrappingScriptZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the Wrapping project
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetWrappingProjectZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetWrappingProjectZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the script length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetWrappingScriptLen(int id)
		{
			return m_pDbConnect.GetWrappingScriptLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Get the project length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetWrappingProjectLen(int id)
		{
			return m_pDbConnect.GetWrappingProjectLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Update the script
		/// </summary>
		/// <param name="sScript"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateWrappingScriptZip(string sScript, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateWrappingScriptZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		/// <summary>
		/// update the project
		/// </summary>
		/// <param name="sProject"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateWrappingProjectZip(string sProject, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdateWrappingProjectZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		#endregion Parametrics

		#region Email Queue

		/// <summary>
		/// get the email queue
		/// </summary>
		/// <returns></returns>
		public DataSet GetEmailQueueZip()
		{
			// The queue arrives compressed and is expanded locally.
			DataSetObj o = m_pDbConnect.GetEmailQueueZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}
		#endregion Email Queue

		#region NonConfigured

        /// <summary>
        /// Get the zip'ed non configured parts
        /// </summary>
		public DataSet GetNonConfiguredPartsZip( string sNonConfiguredDatabase, string sBraberenDatabase )
		{
            // Both database names are passed through unchanged. The connection used is still the
            // shared one set last, which need not be the NonConfigured one.
            DataSetObj o = m_pDbConnect.GetNonConfiguredPartsZip(EnCryptConnectionString(), m_sUserName, sNonConfiguredDatabase, sBraberenDatabase);
            		
            DataSet ds = m_pZipManager.DecompressDataSet(o);
            return ds;
		}
		#endregion Non Configured

		#region WindowSets

		/// <summary>
		/// window sets
		/// </summary>
		/// <returns></returns>
		public DataSet GetWindowSetZip()
		{
			// Window sets arrive compressed and are expanded locally.
			DataSetObj o = m_pDbConnect.GetWindowSetZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}		

		/// <summary>
		/// Get the WindowSets script
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetWindowSetsScriptZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetWindowSetsScriptZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the WindowSets project
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetWindowSetsProjectZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetWindowSetsProjectZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the script length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetWindowSetsScriptLen(int id)
		{
			return m_pDbConnect.GetWindowSetsScriptLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Get the project length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetWindowSetsProjectLen(int id)
		{
			return m_pDbConnect.GetWindowSetsProjectLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Update the script
		/// </summary>
		/// <param name="sScript"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateWindowSetsScriptZip(string sScript, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateWindowSetsScriptZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		/// <summary>
		/// update the project
		/// </summary>
		/// <param name="sProject"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateWindowSetsProjectZip(string sProject, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdateWindowSetsProjectZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		/// <summary>
		/// Get the zip for the windows
		/// </summary>
		/// <returns></returns>
		public DataSet GetWindowsZip()
		{
			DataSetObj o = m_pDbConnect.GetWindowsZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}
		/// <summary>
		/// Get the windows for a window id
		/// </summary>
		/// <param name="windowId"></param>
		/// <returns></returns>
		public DataSet GetWindowsById(int windowId)
		{
			// The result is returned uncompressed, straight from the remote call.
			return m_pDbConnect.GetWindowsById(EnCryptConnectionString(), m_sUserName, windowId);
		}
		/// <summary>
		/// Get the Windows script
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetWindowsScriptZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetWindowsScriptZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the Windows project
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetWindowsProjectZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetWindowsProjectZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the script length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetWindowsScriptLen(int id)
		{
			return m_pDbConnect.GetWindowsScriptLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Get the project length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetWindowsProjectLen(int id)
		{
			return m_pDbConnect.GetWindowsProjectLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Update the script
		/// </summary>
		/// <param name="sScript"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateWindowsScriptZip(string sScript, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateWindowsScriptZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		/// <summary>
		/// update the project
		/// </summary>
		/// <param name="sProject"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateWindowsProjectZip(string sProject, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdateWindowsProjectZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		#endregion WindowSets

		#region Window Groups

		/// <summary>
		/// Get the tree zip
		/// </summary>
		/// <returns></returns>
		public DataSet GetTreeZip()
		{
			// The tree arrives compressed and is expanded locally.
			DataSetObj o = m_pDbConnect.GetTreeZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}
		/// <summary>
		/// Create the window group script
		/// </summary>
		/// <returns></returns>
		public int CreateWindowGroup()
		{
			return m_pDbConnect.CreateWindowGroup(EnCryptConnectionString(), m_sUserName);
		}
		/// <summary>
		/// Get the WindowGroup script
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetWindowGroupScriptZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetWindowGroupScriptZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the WindowGroup project
		/// </summary>
		/// <param name="moniker"></param>
		/// <returns></returns>
		public string GetWindowGroupProjectZip(string moniker)
		{
			int len = 0;
			// The moniker comes before the ref length.
			byte[] zip = m_pDbConnect.GetWindowGroupProjectZip(EnCryptConnectionString(), m_sUserName, moniker, ref len);
			return m_pZipManager.DecompressString(zip, len);
		}
		/// <summary>
		/// Get the script length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetWindowGroupScriptLen(int id)
		{
			return m_pDbConnect.GetWindowGroupScriptLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Get the project length
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public int GetWindowGroupProjectLen(int id)
		{
			return m_pDbConnect.GetWindowGroupProjectLen(EnCryptConnectionString(), m_sUserName, id);
		}
		/// <summary>
		/// Update the script
		/// </summary>
		/// <param name="sScript"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateWindowGroupScriptZip(string sScript, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sScript, ref len);
			return m_pDbConnect.UpdateWindowGroupScriptZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		/// <summary>
		/// update the project
		/// </summary>
		/// <param name="sProject"></param>
		/// <param name="sMoniker"></param>
		/// <returns></returns>
		public int UpdateWindowGroupProjectZip(string sProject, string sMoniker)
		{
			int len = 0;
			// The moniker comes after the length.
			byte[] zip = m_pZipManager.CompressString(sProject, ref len);
			return m_pDbConnect.UpdateWindowGroupProjectZip(EnCryptConnectionString(), m_sUserName, zip, len, sMoniker);
		}
		
		#endregion window groups

		#region Windows

		/// <summary>
		/// Get the zip'ed wsis to wids
		/// </summary>
		/// <returns></returns>
		public DataSet GetWSIDsToWIDsZip()
		{
			// The mapping arrives compressed and is expanded locally.
			DataSetObj o = m_pDbConnect.GetWSIDsToWIDsZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}


		#endregion Windows

		#region ProductGroup

		/// <summary>
		/// Get the zip'ed product groups
		/// </summary>
		/// <returns></returns>
		public DataSet GetProductGroupsZip()
		{
			DataSetObj o = m_pDbConnect.GetProductGroupsZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}

		/// <summary>
		/// Get the zip'ed clients for a product group
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public DataSet GetClientsForProductGroupZip(int id)
		{
			DataSetObj o = m_pDbConnect.GetClientsForProductGroupZip(EnCryptConnectionString(), m_sUserName, id);
			return m_pZipManager.DecompressDataSet(o);
		}

		#endregion

		#region AlternateDescriptions

		/// <summary>
		/// zip version
		/// </summary>
		/// <returns></returns>
		public DataSet GetAlternateDescriptionsZip()
		{
			// The descriptions arrive compressed and are expanded locally.
			DataSetObj o = m_pDbConnect.GetAlternateDescriptionsZip(EnCryptConnectionString(), m_sUserName);
			return m_pZipManager.DecompressDataSet(o);
		}

		#endregion AlternateDescriptions

	}

}
