/*
 * Implements IDataAccess with fixed results so a pattern can be loaded without a database. The
 * only input that changes results is the Attributes table, which LookupAttribute reads. Every
 * other member returns zero, false, empty, null, a new empty collection, or an input unchanged.
 * The sunburst tests fill keys such as "251|StandardSpokeAngles|3 Spokes|StaticDual" to supply
 * standard spoke angles.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using WeltaRia;

namespace WeltaRia.GrillePattern.CS.Tests
{
    /// <summary>A data access whose attribute lookups answer from a table the test fills; nothing else is read.</summary>
    internal class LookupDataAccess : WeltaRia.Data.IDataAccess
    {
        /// <summary>The attribute table: Group, Attr1, Attr2, Attr3 joined by "|", and the value.</summary>
        public Dictionary<string, string> Attributes = new Dictionary<string, string>();
        /// <summary>
        /// Plain auto-properties: they hold whatever the code under test sets and affect nothing
        /// else here.
        /// </summary>
        public bool DebugMode { get; set; }
        public bool CreatingPKCache { get; set; }
        /// <summary>
        /// Brand 0 and imperial units on both the backend and user side, so measurements need no
        /// conversion between the two.
        /// </summary>
        public int CurrentBrandID { get { return 0; } }
        public TormeVex.ManufacturerMeasurementTypes BackendMeasurementType { get { return TormeVex.ManufacturerMeasurementTypes.Imperial; } }
        public TormeVex.ManufacturerMeasurementTypes UserMeasurementType { get { return TormeVex.ManufacturerMeasurementTypes.Imperial; } }
        public string ConfiguratorImagesRelativePath { get; set; } = "";
        /// <summary>
        /// Each read builds a new empty Hashtable, so anything a caller adds to it is lost.
        /// </summary>
        public Hashtable ProductGroups { get { return new Hashtable(); } }
        public string ConnectionString { get { return ""; } }
        /// <summary>
        /// Returns an empty preference list whatever brands are asked for.
        /// </summary>
        public TormeVex.Preferences.clsPreferencesList GetPreferences(System.Collections.Generic.List<int> Brands) { return new TormeVex.Preferences.clsPreferencesList(); }
        /// <summary>
        /// Every object getter from here to GetTransformationMappings returns null, so code that
        /// needs one of these objects gets none.
        /// </summary>
        public object GetGrilleEngine() { return null; }
        public object GetGrilleAppClass(int GAI, string monikeranddll) { return null; }
        public object GetGrillePatternClass(int GPI, string monikeranddll) { return null; }
        public object GetMullWindowGroupClass(int WrapID) { return null; }
        public object GetMullWindowGroup(int WrapID, int WID, int WSID) { return null; }
        public object GetPKLibrary(int ID, string ClassName) { return null; }
        public CallWidthToCallHeightList GetWindowCallSizeAnswers(string ShortDescription) { return null; }
        public object GetParametric(string Class) { return null; }
        public object GetWindowSetVMulls(int WSID, int NumberWide, int NumberHigh) { return null; }
        public object GetCommonObject() { return null; }
        public System.Collections.ArrayList GetAllWindowsets() { return null; }
        public System.Collections.Generic.List<WeltaRia.Data.TransformationMapping> GetTransformationMappings(System.Collections.Generic.List<int> SourceWSIDs) { return null; }
        public string AppPath { get { return ""; } }
        public ArrayList GetStainedGlassList() { return new ArrayList(); }
        public int PKVersion { get { return 0; } }
        public string PKPath { get { return ""; } }
        public string ConfiguratorPath { get { return ""; } }
        /// <summary>
        /// Reports SQLite, though ConnectionString is empty and nothing here opens a connection.
        /// </summary>
        public WeltaRia.Data.SQLConnectionType DataAccessSQLConnectionType { get { return WeltaRia.Data.SQLConnectionType.SQLite; } }
        /// <summary>
        /// Pricing lookups always price at 0, whatever the code, group or price book.
        /// </summary>
        public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2) { return 0f; }
        public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook) { return 0f; }
        /// <summary>
        /// ReturnCode is never assigned, so the caller's value comes back unchanged; the same holds
        /// for the other dimension lookups.
        /// </summary>
        public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref WeltaRia.Data.PricingReturnCodes ReturnCode, int priceBook) { return 0f; }
        public string LookupDimAttrBestFit(string Code, string Group, float Width, float Height, ref WeltaRia.Data.PricingReturnCodes ReturnCode) { return ""; }
        public string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, WeltaRia.Data.PricingReturnCodes ReturnCode, WeltaRia.Data.RoundFirst roundFirst) { return ""; }
        public string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, WeltaRia.Data.PricingReturnCodes ReturnCode, WeltaRia.Data.RoundFirst roundFirst, bool IsMessageNeedToTranslate) { return ""; }
        /// <summary>
        /// Today's date, so the value changes when a run crosses midnight.
        /// </summary>
        public DateTime EffectiveOrCurrentDate { get { return DateTime.Today; } }
        /// <summary>
        /// Every product group applies and no client grouping matches, so filters on these settings
        /// pass everything and special-case nothing.
        /// </summary>
        public bool ProductGroupApplies(int productGroupID) { return true; }
        public bool IsClientInPKClientGrouping(int groupID) { return false; }
        public string LookupDimAttr(string Code, string Group, float Width, float Height, ref WeltaRia.Data.PricingReturnCodes ReturnCode) { return ""; }
        /// <summary>
        /// The key puts Group first, although it is the last parameter. For example, Group "251",
        /// Attr1 "StandardSpokeAngles", Attr2 "3 Spokes", Attr3 "StaticDual" reads
        /// "251|StandardSpokeAngles|3 Spokes|StaticDual". A missing key gives "".
        /// </summary>
        public string LookupAttribute(string Attr1, string Attr2, string Attr3, string Group)
        {
            string value;
            return Attributes.TryGetValue(Group + "|" + Attr1 + "|" + Attr2 + "|" + Attr3, out value) ? value : "";
        }
        public int GetLeadTimeCodeValue(string LeadTimeCode) { return 0; }
        public IDictionary<string, string> LookupAttributesByAttr1And2(string Attr1, string Attr2, int GroupID) { return new Dictionary<string, string>(); }
        /// <summary>
        /// Translations return their input: the key, or the default value in the longer overloads.
        /// </summary>
        public string TranslateMessage(string keyColumnValue, TranslationTables translationTable) { return keyColumnValue; }
        public string TranslateMessage(string defaultValue, string keyColumnValue, TranslationTables translationTable, string toTranslateColumnName) { return defaultValue; }
        public string GetStandardPKMessageTranslation(int messageId, string defaultValue) { return defaultValue; }
        public string WorkingPath { get { return ""; } }
        /// <summary>
        /// A new empty offset list, so drawings get no offsets for any series or shape.
        /// </summary>
        public DrawingOffsetList GetDrawingOffsets(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf) { return new DrawingOffsetList(); }
        public string ConfiguratorImagesPath { get { return ""; } }
        /// <summary>
        /// Null until a test sets it.
        /// </summary>
        public System.Globalization.CultureInfo ReportsCulture { get; set; }
        public object GetLibrary() { return null; }
        public int GetTokenNodeID(string tokenNodeName) { return 0; }
        public object GetWindowGroupStandardObject() { return null; }
        public object GetWindowSet(int WSID) { return null; }
        public object GetWindowSet(int WSID, bool checkProductFilters) { return null; }
        public object GetWindowSetHMull(int WSID) { return null; }
        public object GetWindowSetVMull(int WSID) { return null; }
        /// <summary>
        /// Holds nothing to release.
        /// </summary>
        public void Dispose() { }
        /// <summary>
        /// Returns 0.0 and leaves type unchanged.
        /// </summary>
        public double GetSGDimension(ref string type) { return 0.0; }
    }
}
