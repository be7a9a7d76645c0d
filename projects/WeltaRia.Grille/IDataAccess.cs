using System.Collections;

namespace WeltaRia.Data
{
    /// <summary>
    /// The PK database a model object or editor reads from; WeltaRia.Data's IAppDataAccess extends it
    /// and its LocalDataAccess and RemoteDataAccess implement it.
    /// </summary>
    public partial interface IDataAccess
    {
        bool DebugMode { get; set; }

        /// <summary>The stained-glass pieces (SGPiece), by GlassID.</summary>
        ArrayList GetStainedGlassList();

        /// <summary>The stored value of the dimension named by type; for "TotalThickness" its text is returned in type.</summary>
        double GetSGDimension(ref string type);

        object GetGrilleAppClass(int GAI, string monikeranddll);
        
        object GetGrillePatternClass(int GPI, string monikeranddll);
        
        int CurrentBrandID { get; }
        
        bool CreatingPKCache { get; set; }
        
        /// <summary>The brand's product groups, by key.</summary>
        System.Collections.Hashtable ProductGroups { get; }

        /// <summary>The connection string of the PK database, which the PK library's own queries open.</summary>
        string ConnectionString { get; }

        /// <summary>The wrapping class of the wrap ID, which a window group mulls with.</summary>
        object GetMullWindowGroupClass(int WrapID);

        /// <summary>A unit of the wrap ID, with the brand's common and wrapping classes.</summary>
        object GetMullWindowGroup(int WrapID, int WID, int WSID);

        /// <summary>The PK's version, and the folders of the PK and of the program.</summary>
        int PKVersion { get; }
        string PKPath { get; }
        string ConfiguratorPath { get; }
        SQLConnectionType DataAccessSQLConnectionType { get; }

        /// <summary>The value of a pricing attribute row (code, table, two keys), in a price book.</summary>
        float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2);
        float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook);

        /// <summary>The price of a pricing dimension table row for a width and height; ReturnCode tells how it matched.</summary>
        float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook);

        /// <summary>The attribute of a dimension table row for a width and height.</summary>
        string LookupDimAttr(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode);

        /// <summary>The generated PK scripts' lookups: a lookup or limitation table's attribute for a width and height, the quote's effective date, a product group's and a client grouping's test.</summary>
        string LookupDimAttrBestFit(string Code, string Group, float Width, float Height, ref PricingReturnCodes ReturnCode);
        string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, PricingReturnCodes ReturnCode, RoundFirst roundFirst);
        string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, PricingReturnCodes ReturnCode, RoundFirst roundFirst, bool IsMessageNeedToTranslate);
        System.DateTime EffectiveOrCurrentDate { get; }
        bool ProductGroupApplies(int productGroupID);
        bool IsClientInPKClientGrouping(int groupID);

        /// <summary>The value of an attribute row of a table.</summary>
        string LookupAttribute(string Attr1, string Attr2, string Attr3, string Group);

        /// <summary>The days of a lead time code.</summary>
        int GetLeadTimeCodeValue(string LeadTimeCode);

        /// <summary>The attribute rows of a group with those two keys, by their third key.</summary>
        System.Collections.Generic.IDictionary<string, string> LookupAttributesByAttr1And2(string Attr1, string Attr2, int GroupID);

        /// <summary>The translation of a row of a translated table; the key when it has none.</summary>
        string TranslateMessage(string keyColumnValue, TranslationTables translationTable);
        string TranslateMessage(string defaultValue, string keyColumnValue, TranslationTables translationTable, string toTranslateColumnName);

        /// <summary>The translation of a standard PK message; defaultValue when it has none.</summary>
        string GetStandardPKMessageTranslation(int messageId, string defaultValue);

        /// <summary>The folder the PK data is kept in.</summary>
        string WorkingPath { get; }

        /// <summary>The drawing offsets of a product combination, with the generic rows of series 0.</summary>
        DrawingOffsetList GetDrawingOffsets(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf);
    }
}
