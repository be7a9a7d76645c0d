using System;
using System.Collections;
using System.Data;
using TormeVex;

namespace ZALDETIA.NonConfiguredParts
{
	/// <summary>
	/// Reads the catalogue of non-configured parts, from a local database file or from the server.
	/// </summary>
	public interface IDataAccess : IDisposable
	{
		bool DebugMode { get; set; }
		bool LeadTimeVisible { get; set; }
		void Initialize(string DataBaseLocation, ZALDETIAArrayList preferences, string UserObjectXML, DateTime EffectiveDate);
		void Initialize(string DataBaseLocation, ZALDETIAArrayList preferences, bool bdebugmode, string UserObjectXML, DateTime EffectiveDate);
		ArrayList GetAllClasses();
		DataSet GetAllNonConfiguredItems();
		NonConfigItem GetItem(string Code);
		float GetItemPrice(Guid ID);
		float GetItemPrice(string Code);
		int GetLeadTime(Guid ID);
		int GetLeadTime(string ItemNumber);
	}
}
