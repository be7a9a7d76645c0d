/*
 * Declares the data-access contract that DataProvider.GetInstance hands to callers, covering
 * connection setup, a common record, a library record, PK libraries and many catalog groups. Each
 * group pairs project and script getters with setters and length lookups, but the keys differ:
 * some groups take a string moniker, some an integer id, and some a Guid. For several groups, a
 * caller holding only an integer id must first fetch the moniker through a Get...Moniker method
 * before reading content. Write methods all return int, and getters return either a string or a
 * DataSet.
 */
using System;
using ZALDETIAShared;
using ZALDETIAShared.BLL;
using System.Data;

namespace DataManager.DataAccess
{
	/// <summary>
	/// Callers get an implementation from DataProvider.GetInstance, which already passes server
	/// addresses to the Remoting constructor.
	/// </summary>
	public interface IDataAccess
	{
		/// <summary>
		/// The four setters target separate databases: the main one, BrabeRen, integration and
		/// non-configured parts.
		/// </summary>
		void SetConnectionString(string connectionString);
		void SetConnectionStringBrabeRen(string connectionString);
		void SetConnectionStringIntegration(string connectionString);
		void SetConnectionStringNonConfigured(string connectionString);

		/// <summary>
		/// Unlike the groups below, the common members take no key, so every call addresses the
		/// same common data.
		/// </summary>
		CommonObj GetCommonLock();
		string GetCommonProjectZip();
		int GetCommonLeadTime();
		string GetCommonMoniker();
		int GetCommonScriptLen();
		string GetCommonScriptZip();

		/// <summary>
		/// The library group mirrors the common one, adding an existence check; CreateNewLibrary
		/// and UpdateLibraryProjectZip/ScriptZip further down write it.
		/// </summary>
		bool IsLibraryExists();
		string GetLibraryProjectZip();
		string GetLibraryMoniker();
		string GetLibraryScriptZip();
		int GetLibraryScriptLen();

		/// <summary>
		/// PK libraries are keyed two ways: project and script content by moniker, and list,
		/// rename, delete and lock operations by integer ID.
		/// </summary>
		int UpdatePKLibraryProjectZip(string Project, string soniker);
		int UpdatePKLibraryScriptZip(string Script, string Moniker);
		string GetPKLibraryProjectZip(string Moniker);
		string GetPKLibraryScriptZip(string Moniker);
		/// <summary>
		/// The ID is passed with the name, so the check can take the entry being edited into
		/// account.
		/// </summary>
		bool CheckDuplicatePKLibraryName(string Name, int ID);
		DataSet GetPKLibraryListZip();
		int AddPKLibrary(string Name);
		int UpdatePKLibrary(int ID, string Name);
		int DeletePKLibrary(int ID);
		int UnlockPKLibrary(int ID);
		/// <summary>
		/// Locking uses a caller-supplied Guid, which GetPKLibraryLockID can read back by the same
		/// ID.
		/// </summary>
		int LockPKLibrary(int ID, Guid LockID);
		bool IsPKLibraryLocked(int ID);
		Guid GetPKLibraryLockID(int ID);

		DataSet GetClientZip();
		DataSet GetParadigmEDIZip();
		string GetParadigmEDIXMLZip(string id);
		DataSet GetGrilleAppZip();
		/// <summary>
		/// Rows come by the integer GAI, but script and project content by moniker.
		/// </summary>
		DataSet GetGrilleAppByGAI(int nGAI);
		string GetGrilleAppScriptZip(string sMoniker);
		string GetGrilleAppProjectZip(string sMoniker);
		/// <summary>
		/// Configurator settings are keyed by a Guid rather than a moniker or integer.
		/// </summary>
		string GetConfiguratorsGlobalChangesZip(Guid configuratorID);
		string GetConfiguratorsPreferencesZip(Guid configuratorID);
		DataSet GetAllQuestionsZip();
		DataSet GetAllAnswersZip();
		DataSet GetGrillePattern();
		string GetGrillePatternProjectZip(string sMoniker);
		string GetGrillePatternScriptZip(string sMoniker);
		/// <summary>
		/// Content getters take a moniker but length lookups take the integer GPI, so a caller
		/// needs both keys for one pattern.
		/// </summary>
		int GetGrillePatternProjectLen(int nGPI);
		int GetGrillePatternScriptLen(int nGPI);
		string GetGrilleEngineMoniker();
		string GetGrilleEngineProjectZip(string sMoniker);
		string GetGrilleEngineScriptZip(string sMoniker);
		/// <summary>
		/// Grille engine lengths take the moniker, unlike the id-keyed lengths of other groups.
		/// </summary>
		int GetGrilleEngineProjectLen(string sMoniker);
		int GetGrilleEngineScriptLen(string sMoniker);
		DataSet GetAllTreesZip();
		DataSet GetParametricsZip();
		/// <summary>
		/// Maps an integer id to the moniker needed by the two parametrics content getters that
		/// follow.
		/// </summary>
		string GetParametricsMoniker(int id);
		string GetParametricsScriptZip(string moniker);
		string GetParametricsProjectZip(string moniker);
		int GetParametricsScriptLen(int id);
		int GetParametricsProjectLen(int id);
		/// <summary>
		/// Serves the same id-to-moniker role for the wrapping getters.
		/// </summary>
		string GetWrappingMoniker(int id);
		string GetWrappingScriptZip(string moniker);
		string GetWrappingProjectZip(string moniker);
		int GetWrappingScriptLen(int id);
		int GetWrappingProjectLen(int id);
		DataSet GetEmailQueueZip();
		/// <summary>
		/// Takes database names as arguments because the query spans the non-configured and
		/// BrabeRen databases.
		/// </summary>
		DataSet GetNonConfiguredPartsZip(string sNonConfiguredDatabase, string sBraberenDatabase);
		DataSet GetWindowSetZip();
		DataSet GetWindowsZip();
		string GetWindowSetsScriptZip(string moniker);
		string GetWindowSetsProjectZip(string moniker);
		int GetWindowSetsScriptLen(int id);
		int GetWindowSetsProjectLen(int id);
		/// <summary>
		/// Returns a DataSet for one window by id, while window content below is read by moniker.
		/// </summary>
		DataSet GetWindowsById(int windowId);
		string GetWindowsScriptZip(string moniker);
		string GetWindowsProjectZip(string moniker);
		int GetWindowsScriptLen(int id);
		int GetWindowsProjectLen(int id);
		string GetWindowGroupScriptZip(string moniker);
		string GetWindowGroupProjectZip(string moniker);
		int GetWindowGroupScriptLen(int id);
		int GetWindowGroupProjectLen(int id);
		DataSet GetTreeZip();
		DataSet GetWSIDsToWIDsZip();
		DataSet GetProductGroupsZip();
		DataSet GetClientsForProductGroupZip(int id);
		DataSet GetAlternateDescriptionsZip();
		/// <summary>
		/// Creation takes either a bare moniker or a business object from ZALDETIAShared.BLL,
		/// depending on the group.
		/// </summary>
		int CreateNewLibrary(string sMoniker);
		int AddDiscounts2Clients(Discounts2ClientsObj obj);
		int AddGrilleApp(GrilleAppObj obj);
		int AddGrillePattern(GrillePatternObj obj);
		int CreateGrilleEngine(string sMoniker);
		int AddTree(TreeObj obj);
		int AddParametrics(ParametricsObj obj);
		/// <summary>
		/// Takes no argument at all, unlike the other create methods.
		/// </summary>
		int CreateWindowGroup();
		int UpdateLeadTime(int nLeadTime);
		/// <summary>
		/// Writes the lock id and date as a pair; GetCommonLock returns them as a CommonObj.
		/// </summary>
		int UpdateCommonLock(Guid lockId, DateTime lockDate);
		int UpdateCommonProjectZip(string sProject);
		int UpdateCommonScriptZip(string sScript);
		int UpdateLibraryProjectZip(string sProject);
		int UpdateLibraryScriptZip(string sScript);
		int UpdateDiscounts2Clients(Discounts2ClientsObj obj);
		int UpdateGrilleApp(GrilleAppObj obj);
		int UpdateGrilleAppProjectZip(string sProject, string sMoniker);
		int UpdateGrilleAppScriptZip(string sProject, string sMoniker);
		int UpdateConfiguratorsGlobalChangesZip(string input, Guid configuratorID);
		int UpdateConfiguratorsPreferencesZip(string input, Guid configuratorID);
		int UpdateGrillePattern(GrillePatternObj obj);
		int UpdateGrillePatternProjectZip(string sProject, string sMoniker);
		int UpdateGrillePatternScriptZip(string sProject, string sMoniker);
		int UpdateGrilleEngineProjectZip(string sProject, string sMoniker);
		int UpdateGrilleEngineScriptZip(string sProject, string sMoniker);
		int UpdateParametrics(ParametricsObj obj);
		int UpdateParametricsProjectZip(string sProject, string sMoniker);
		int UpdateParametricsScriptZip(string sScript, string sMoniker);
		int UpdateWrappingProjectZip(string sProject, string sMoniker);
		int UpdateWrappingScriptZip(string sScript, string sMoniker);
		int UpdateWindowSetsProjectZip(string sProject, string sMoniker);
		int UpdateWindowSetsScriptZip(string sScript, string sMoniker);
		int UpdateWindowsProjectZip(string sProject, string sMoniker);
		int UpdateWindowsScriptZip(string sScript, string sMoniker);
		int UpdateWindowGroupProjectZip(string sProject, string sMoniker);
		int UpdateWindowGroupScriptZip(string sScript, string sMoniker);
		/// <summary>
		/// A discount link is identified by the client and discount Guid pair, not a single id.
		/// </summary>
		int DeleteDiscounts2Clients(Guid clientID, Guid discountID);
		int DeleteGrilleApp(int nGAI);
		/// <summary>
		/// Questions are removed by Guid, while whole grille apps are removed by integer GAI.
		/// </summary>
		int DeleteGrilleAppQuestion(Guid questionId);
		
		/// <summary>
		/// Takes its own BrabeRen connection string instead of the one set through
		/// SetConnectionStringBrabeRen.
		/// </summary>
		string GetUserName(Guid UserID, string BrabeRenConnection);
	}
}
