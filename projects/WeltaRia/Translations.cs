/*
 * Loads text translations for configuration tables from SQL databases into memory and answers
 * lookups by table, key value and column. LoadAllTranslationData chooses the tables for a data
 * method and schema version. GetTranslationData then reads each table's Translations rows for the
 * translator's culture and its parent into one dictionary keyed TABLE_KEY_COLUMN, and Translate
 * reads from that dictionary; price mod names go to TranslationHelper instead. GetTranslations
 * reads whole translation tables into a per-table DataTable cache and returns the text in every
 * language for one item. A remote translator opens and disposes its own connections, while a local
 * one uses the caller's and string-only or cloned translators hold no open connection.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using WeltaRia;
using CommonLibrary = TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// This class contains the methods which manage the translations for a Parameters file
    /// </summary>
    public class Translator
    {
        /// <summary>
        /// A dictionary containing String/String pairs to be used as translations
        /// The key is a delimited string of the translation table,keycolumn,error 
        /// descriptor text (like help description, name)
        /// </summary>
        private Dictionary<string, string> m_dictTranslations;

        /// <summary>
        /// The current connection to the database
        /// </summary>
        private IDbConnection Connection { get; set; }

        /// <summary>
        /// If this is a remote translator, store the string instead of a connection
        /// </summary>
        private string m_sConnection { get; set; }

        /// <summary>
        /// Should we keep our connection open
        /// </summary>
        private bool KeepConnection { get; set; }

        /// <summary>
        /// Caches each translation table that GetAllTranslationsOfItem reads in full, keyed by
        /// table, so later lookups for other items of the same table reuse one query. Only Dispose
        /// empties it; LoadAllTranslationData never touches it.
        /// </summary>
        private Dictionary<TranslationTables, DataTable> _allTranslationsPerTable = new Dictionary<TranslationTables, DataTable>();

        /// <summary>
        /// CultureInfo to translate
        /// </summary>
        private System.Globalization.CultureInfo m_oCultureOverride = null;

        /// <summary>
        /// Like Connection, this is opened in the constructor and disposed in Dispose only when the
        /// translator is remote (KeepConnection false). Otherwise the caller keeps ownership of it.
        /// </summary>
        private System.Data.Common.DbConnection FENMEROConnection { get; set; }
        /// <summary>
        /// Connection to FENMERO database. 
        /// </summary>
        private string m_sFENMEROConnection { get; set; }

        /// <summary>
        /// A default constructor for this object
        /// </summary>
        public Translator(System.Data.IDbConnection Connection, bool IsRemote, System.Data.Common.DbConnection FENMEROConnection)
        {
            // The translation cache starts empty and nothing is looked up until
            // LoadAllTranslationData fills it, so Translate returns its default value until then.
            m_dictTranslations = new Dictionary<string, string>();

            this.Connection = Connection;
            this.FENMEROConnection = FENMEROConnection;
            // KeepConnection is the inverse of IsRemote. A local translator uses the caller's
            // connection and leaves it alone, while a remote one opens the connections here and
            // disposes them in Dispose.
            this.KeepConnection = !IsRemote;

            if (this.KeepConnection == false)
            {
                // This overload opens without checking State, so in remote mode the connection
                // passed in must not already be open. The culture overload below checks State
                // first.
                Connection.Open();

                //The remote connection could be empty if we are upgrading from a .pkt with no FENMERO database :( so we should never set this.FENMEROConnection to null.
                if (FENMEROConnection != null && !string.IsNullOrEmpty(FENMEROConnection.ConnectionString))
                {
                    FENMEROConnection.Open();
                }
            }
        }

        /// <summary>
        /// Constructor overload to specify a system computer's cultureinfo
        /// </summary>
        /// <param name="CultureInfoParam"></param>
        public Translator(System.Data.IDbConnection Connection, bool IsRemote, System.Globalization.CultureInfo CultureInfoParam, System.Data.Common.DbConnection FENMEROConnection)
        {
            // A null culture leaves the override unset. GetTranslationTableData then falls back to
            // the thread's current culture when data is loaded.
            if (CultureInfoParam != null)
            {
                m_oCultureOverride = CultureInfoParam;
            }

            m_dictTranslations = new Dictionary<string, string>();
            this.Connection = Connection;
            this.FENMEROConnection = FENMEROConnection;
            this.KeepConnection = !IsRemote;

            if (this.KeepConnection == false)
            {
                if (Connection.State != ConnectionState.Open)
                {
                    Connection.Open();
                }

                //The remote connection could be empty if we are upgrading from a .pkt with no FENMERO database :( so we should never set this.FENMEROConnection to null.
                if (FENMEROConnection != null && FENMEROConnection.State != ConnectionState.Open && !string.IsNullOrEmpty(FENMEROConnection.ConnectionString))
                {
                    FENMEROConnection.Open();
                }
            }

        }

        /// <summary>
        /// This is a private copy constructor that we will use to create local translators that
        /// copy the original translators translations but have both connections open.
        /// </summary>
        /// <param name="original"></param>
        private Translator(Translator original)
        {
            // The translations are copied into a new dictionary, so a later load or Dispose on
            // either translator does not change the other's lookups. The per-table DataTable cache
            // is not copied, and the field initializer gives the copy an empty one.
            this.m_dictTranslations = new Dictionary<string, string>(original.m_dictTranslations);
            // The CultureInfo object itself is shared, so the copy translates for the same LCID as
            // the original.
            this.m_oCultureOverride = original.m_oCultureOverride;
            this.KeepConnection = original.KeepConnection;
            // With every connection and connection string null, the copy can answer Translate from
            // its copied dictionary but has nothing it can query. It serves only the lookups it
            // already holds.
            this.Connection = null;
            this.FENMEROConnection = null;
            this.m_sConnection = null;
            this.m_sFENMEROConnection = null;
        }

        /// <summary>
        /// Constructor for a translator that only stores the connection strings
        /// </summary>
        public Translator(string Connection, bool IsRemote, string FENMEROConnection)
        {
            m_dictTranslations = new Dictionary<string, string>();
            // These constructors open nothing. LoadAllTranslationData builds a temporary
            // SqlConnection from this stored string whenever Connection is null.
            this.m_sConnection = Connection;
            this.m_sFENMEROConnection = FENMEROConnection;
            this.KeepConnection = !IsRemote;
        }

        /// <summary>
        /// Constructor overload for a translator that only stores the connection strings and specifies a cultureinfo
        /// </summary>
        /// <param name="CultureInfoParam"></param>
        public Translator(string Connection, bool IsRemote, System.Globalization.CultureInfo CultureInfoParam, string FENMEROConnection)
        {
            if (CultureInfoParam != null)
            {
                m_oCultureOverride = CultureInfoParam;
            }

            m_dictTranslations = new Dictionary<string, string>();
            this.m_sConnection = Connection;
            this.m_sFENMEROConnection = FENMEROConnection;
            this.KeepConnection = !IsRemote;
        }

        /// <summary>
        /// Gets the key column(s) for a given translation table
        /// </summary>
        /// <param name="currentTable"></param>
        /// <returns></returns>
        public static List<string> GetKeyColumnForTranslationTable(TranslationTables currentTable)
        {
            // Each case adds the key column name or names used to key and filter the translation
            // table, and a table named in no case gets an empty list. For two-column keys, the
            // order of the Add calls is the order in which GetTranslationData joins the key parts.
            List<string> vals = new List<string>();

            switch (currentTable)
            {
                case TranslationTables.Products:
                case TranslationTables.Modifiers:
                case TranslationTables.Answers:
                case TranslationTables.BlindSweepValues:
                case TranslationTables.WindowTreatments:
                case TranslationTables.BlindSweepSelectors:
                case TranslationTables.InformationIcons:
                case TranslationTables.GPIAttributeOptions:
                case TranslationTables.BlindSweepOptions:
                case TranslationTables.PopulationSets:
                case TranslationTables.BulkHints_Bottom:
                case TranslationTables.BulkHints_Image:
                case TranslationTables.GlobalPriceListFooterMessages_Product:
                case TranslationTables.GlobalPriceListFooterMessages_BottomMessage:
                case TranslationTables.GlobalPriceListFooterMessages_BottomMessage2:
                case TranslationTables.GlobalPriceListFooterMessages_ExtraMessage:
                case TranslationTables.GlobalPriceListFooterMessages_ExtraMessage2:
                case TranslationTables.GlobalPriceListFooterMessages_ExtraMessage3:
                case TranslationTables.ADMQuestionHelpFiles_ADMQuestions:
                    vals.Add("AnswerID");
                    break;
                case TranslationTables.Dimensions:
                case TranslationTables.ADMDimensions:
                case TranslationTables.MSQRichMediaMessages:
                    vals.Add("DimensionID");
                    break;
                case TranslationTables.FilterGAIDesc:
                    vals.Add("GAI");
                    break;
                case TranslationTables.QuestionGroups_Questions:
                case TranslationTables.Popups:
                case TranslationTables.MatrixColumns:
                case TranslationTables.UpDownRuleIDs:
                case TranslationTables.WindowExports:
                case TranslationTables.HelpLinks:
                case TranslationTables.UMAlertNames:
                case TranslationTables.ADMQuestionHelpFiles:
                    vals.Add("QuestionID");
                    break;
                case TranslationTables.FilterGPIDesc:
                    vals.Add("GPI");
                    break;
                case TranslationTables.GroupName:
                case TranslationTables.ADMGroupID:
                    vals.Add("MullID");
                    break;
                case TranslationTables.MatrixRowGroups_MatrixQuestions:
                case TranslationTables.MatrixRowGroups_MatrixRowGroups:
                case TranslationTables.MatrixRowGroups:
                case TranslationTables.UMSummaryNames:
                case TranslationTables.AttributeOptions:
                    vals.Add("GroupID");
                    break;
                case TranslationTables.MatrixColumns_MatrixAnswers:
                case TranslationTables.UpDownRuleValues:
                case TranslationTables.PriceMods:
                case TranslationTables.CommissionRules:
                case TranslationTables.PriceModsIdentityID:
                case TranslationTables.ConfiguratorSettingOptions2:
                case TranslationTables.BulkHints_Title:
                case TranslationTables.ADMRanges:
                case TranslationTables.SSPConfigurationCategories:
                case TranslationTables.SSPConfigurationCategories_SSPProducts:
                case TranslationTables.UMCategories:
                case TranslationTables.ConfiguratorSettings:
                    vals.Add("ID");
                    break;
                case TranslationTables.Awards:
                    vals.Add("AwardId");
                    break;
                case TranslationTables.CallSizeGridHeaders:
                    vals.Add("CallSizeGridHeaderID");
                    break;
                case TranslationTables.Window:
                    vals.Add("WindowID");
                    break;
                case TranslationTables.WindowSet:
                    vals.Add("WindowSetID");
                    break;
                case TranslationTables.GQG:
                    vals.Add("GQGID");
                    break;
                case TranslationTables.GQ:
                    vals.Add("GQID");
                    break;
                case TranslationTables.Brands:
                    vals.Add("BrandID");
                    break;
                case TranslationTables.Discounts:
                    vals.Add("DiscountID");
                    break;
                case TranslationTables.FENMEROCategories:
                    vals.Add("CategoryID");
                    break;
                case TranslationTables.FENMEROProducts:
                    vals.Add("VersionID");
                    vals.Add("WindowSetID");
                    break;
                case TranslationTables.RuleDisplayMessages:
                    vals.Add("RuleID");
                    break;
                case TranslationTables.AttributeDescriptions:
                    vals.Add("GroupID");
                    vals.Add("AttrValue");
                    break;
                case TranslationTables.FENMEROCategories_UMCategories:
                    vals.Add("Type");
                    vals.Add("ID");
                    break;


            }

            // A new list is built on every call, so callers may change it freely.
            return vals;
        }

        /// <summary>
        /// Gets a list of all columns that have translations for a given translation table
        /// </summary>
        /// <param name="currentTable"></param>
        /// <returns></returns>
        public static List<string> GetTranslationColumnsForTable(TranslationTables currentTable)
        {
            // Each case lists the columns a table offers for translation, and a table named in no
            // case gets an empty list. The loader in this class does not consult this list: it
            // stores every non-key, non-LCID column that has a value.
            List<string> vals = new List<string>();

            switch (currentTable)
            {
                case TranslationTables.Products:
                case TranslationTables.WindowTreatments:
                case TranslationTables.InformationIcons:
                    vals.Add("DisplayName");
                    vals.Add("StringValue");
                    vals.Add("InfoLinkURL");
                    vals.Add("InfoLinkIconURL");
                    vals.Add("HelpDescription");
                    vals.Add("InfoLinkToolTipMessage");
                    break;
                case TranslationTables.Answers:
                case TranslationTables.GPIAttributeOptions:
                case TranslationTables.PopulationSets:
                    vals.Add("DisplayName");
                    vals.Add("StringValue");
                    vals.Add("HelpDescription");
                    break;
                case TranslationTables.Dimensions:
                case TranslationTables.MatrixColumns:
                case TranslationTables.MSQRichMediaMessages:
                case TranslationTables.UpDownRuleIDs:
                case TranslationTables.WindowExports:
                case TranslationTables.ADMDimensions:
                case TranslationTables.Popups:
                    vals.Add("DisplayName");
                    vals.Add("InfoLinkURL");
                    vals.Add("InfoLinkIconURL");
                    vals.Add("InfoLinkToolTipMessage");
                    break;
                case TranslationTables.Modifiers:
                case TranslationTables.BlindSweepValues:
                case TranslationTables.BlindSweepSelectors:
                case TranslationTables.BlindSweepOptions:
                    vals.Add("DisplayName");
                    vals.Add("InfoLinkURL");
                    vals.Add("InfoLinkIconURL");
                    vals.Add("HelpDescription");
                    vals.Add("InfoLinkToolTipMessage");
                    break;
                case TranslationTables.FilterGAIDesc:
                case TranslationTables.FilterGPIDesc:
                case TranslationTables.GroupName:
                case TranslationTables.ADMGroupID:
                    vals.Add("DisplayName");
                    vals.Add("HelpDescription");
                    break;
                case TranslationTables.HelpLinks:
                case TranslationTables.GQG:
                case TranslationTables.UMAlertNames:
                case TranslationTables.MatrixRowGroups:
                case TranslationTables.UMSummaryNames:
                case TranslationTables.FENMEROCategories_UMCategories:
                case TranslationTables.SSPConfigurationCategories_SSPProducts:
                case TranslationTables.UMCategories:
                    vals.Add("DisplayName");
                    break;
                case TranslationTables.QuestionGroups_Questions:
                    vals.Add("DisplayName");
                    vals.Add("InfoLinkToolTipMessage");
                    break;
                case TranslationTables.FENMEROCategories:
                    vals.Add("DisplayName");
                    vals.Add("ImageLocation");
                    break;
                case TranslationTables.MatrixRowGroups_MatrixQuestions:
                case TranslationTables.MatrixRowGroups_MatrixRowGroups:
                    vals.Add("GroupName");
                    vals.Add("InfoLinkURL");
                    vals.Add("InfoLinkIconURL");
                    vals.Add("InfoLinkToolTipMessage");
                    break;
                case TranslationTables.MatrixColumns_MatrixAnswers:
                    vals.Add("Name");
                    vals.Add("QuestionName");
                    vals.Add("InfoLinkURL");
                    vals.Add("InfoLinkIconURL");
                    vals.Add("InfoLinkToolTipMessage");
                    vals.Add("InfoLinkURL_Child");
                    vals.Add("InfoLinkIconURL_Child");
                    vals.Add("InfoLinkToolTipMessage_Child");
                    break;
                case TranslationTables.Window:
                    vals.Add("Name");
                    break;
                case TranslationTables.WindowSet:
                    vals.Add("Name");
                    vals.Add("Dispname");
                    vals.Add("InfoLinkURL");
                    vals.Add("InfoLinkIconURL");
                    vals.Add("InfoLinkToolTipMessage");
                    break;
                case TranslationTables.GQ:
                    vals.Add("DisplayName");
                    vals.Add("NoneSelectedName");
                    vals.Add("MarketingText");
                    break;
                case TranslationTables.Brands:
                    vals.Add("DisplayName");
                    vals.Add("BrandDescription");
                    vals.Add("InfoLinkURL");
                    vals.Add("InfoLinkIconURL");
                    vals.Add("InfoLinkToolTipMessage");
                    break;
                case TranslationTables.UpDownRuleValues:
                    vals.Add("Value");
                    break;
                case TranslationTables.Discounts:
                    vals.Add("DiscountName");
                    vals.Add("Description");
                    break;
                case TranslationTables.PriceMods:
                case TranslationTables.PriceModsIdentityID:
                    vals.Add("Name");
                    break;
                case TranslationTables.CommissionRules:
                case TranslationTables.RuleDisplayMessages:
                    vals.Add("DisplayMessage");
                    break;
                case TranslationTables.Awards:
                    vals.Add("AwardName");
                    break;
                case TranslationTables.CallSizeGridHeaders:
                    vals.Add("DisplayText");
                    break;
                case TranslationTables.FENMEROProducts:
                    vals.Add("ProductDescription");
                    break;
                case TranslationTables.AttributeDescriptions:
                case TranslationTables.AttributeOptions:
                case TranslationTables.ConfiguratorSettingOptions2:
                    vals.Add("AttrValue");
                    break;
                case TranslationTables.BulkHints_Title:
                case TranslationTables.BulkHints_Bottom:
                case TranslationTables.BulkHints_Image:
                case TranslationTables.GlobalPriceListFooterMessages_Product:
                case TranslationTables.GlobalPriceListFooterMessages_BottomMessage:
                case TranslationTables.GlobalPriceListFooterMessages_BottomMessage2:
                case TranslationTables.GlobalPriceListFooterMessages_ExtraMessage:
                case TranslationTables.GlobalPriceListFooterMessages_ExtraMessage2:
                case TranslationTables.GlobalPriceListFooterMessages_ExtraMessage3:
                    vals.Add("Text");
                    break;
                case TranslationTables.ADMRanges:
                    vals.Add("DisplayName");
                    vals.Add("Description");
                    vals.Add("ImageLocation");
                    vals.Add("GroupName");
                    break;
                case TranslationTables.ADMQuestionHelpFiles_ADMQuestions:
                    vals.Add("DisplayName");
                    vals.Add("InfoLinkURL");
                    vals.Add("HelpText");
                    vals.Add("HelpImage");
                    break;
                case TranslationTables.ADMQuestionHelpFiles:
                    vals.Add("DisplayName");
                    vals.Add("InfoLinkURL");
                    vals.Add("HelpText");
                    break;
                case TranslationTables.SSPConfigurationCategories:
                    vals.Add("DisplayName");
                    vals.Add("InfoLinkURL");
                    vals.Add("Header");
                    vals.Add("Description");
                    vals.Add("ImageLocation");
                    break;
                case TranslationTables.ConfiguratorSettings:
                    vals.Add("Keyword");
                    break;

            }

            return vals;
        }

        public static List<TranslationTables> GetTranslationTables()
        {
            // Enum.GetValues returns every declared value, including any that the key and column
            // switches do not handle. The list is then sorted with CompareTranslationTablesByName.
            List<TranslationTables> tables = new List<TranslationTables>((TranslationTables[])System.Enum.GetValues(typeof(TranslationTables)));
            tables.Sort(CompareTranslationTablesByName);
            return tables;
        }

        /// <summary>
        /// Gets all translation tables for a given Schema Version
        /// </summary>
        /// <param name="currentSchemaVersion"></param>
        /// <returns></returns>
        public static List<TranslationTables> GetTranslationTables(PKDataMethods dataMethod, WeltaRia.DBSchemaVersions? currentSchemaVersion)
        {
            List<TranslationTables> tables;
            // For FENMERO data, the list holds a fixed set of tables plus those whose schema gate
            // the version passes. Each gate tests for null first because comparing a null nullable
            // enum yields false. A null version is treated as the newest, so every gated table is
            // included.
            if (dataMethod == PKDataMethods.FENMERO)
            {
                tables = new List<TranslationTables>();

                tables.Add(TranslationTables.FilterGAIDesc);
                tables.Add(TranslationTables.QuestionGroups_Questions);
                tables.Add(TranslationTables.FilterGPIDesc);
                tables.Add(TranslationTables.Popups);
                tables.Add(TranslationTables.GroupName);
                tables.Add(TranslationTables.MatrixColumns_MatrixAnswers);

                if (currentSchemaVersion == null || currentSchemaVersion >= WeltaRia.DBSchemaVersions.Seven)
                    tables.Add(TranslationTables.UpDownRuleValues);

                tables.Add(TranslationTables.Window);
                tables.Add(TranslationTables.WindowSet);
                tables.Add(TranslationTables.GPIAttributeOptions);
                tables.Add(TranslationTables.HelpLinks);
                tables.Add(TranslationTables.ADMGroupID);

                tables.Add(TranslationTables.GQG);
                tables.Add(TranslationTables.GQ);
                tables.Add(TranslationTables.Discounts);
                tables.Add(TranslationTables.PriceMods);

                if (currentSchemaVersion == null || currentSchemaVersion >= WeltaRia.DBSchemaVersions.CallSizeRefactoring)
                {
                    tables.Add(TranslationTables.CommissionRules);
                    tables.Add(TranslationTables.PriceModsIdentityID);
                    tables.Add(TranslationTables.FENMEROCategories);
                    tables.Add(TranslationTables.Brands);
                    tables.Add(TranslationTables.FENMEROProducts);
                }

                if (currentSchemaVersion == null || currentSchemaVersion >= WeltaRia.DBSchemaVersions.Fifty6)
                {
                    tables.Add(TranslationTables.RuleDisplayMessages);
                    tables.Add(TranslationTables.AttributeOptions);
                    tables.Add(TranslationTables.AttributeDescriptions);
                    tables.Add(TranslationTables.ConfiguratorSettingOptions2);
                }

                if (currentSchemaVersion == null || currentSchemaVersion >= WeltaRia.DBSchemaVersions.BulkHints_BottomImage)
                {
                    tables.Add(TranslationTables.BulkHints_Title);
                }

                tables.Add(TranslationTables.FENMEROCategories_UMCategories);

                if (currentSchemaVersion == null || currentSchemaVersion >= DBSchemaVersions.ADMEnhancement)
                {
                    tables.Add(TranslationTables.ADMRanges);
                    tables.Add(TranslationTables.ADMQuestionHelpFiles);
                    tables.Add(TranslationTables.ADMQuestionHelpFiles_ADMQuestions);
                    tables.Add(TranslationTables.SSPConfigurationCategories);
                    tables.Add(TranslationTables.SSPConfigurationCategories_SSPProducts);
                }

                if (currentSchemaVersion == null || currentSchemaVersion >= DBSchemaVersions.AdditionalSettings)
                {
                    tables.Add(TranslationTables.ConfiguratorSettings);
                }

                if (currentSchemaVersion == null || currentSchemaVersion >= DBSchemaVersions.UMCategories)
                {
                    tables.Add(TranslationTables.UMCategories);
                }

                if (currentSchemaVersion == null || currentSchemaVersion >= DBSchemaVersions.Awards)
                {
                    tables.Add(TranslationTables.Awards);
                }

                if (currentSchemaVersion == null || currentSchemaVersion >= DBSchemaVersions.APICallSizeGridHeader)
                {
                    tables.Add(TranslationTables.CallSizeGridHeaders);
                }

            }
            else
            {
                // Non-FENMERO data methods get every enum value, with no filtering by schema version.
                tables = new List<TranslationTables>((TranslationTables[])System.Enum.GetValues(typeof(TranslationTables)));
            }

            // Both branches end sorted by display text, so callers see the same order whatever
            // order the tables were added in above.
            tables.Sort(CompareTranslationTablesByName);

            return tables;
        }

        /// <summary>
        /// Sorts the tables first by ui name (if a description attribute exists) and then by the
        /// enum name.
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        private static int CompareTranslationTablesByName(TranslationTables x, TranslationTables y)
        {
            // TypeDescriptor honours a TypeConverter attribute on the enum, so such a converter's
            // text decides the order. Without one, the standard enum converter yields the member
            // name. The converter is fetched again on each comparison.
            System.ComponentModel.TypeConverter converter = System.ComponentModel.TypeDescriptor.GetConverter(typeof(TranslationTables));

            string xString = converter != null ?
                (string)converter.ConvertTo(x, typeof(string)) : x.ToString();

            string yString = converter != null ?
                (string)converter.ConvertTo(y, typeof(string)) : y.ToString();

            // String.CompareTo uses the current culture's comparison rules, so the sort order can
            // differ between cultures.
            return xString.CompareTo(yString);

        }

        /// <summary>
        /// Gets which database a translation table is stored in
        /// </summary>
        /// <param name="table"></param>
        /// <returns>Quoting database or main database</returns>
        public static TormeVex.ConfiguratorAndEditor.TranslationTableDatabase GetDatabaseTypeForTranslationTable(TranslationTables table)
        {
            // Only Discounts maps to the Quoting database; every other value falls to Main through
            // the default branch.
            switch (table)
            {
                case TranslationTables.Discounts:
                    return CommonLibrary.ConfiguratorAndEditor.TranslationTableDatabase.Quoting;
                default:
                    return CommonLibrary.ConfiguratorAndEditor.TranslationTableDatabase.Main;
            }
        }
        
        /// <summary>
        /// Do the proper item cleanup depending on if we own the connection or not
        /// </summary>
        public void Dispose()
        {
            // Only a remote translator (KeepConnection false) owns its connections and disposes
            // them. A local one leaves the caller's connections open and usable.
            if (KeepConnection == false && Connection != null)
            {
                Connection.Dispose();
            }

            if (this.KeepConnection == false && this.FENMEROConnection != null)
            {
                this.FENMEROConnection.Dispose();
            }

            // After this, Translate and any reload throw NullReferenceException on the null
            // dictionary, so Dispose must be the last call made on the instance.
            this.m_dictTranslations = null;

            // Each cached DataTable is disposed and the cache is emptied.
            foreach (var table in this._allTranslationsPerTable.Values)
            {
                table.Dispose();
            }

            this._allTranslationsPerTable.Clear();
        }

        /// <summary>
        /// This function essentially copys the local translator to a new local translator
        /// with caches of all of the original translators translation data.
        /// </summary>
        /// <returns></returns>
        public Translator CreateCloneWithoutConnections()
        {
            // The clone has no connections and an empty DataTable cache, so only Translate answers
            // from the copied data.
            return new Translator(this);
        }

        /// <summary>
        /// Locates the correct translation and modifies the string if some exists
        /// </summary>
        /// <param name="sDefault"></param>
        /// <param name="oCurrentTable"></param>
        /// <param name="sKeyColumnValue"></param>
        /// <param name="sColumnToTranslate"></param>
        /// <returns></returns>
        public string Translate(string sDefault, TranslationTables oCurrentTable, string sKeyColumnValue, string sColumnToTranslate)
        {
            //By Default use the passed in value
            string sTranslation = sDefault;

            //Locate the required item in the dictionary
            string sLookupKey = oCurrentTable.ToString() + "_" + sKeyColumnValue + "_" + sColumnToTranslate;

            //Clean the lookup value as well
            sLookupKey = sLookupKey.ToUpper();

            // The lookup key is TABLE_KEY_COLUMN in upper case, matching the keys
            // GetTranslationData builds. For example, Translate("Door", Products, "42",
            // "DisplayName") looks up "PRODUCTS_42_DISPLAYNAME" and returns the stored text if
            // loading added it, else "Door". Loaded key values are trimmed, so callers must pass
            // trimmed key values. Both sides upper-case with the current culture, so keys match as
            // long as the thread culture is the same at load and lookup.
            if (m_dictTranslations.ContainsKey(sLookupKey))
            {
                //Get the string for that id
                sTranslation = m_dictTranslations[sLookupKey];
            }

            return sTranslation;

        }

        /// <summary>
        /// Locates all the translations for a given field and puts them in a dictionary
        /// </summary>
        /// <param name="sObjectField"></param>
        /// <param name="sCurrentValue"></param>
        /// <param name="sKeyValue"></param>
        /// <param name="sColumnToTranslate"></param>
        /// <param name="oTranslationTable"></param>
        /// <returns></returns>
        public virtual Dictionary<int, string> GetTranslations(string sObjectField, string sCurrentValue, string sKeyValue, string sColumnToTranslate, TranslationTables oTranslationTable)
        {
            // The result maps each LCID to that row's text. Only rows of the item whose requested
            // column exists and holds non-null, non-empty text are used, and -1 is added for the
            // current untranslated value.
            Dictionary<int, string> dictret = new Dictionary<int, string>();

            //Locate all the translations
            foreach (DataRow dr in GetAllTranslationsOfItem(oTranslationTable, sKeyValue))
            {
                if (dr.Table.Columns.Contains(sColumnToTranslate) && dr[sColumnToTranslate] != System.DBNull.Value && dr[sColumnToTranslate].ToString().Length > 0)
                {
                    // Dictionary.Add throws ArgumentException if two rows of the item share an
                    // LCID. The -1 entry added below throws the same way if a row itself has LCID
                    // -1.
                    dictret.Add(Convert.ToInt32(dr["LCID"]), dr[sColumnToTranslate].ToString());
                }
            }

            //Add the default
            dictret.Add(-1, sCurrentValue);

            return dictret;
        }

        private DataRow[] GetAllTranslationsOfItem(TranslationTables queryTable, string keyValue)
        {
            DataTable table;
            // The whole translation table is read once and cached. Later calls for any key of that
            // table filter the cached copy in memory instead of querying again.
            if (!_allTranslationsPerTable.TryGetValue(queryTable, out table))
            {
                // The table name is the enum name plus "Translations"; for example, Products reads
                // ProductsTranslations. Connection is cast to SqlConnection, so this path needs a
                // SQL Server connection in Connection, which the string constructors and the clone
                // leave null.
                string sqlQuery = queryTable.ToString() + "Translations";
                using (SqlCommand command = new SqlCommand("select * from " + sqlQuery, (SqlConnection)Connection))
                {
                    using (SqlDataAdapter adapter = new SqlDataAdapter(command))
                    {
                        using (DataSet ds = new DataSet())
                        {
                            adapter.Fill(ds, sqlQuery);
                            // The DataTable is taken out of the DataSet before the DataSet's using
                            // block ends, and it stays in the cache.
                            table = ds.Tables[sqlQuery];
                        }
                    }
                }

                // The table is cached before the key-count check below, so a table with a
                // composite key is still cached even though the filter then throws.
                _allTranslationsPerTable[queryTable] = table;
            }

            List<string> keyColumns = GetKeyColumnForTranslationTable(queryTable);
            // Only single-column keys can be filtered. Tables with composite keys, such as
            // FENMEROProducts, AttributeDescriptions and FENMEROCategories_UMCategories, throw here, as
            // does any table whose key list is empty.
            if (keyColumns.Count != 1)
            {
                throw new NotSupportedException();
            }

            // The key is quoted as a string literal for DataTable.Select, with single quotes
            // doubled, and a null key becomes an empty string. For example, a key of O'Neil on
            // Products gives the filter AnswerID = 'O''Neil'.
            return table.Select(keyColumns[0] + " = '" + (keyValue ?? string.Empty).Replace("'", "''") + "'");
        }

        /// <summary>
        /// This method is deprecated, you should use a binary serializer and serialize instead
        /// </summary>
        /// <param name="sObjectName"></param>
        /// <param name="sObjectField"></param>
        /// <param name="sCurrentValue"></param>
        /// <param name="sKeyValue"></param>
        /// <param name="sColumnToTranslate"></param>
        /// <param name="oTranslationTable"></param>
        /// <returns></returns>
        [System.Obsolete("This has been replaced with binary serialization", true)]
        public string GetVSAScript(string sObjectName, string sObjectField, string sCurrentValue, string sKeyValue, string sColumnToTranslate, TranslationTables oTranslationTable)
        {
            // Because the Obsolete attribute has error set to true, any call to this method fails
            // to compile.
            return string.Empty;
        }

        #region Translations for Configurator Settings


        //Adding the string to this list means that the ObjectReferenceField name and ObjectTranslationTable are used for
        //a lookup on this string.
        /// <summary>
        /// This list contains the list of settings to translate with the translator
        /// </summary>
        /// <returns></returns>
        public static List<string> GetTranslatableConfiguratorSettings()
        {
            // A new list is built on each call, so a caller that changes it affects no one else.
            List<string> lTranslateableSettings = new List<string>();

            lTranslateableSettings.Add("RootProductSelectionQuestionName");
            lTranslateableSettings.Add("InfoLinkIconURLQuestionName");
            lTranslateableSettings.Add("InfoLinkToolTipMessageQuestionName");
            lTranslateableSettings.Add("InfoLinkURLQuestionName");

            return lTranslateableSettings;
        }

        /// <summary>
        /// Returns true if the setting should be translated based on the translatable configurator setting list
        /// </summary>
        /// <param name="ConfiguratorSetting"></param>
        /// <returns></returns>
        public static bool IsTranslatableConfiguratorSetting(string ConfiguratorSetting)
        {
            List<string> lsValidSettings = GetTranslatableConfiguratorSettings();
            // List.Contains makes an exact, case-sensitive comparison, so
            // "rootproductselectionquestionname" does not count as translatable.
            return lsValidSettings.Contains(ConfiguratorSetting);
        }

        /// <summary>
        /// Loads all the translations of a translation table into memory
        /// </summary>
        /// <param name="Connection"></param>
        private void GetTranslationData(TranslationTables eTable, System.Globalization.CultureInfo oCurrentCulture, List<string> lKeyColumn, IDbConnection Connection)
        {
            // Discounts are not loaded here. GetDatabaseTypeForTranslationTable places them in the
            // Quoting database rather than on this connection.
            if (eTable == TranslationTables.Discounts)
            {
                return;
            }

            // PriceMods go to LoadPriceModsTranslations, which fills TranslationHelper rather than
            // this dictionary. The value !KeepConnection equals IsRemote and turns on the NOLOCK
            // hints. This call sits outside the try below, so its exceptions reach the caller of
            // LoadAllTranslationData.
            if (eTable == TranslationTables.PriceMods)
            {
                //PriceMods translations are handled separately
                LoadPriceModsTranslations(Connection, !KeepConnection);
                return;
            }

            // Any failure for this table, such as a missing table or key column, is written to
            // Trace and swallowed. Entries already added for the table stay, and the remaining
            // tables still load.
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    //Create the query (query for both translations for that culture and the main translations)
                    string baseTableName = eTable.ToString().ToUpper();
                    // Rows for the culture and its parent are read highest LCID first, and with
                    // the first-wins check below the higher LCID's text is kept. For fr-CA (3084)
                    // with parent fr (12), fr-CA wins and fr only fills gaps. For a neutral
                    // culture such as fr, the parent is the invariant culture (127), which sorts
                    // first. For the invariant culture itself, both parameters hold 127.
                    command.CommandText = "SELECT * FROM " + baseTableName + "Translations WHERE (LCID = @LCID OR LCID = @ParentLCID) ORDER BY LCID DESC";
                    command.CommandType = System.Data.CommandType.Text;

                    IDbDataParameter Parameter = command.CreateParameter();
                    Parameter.ParameterName = "@LCID";
                    Parameter.Value = oCurrentCulture.LCID;
                    Parameter.DbType = System.Data.DbType.Int32;

                    command.Parameters.Add(Parameter);

                    Parameter = command.CreateParameter();
                    Parameter.ParameterName = "@ParentLCID";
                    Parameter.Value = oCurrentCulture.Parent.LCID;
                    Parameter.DbType = System.Data.DbType.Int32;

                    command.Parameters.Add(Parameter);

                    List<int> keyFields = new List<int>();

                    using (IDataReader iReader = command.ExecuteReader())
                    {
                        int iFieldCount = iReader.FieldCount;

                        // GetOrdinal throws if a column is missing. The catch below swallows that,
                        // and the table stays unloaded.
                        int iLCIDOrdinal = iReader.GetOrdinal("LCID");

                        if (lKeyColumn.Count > 0)
                        {
                            foreach (string key in lKeyColumn)
                            {
                                int iIndexOfKeyField = iReader.GetOrdinal(key);

                                keyFields.Add(iIndexOfKeyField);
                            }
                        }

                        // Column names are upper-cased once per ordinal and reused for every row.
                        string[] memorizedNames = new string[iFieldCount];
                        
                        while (iReader.Read())
                        {
                            string sKeyValue = string.Empty;
                            // Key parts are trimmed and upper-cased. The "_" separator is added
                            // only when the text built so far is non-empty, so if the first part
                            // is empty the next part is taken with no leading "_". With no key
                            // columns the key stays empty, which gives lookup keys such as
                            // "TABLE__COLUMN".
                            foreach (int iKeyFieldIndex in keyFields)
                            {
                                if (string.IsNullOrEmpty(sKeyValue))
                                {
                                    sKeyValue = iReader[iKeyFieldIndex].ToString().Trim().ToUpper();
                                }
                                else
                                {
                                    // For multi-column keys the parts are joined with "_" in the
                                    // order returned by GetKeyColumnForTranslationTable. For
                                    // example, FENMEROProducts with VersionID 3 and WindowSetID 7
                                    // gives "3_7".
                                    sKeyValue += string.Format("_{0}", iReader[iKeyFieldIndex].ToString().Trim().ToUpper());
                                }
                            }

                            for (int i = 0; i < iFieldCount; i++)
                            {
                                // Every other column with non-empty text becomes an entry, not
                                // only the columns named by GetTranslationColumnsForTable. For
                                // example, a PRODUCTS row with AnswerID 42, LCID 3084 and
                                // DisplayName "Porte" adds "PRODUCTS_42_DISPLAYNAME" = "Porte".
                                if (keyFields.Contains(i) == false && i != iLCIDOrdinal)
                                {
                                    object oValue = iReader[i];

                                    if (oValue != null && oValue != System.DBNull.Value)
                                    {
                                        string sValue = oValue.ToString();

                                        if (string.IsNullOrEmpty(sValue) == false)
                                        {
                                            string sTranslationField = memorizedNames[i];

                                            if (sTranslationField == null)
                                            {
                                                sTranslationField = iReader.GetName(i).ToUpper();
                                                memorizedNames[i] = sTranslationField;
                                            }

                                            string sLookupKey = baseTableName + "_" + sKeyValue + "_" + sTranslationField;

                                            // The first value read wins. Because rows arrive
                                            // highest LCID first, a lower-LCID row never
                                            // overwrites an existing entry, and of several rows
                                            // with the same LCID the first one read is kept.
                                            if (m_dictTranslations.ContainsKey(sLookupKey) == false)
                                            {
                                                //Add the new entry
                                                m_dictTranslations.Add(sLookupKey, sValue);
                                            }
                                        }
                                    }
                                }
                            }

                        }
                    }

                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.Message);
            }
        }
        #endregion
        /// <summary>
        /// Load translations for all translation tables
        /// </summary>
        /// <param name="dataMethod"></param>
        /// <param name="currentSchemaVersion"></param>
        public void LoadAllTranslationData(PKDataMethods dataMethod, WeltaRia.DBSchemaVersions? currentSchemaVersion)
        {
            // The schema version decides which tables are queried, through the same gates as
            // GetTranslationTables. ConfiguratorSettings is removed from the list, so its rows are
            // never loaded here; the removal does nothing when the table is absent.
            List<TranslationTables> translationTables = GetTranslationTables(dataMethod, currentSchemaVersion);
            translationTables.Remove(TranslationTables.ConfiguratorSettings);
            // The string constructors leave Connection null. In that case a temporary
            // SqlConnection is opened from the stored string and disposed as soon as loading ends.
            if (Connection == null)
            {
                //For remote translator we have the connection string so we need to create a temp connection
                using (System.Data.SqlClient.SqlConnection remoteConnection = new SqlConnection(this.m_sConnection))
                {
                    remoteConnection.Open();
                    GetTranslationTableData(translationTables, remoteConnection);
                }
            }
            else
            {
                GetTranslationTableData(translationTables, Connection);
            }
        }

        /// <summary>
        /// Gets the translation table data for the list of translation tables
        /// </summary>
        /// <param name="TranslationTables"></param>
        /// <param name="Connection"></param>
        private void GetTranslationTableData(List<TranslationTables> TranslationTables, IDbConnection Connection)
        {
            // If no culture was given, the override is fixed to the thread culture on the first
            // load. Later loads and the LCID property then keep using that culture even if the
            // thread culture changes.
            if (m_oCultureOverride == null)
            {
                m_oCultureOverride = System.Globalization.CultureInfo.CurrentCulture;
            }

            List<string> lKeyColumns = new List<string>();

            // Clearing first makes each load replace all earlier translations rather than merge
            // with them. The DataTable cache used by GetTranslations is not cleared.
            m_dictTranslations.Clear();

            foreach (TranslationTables eTable in TranslationTables)
            {
                // The key columns control both how each row's key text is joined and which columns
                // are left out of the stored translations.
                lKeyColumns = GetKeyColumnForTranslationTable(eTable);

                GetTranslationData(eTable, m_oCultureOverride, lKeyColumns, Connection);
            }
        }

        /// <summary>
        /// Get LCID for the Translator
        /// </summary>
        public int LCID
        {
            get
            {
                // Before any load, and with no override, this follows the thread's current culture
                // at each call. After a load it stays fixed to the culture chosen then.
                return (m_oCultureOverride ?? System.Globalization.CultureInfo.CurrentCulture).LCID;
            }
        }

        #region Price Mods Translations

        private void LoadPriceModsTranslations(IDbConnection connection, bool RemoteMode)
        {
            // For schemas older than PriceModsIdentityIDAdded no query runs. Only the placeholder
            // entry with LCID 0 and empty names is recorded.
            if (GetDBSchemaVersion(connection, RemoteMode) < DBSchemaVersions.PriceModsIdentityIDAdded)
            {
                //Add this so we know translation is installed
                TranslationHelper.AddPriceModsTranslation(0, "", "");
                return;
            }

            StringBuilder queryBuilder = new StringBuilder();
            queryBuilder.AppendLine("SELECT PM.Name AS Name, PMT.Name as TranslatedName FROM PriceModsIdentityID PM");
            if (RemoteMode)
            {
                // In remote mode each joined table gets a WITH (NOLOCK) hint. The read then takes
                // no shared locks and can see uncommitted rows.
                queryBuilder.AppendLine("WITH (NOLOCK)");
            }
            queryBuilder.AppendLine("INNER JOIN PriceModsTranslations PMT");
            if (RemoteMode)
            {
                queryBuilder.AppendLine("WITH (NOLOCK)");
            }
            queryBuilder.AppendLine("ON PM.ID = PMT.ID");
            // Only the exact LCID is read here, with none of the parent-culture fallback that
            // GetTranslationData uses.
            queryBuilder.AppendLine("WHERE LCID = @LCID");

            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = queryBuilder.ToString();

                IDbDataParameter parameter = command.CreateParameter();
                parameter.ParameterName = "LCID";
                // This uses the translator's culture, so price mod names come back in the same
                // language as the other translations.
                parameter.Value = this.LCID;
                command.Parameters.Add(parameter);

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Calling ToString on a DBNull value gives an empty string, so a null name
                        // is passed on as "".
                        string baseName = reader["Name"].ToString();
                        string translatedName = reader["TranslatedName"].ToString();

                        // Each row is recorded with TranslationHelper under this translator's
                        // LCID, pairing the base name with its translated name.
                        TranslationHelper.AddPriceModsTranslation(this.LCID, baseName, translatedName);
                    }
                }
            }

        }

        private DBSchemaVersions GetDBSchemaVersion(IDbConnection Connection, bool RemoteMode)
        {
            DBSchemaVersions paradigmver = DBSchemaVersions.UnKnown;
            // Any error while reading the version, such as a missing DBSchema table, is swallowed,
            // and the version stays UnKnown.
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    string query = "SELECT SchemaVersion FROM DBSchema";
                    if (RemoteMode)
                    {
                        query += " WITH (NOLOCK)";
                    }
                    command.CommandText = query;

                    // ExecuteScalar returns the first column of the first row. An empty table
                    // gives null, which keeps the version UnKnown.
                    object res = command.ExecuteScalar();
                    if (res != null && res != DBNull.Value)
                    {
                        // The integer is cast straight to the enum, so a number with no matching
                        // member still passes through unchanged.
                        paradigmver = (DBSchemaVersions)Convert.ToInt32(res);
                    }
                }
            }
            catch
            {
            }

            if (paradigmver == DBSchemaVersions.UnKnown)
            {
                //Not found, treat this as the first version
                paradigmver = DBSchemaVersions.One;
            }

            return paradigmver;
        }
        #endregion
    }

    public class CultureComparer : IComparer<System.Globalization.CultureInfo>
    {
        public int Compare(System.Globalization.CultureInfo a, System.Globalization.CultureInfo b)
        {
            // Cultures are ordered by DisplayName using culture-sensitive CompareTo. A null
            // argument throws NullReferenceException.
            return a.DisplayName.CompareTo(b.DisplayName);
        }
    }
}
