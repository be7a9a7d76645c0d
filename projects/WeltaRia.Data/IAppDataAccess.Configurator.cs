/*
 * Declares the configurator's view of a brand's data access: read-only schema version, app config
 * and product groups, plus methods for EDI window sets, preferences, limitation values, quick
 * codes, and adding, editing and reading window and window-set standards. Because this partial
 * lists IDisposable and IWindowDataAccess as bases, every implementer must also supply their
 * members.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>
    /// What the configurator (WeltaRia.Client) calls on the brand's data access; LocalDataAccess and RemoteDataAccess hold them.
    /// </summary>
    public partial interface IAppDataAccess : IDisposable, IWindowDataAccess
    {
        DBSchemaVersions CurrentSchemaVersion { get; }
        /// <summary>ParadigmPlusAppConfig under the configurator's name for it.</summary>
        ParadigmPlusAppConfig SeldaVexAppConfig { get; }
        bool IsNomenclatureBrand { get; }
        IDictionary<string, clsProductGroup> ProductGroupsByName { get; }
        Hashtable ProductGroups { get; }
        /// <summary>
        /// LocalDataAccess throws NotImplementedException for this, so callers holding a local data
        /// access cannot use it.
        /// </summary>
        Guid AddEDIWindowset(Guid ID, string Desc, string Serialization, int WSID, string EDICode, string IntegrationDBConnectionString, string CustomerItemNumber, Guid ConfiguratorVersion);

        void ApplyPreferences(object windowOrWindowGroup, ref int WindowPrefsUsed);
        LimitationValueList GetLimitationValues(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf, bool InternalUser);
        /// <summary>
        /// LocalDataAccess returns null when no quick-code table matches or the match's window set
        /// is filtered out, so callers must check for null.
        /// </summary>
        QuickCode GetQuickCode(string QuickCode);

        Guid AddWindowStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WID, int WSID, Guid GroupID);
        Guid EditWindowStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WID, int WSID, Guid GroupID);
        Guid AddWindowSetStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WSID, int NumberWide);
        Guid EditWindowSetStandard(Guid StandardID, string Name, float Height, float Width, string Serialization, int HashValue, int WSID, int NumberWide);
        /// <summary>
        /// Unlike AddWindowSetStandard, the 2 variants take a GroupID and no Serialization string.
        /// </summary>
        Guid AddWindowSetStandard2(Guid StandardID, string Name, float Height, float Width, int HashValue, int WSID, int NumberWide, Guid GroupID);
        Guid EditWindowSetStandard2(Guid StandardID, string Name, float Height, float Width, int HashValue, int WSID, int NumberWide, Guid GroupID);
        string GetWindowSetStandard(Guid StandardID);
        /// <summary>
        /// Returns object, so callers must cast to the standard type they expect.
        /// </summary>
        object GetWindowSetStandardClass(Guid StandardID);
        object GetWindowSetStandard2Class(Guid StandardID);
        ArrayList GetWindowStandardGUIDS(int WID);
        Guid GetWindowStandardGroupID(Guid StandardID);
        object GetStandardGroup(Guid GroupID);
        int GetStandardWSID(Guid StandardID);
    }
}
