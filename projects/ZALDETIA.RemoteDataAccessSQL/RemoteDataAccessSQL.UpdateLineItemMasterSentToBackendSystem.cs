/*
 * Persists and reads line-item master data in SQL Server and looks up configurator version, quote
 * archive and application-access data. The update methods build parameterized SQL: one method
 * flags every lineitems row of a master as sent or not sent to the backend, and
 * FillLineItemMasterParameters loads a command with one line item's full set of fields for
 * whichever insert or update statement the caller has already set on it. GetVersionInfo and
 * GetVersionID cache their results in dictionaries shared through m_oLockObject, so each key
 * reaches the database at most once per instance. The archive and app-list methods each open their
 * own connection and run a stored procedure.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Text;
using System.Linq;

using TormeVex;
using ZALDETIA.IDataAccess;
using WeltaRia;

using TormeVex.Quotation;


namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// RemoteDataAccessSQL provides data access to remote computer as Sql server.
    /// </summary>
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Sets the SentToBackendSystem column on every lineitems row with the given master ID, so
        /// one call can change several rows or none, and no error is raised when nothing matches.
        /// </summary>
        public override void UpdateLineItemMasterSentToBackendSystem(Guid lineItemMasterID, bool sentToBackendSystem)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                // The connection comes from GetSqlConnection and is disposed when the using block
                // ends, together with the command.
                using (SqlCommand cmd = new SqlCommand("update lineitems set SentToBackendSystem = @SentToBackendSystem where lineitemmasterid = @lineitemmasterid", conn))
                {
                    // The flag is sent as an int, 1 for true and 0 for false, instead of as a
                    // boolean.
                    cmd.Parameters.AddWithValue("@SentToBackendSystem", Convert.ToInt32(sentToBackendSystem));
                    cmd.Parameters.AddWithValue("@lineitemmasterid", lineItemMasterID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        #region FillLineItemMasterParameters

        /// <summary>
        /// Adds one named parameter per line-item master field to cmd, so the same list serves both
        /// insert and update statements; cmd should start without these names, since each one is
        /// added with Add. The history XML built from oIM is handed back through history. Most
        /// optional fields share one pattern: a null, empty, zero, Guid.Empty, DateTime.MinValue or
        /// "none" enum value is written as SQL NULL, and any other value is written as it stands.
        /// </summary>
        private void FillLineItemMasterParameters(SqlCommand cmd, clsLineItemMaster oIM, out LineItemMasterHistory history, Guid? parentLineItemMasterID, DateTime quoteLastModified, LineItemMasterExistingData existingData)
        {
            // All three hash code columns are always sent as NULL here, whatever the line item
            // holds.
            cmd.Parameters.Add("@HashCode", SqlDbType.Char).Value = DBNull.Value;
            cmd.Parameters.Add("@HashCodeNoLineItemNumbers", SqlDbType.Char).Value = DBNull.Value;
            cmd.Parameters.Add("@HashCodeLineItemNumbers", SqlDbType.Char).Value = DBNull.Value;

            // Guid.Empty counts the same as a missing parent, so a top-level line gets NULL and
            // never an all-zero GUID.
            if (parentLineItemMasterID.HasValue && parentLineItemMasterID.Value != Guid.Empty)
            {
                cmd.Parameters.Add("@ParentLineItemMasterID", SqlDbType.UniqueIdentifier).Value = parentLineItemMasterID.Value;
            }
            else
            {
                cmd.Parameters.Add("@ParentLineItemMasterID", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
            }

            // The history object is built from oIM before the parameters are filled, and it goes
            // back to the caller through the out parameter as well as being stored compressed in
            // @HistoryXMLComp.
            HistoryXMLCreation historyXMLCreation = new HistoryXMLCreation(this, AppConfig);

            history = historyXMLCreation.CreateLineItemMasterHistoryXML(oIM);
            // The history serialization is compressed with CommonLibrary.Zip before it goes into
            // the VarBinary column.
            cmd.Parameters.Add("@HistoryXMLComp", SqlDbType.VarBinary).Value = CommonLibrary.Zip.ZipData(history.GetSerialization());


            // Boolean flags such as this one are turned into 1 or 0 with Convert.ToInt32 for the
            // TinyInt or Bit columns.
            cmd.Parameters.Add("@CallConfiguratorOnQtyChangeTiny", SqlDbType.TinyInt).Value = Convert.ToInt32(oIM.CallConfiguratorOnQtyChange);
            cmd.Parameters.Add("@UseablePermission", SqlDbType.TinyInt).Value = Convert.ToInt32(oIM.UseablePermission);


            cmd.Parameters.Add("@QuoteVerificationStatus", SqlDbType.TinyInt).Value = oIM.QuoteVerificationStatus;
            cmd.Parameters.Add("@QuoteVerificationCompletedUserID", SqlDbType.UniqueIdentifier).Value = oIM.QuoteVerificationCompletedUserID;
            cmd.Parameters.Add("@QuoteVerificationStatusModifiedUserID", SqlDbType.UniqueIdentifier).Value = oIM.QuoteVerificationStatusModifiedUserID;
            cmd.Parameters.Add("@Quantity", SqlDbType.Float).Value = oIM.Quantity;
            cmd.Parameters.Add("@QuantityCanHaveDecimalTiny", SqlDbType.TinyInt).Value = Convert.ToInt32(oIM.QuantityCanHaveDecimal);
            cmd.Parameters.Add("@ItemID", SqlDbType.Int).Value = oIM.ItemID;
            // The price is converted to double before going into a SQL float parameter, so its
            // full double precision is kept.
            cmd.Parameters.Add("@TotalPrice", SqlDbType.Float).Value = Convert.ToDouble(oIM.Price);
            cmd.Parameters.Add("@LeadTime", SqlDbType.Int).Value = oIM.LeadTime;
            cmd.Parameters.Add("@PurchasingLeadTime", SqlDbType.Int).Value = oIM.PurchasingLeadTime;
            cmd.Parameters.Add("@LineNumber", SqlDbType.Int).Value = oIM.Number;
            cmd.Parameters.Add("@NumberLocked", SqlDbType.TinyInt).Value = Convert.ToInt32(oIM.NumberLocked);
            cmd.Parameters.Add("@GenerateBOMTiny", SqlDbType.TinyInt).Value = Convert.ToInt32(oIM.GenerateBOM);
            // SecondMeasureStatus is read through oIM.TouchQuote, and so are CustomLineName
            // further down, so TouchQuote must be set on the line item.
            cmd.Parameters.Add("@SecondMeasureStatus", SqlDbType.TinyInt).Value = Convert.ToInt16(oIM.TouchQuote.SecondMeasureStatus);

            // (New Data Architecture) adding token to lineitem
            if (oIM.Token != null && oIM.Token.Length > 0)
            {
                cmd.Parameters.Add("@Token", SqlDbType.VarChar).Value = oIM.Token;
            }
            else
            {
                cmd.Parameters.Add("@Token", SqlDbType.VarChar).Value = DBNull.Value;
            }

            // we dont want to affect the existing unit configuration unless we've overwritten it with what's in the database
            // if we've done that then it may or not have been changed
            if (oIM.IsUnitConfigurationLoaded)
            {
                // When hashing is on and a hash code exists, both unit configuration blobs are
                // written as NULL and only @UnitConfigHashCode, added below, describes the
                // configuration.
                if (UseUnitConfigHashing && oIM.UnitConfigurationHashCode != null && oIM.UnitConfigurationHashCode.Length > 0)
                {
                    cmd.Parameters.Add("@UnitConfigurationComp", System.Data.SqlDbType.Image).Value = DBNull.Value;
                    cmd.Parameters.Add("@UnitConfigurationHistoryXMLComp", System.Data.SqlDbType.Image).Value = DBNull.Value;
                }
                else if (oIM.UnitConfigurationNative != null && oIM.UnitConfigurationNative.Length > 0)
                {
                    // The native unit configuration bytes are stored as they are, without the
                    // compression used for the history XML.
                    cmd.Parameters.Add("@UnitConfigurationComp", System.Data.SqlDbType.Image).Value = oIM.UnitConfigurationNative;

                    // The attribute history is added only when the line item has at least one unit
                    // configurator. When native data exists but no such configurator does,
                    // @UnitConfigurationHistoryXMLComp is not added at all.
                    if (oIM.ConfiguratorTypeCount(ConfiguratorTypes.UnitConfigurator) > 0)
                    {
                        AttributeDisplayData attData = new AttributeDisplayData(oIM, oIM.GetConfiguratorID(ConfiguratorTypes.UnitConfigurator));
                        cmd.Parameters.Add("@UnitConfigurationHistoryXMLComp", System.Data.SqlDbType.VarBinary).Value = CommonLibrary.Zip.ZipData(attData.GetSerialization(true));
                    }
                }
                else
                {
                    // With no hash and no native data, both unit configuration columns are set to
                    // NULL.
                    cmd.Parameters.Add("@UnitConfigurationComp", System.Data.SqlDbType.Image).Value = DBNull.Value;
                    cmd.Parameters.Add("@UnitConfigurationHistoryXMLComp", System.Data.SqlDbType.VarBinary).Value = DBNull.Value;
                }
            }

            // The unit configuration hash is added whether or not the configuration was loaded, so
            // the hash column is sent even when the blob parameters above are left out.
            if (oIM.UnitConfigurationHashCode != null && oIM.UnitConfigurationHashCode.Length > 0)
            {
                cmd.Parameters.Add("@UnitConfigHashCode", SqlDbType.Char).Value = oIM.UnitConfigurationHashCode;
            }
            else
            {
                cmd.Parameters.Add("@UnitConfigHashCode", SqlDbType.Char).Value = DBNull.Value;
            }
            // Check digits are always sent as the integer stored on the line item, with no NULL
            // case, unlike the hash strings next to them.
            cmd.Parameters.Add("@UnitConfigHashCodeCheckDigit", SqlDbType.Int).Value = oIM.UnitConfigurationHashCheckDigit;
            if (oIM.UnitDrawingHashCode != null && oIM.UnitDrawingHashCode.Length > 0)
            {
                cmd.Parameters.Add("@UnitDrawingHashCode", SqlDbType.Char).Value = oIM.UnitDrawingHashCode;
            }
            else
            {
                cmd.Parameters.Add("@UnitDrawingHashCode", SqlDbType.Char).Value = DBNull.Value;
            }
            cmd.Parameters.Add("@UnitDrawingHashCodeCheckDigit", SqlDbType.Int).Value = oIM.UnitDrawingHashCheckDigit;
            // The drawing blob is written only when unit config hashing is off and drawing data
            // exists. With hashing on, only @UnitDrawingHashCode carries the drawing.
            if (!UseUnitConfigHashing && oIM.SerializedDrawingPrimesNative != null && oIM.SerializedDrawingPrimesNative.Length > 0)
            {
                cmd.Parameters.Add("@UnitDrawingComp", System.Data.SqlDbType.Image).Value = oIM.SerializedDrawingPrimesNative;
            }
            else
            {
                cmd.Parameters.Add("@UnitDrawingComp", System.Data.SqlDbType.Image).Value = DBNull.Value;
            }


            cmd.Parameters.Add("@ConfiguratorID", SqlDbType.UniqueIdentifier).Value = oIM.ConfiguratorID;
            cmd.Parameters.Add("@ConfiguratorVersion", SqlDbType.UniqueIdentifier).Value = oIM.ConfiguratorVersion;
            cmd.Parameters.Add("@PKVersion", SqlDbType.Int).Value = oIM.ProductKnowledgeVer;

            if (oIM.Description != null && oIM.Description.Length > 0)
            {
                // The SQL string type for the description is chosen by DetermineI18NStatus from
                // the connection string, so it can differ between databases.
                cmd.Parameters.Add("@Description", DetermineI18NStatus.GetVarCharType(ConnectionString)).Value = oIM.Description;
            }
            else
            {
                cmd.Parameters.Add("@Description", DetermineI18NStatus.GetVarCharType(ConnectionString)).Value = DBNull.Value;
            }

            // An empty source GUID means the line was not derived from another line item, and is
            // stored as NULL.
            if (oIM.SourceLineItemMaster != Guid.Empty)
            {
                cmd.Parameters.Add("@SourceLineItemMaster", SqlDbType.UniqueIdentifier).Value = oIM.SourceLineItemMaster;
            }
            else
            {
                cmd.Parameters.Add("@SourceLineItemMaster", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
            }

            cmd.Parameters.Add("@NeedsExtraServerProcessing", SqlDbType.TinyInt).Value = Convert.ToInt32(oIM.NeedsExtraServerProcessing);
            cmd.Parameters.Add("@IsDealerQuoteLine", SqlDbType.Bit).Value = Convert.ToInt32(oIM.IsDealerQuoteLine);
            cmd.Parameters.Add("@SelectedEstimateLine", SqlDbType.Bit).Value = Convert.ToInt32(oIM.SelectedEstimateLine);
            cmd.Parameters.Add("@LastPKUpdateSkipStatus", SqlDbType.Int).Value = Convert.ToInt32(oIM.LastPKUpdateSkipStatus);

            // Report values are serialized to binary and compressed only when there is at least
            // one entry. An empty collection is stored as NULL.
            if (oIM.ReportValues.Count > 0)
            {
                cmd.Parameters.Add("@ReportValues", SqlDbType.Image).Value = CommonLibrary.Zip.ZipData(oIM.ReportValues.GetBinarySerialization());
            }
            else
            {
                cmd.Parameters.Add("@ReportValues", SqlDbType.Image).Value = DBNull.Value;
            }
            // @BOMFailedRegeneration is always written as false, whatever the line item's state.
            cmd.Parameters.Add("@BOMFailedRegeneration", SqlDbType.Bit).Value = false;

            if (oIM.DescriptionXML != null && oIM.DescriptionXML.Length > 0)
            {
                cmd.Parameters.Add("@DescriptionXML", SqlDbType.Text).Value = oIM.DescriptionXML;
            }
            else
            {
                cmd.Parameters.Add("@DescriptionXML", SqlDbType.Text).Value = DBNull.Value;
            }

            // @FromQuoteTemplate is either true or NULL, never false. @DMSServicePlaceholder below
            // follows the same rule.
            if (oIM.isFromQuoteTemplate)
            {
                cmd.Parameters.Add("@FromQuoteTemplate", SqlDbType.Bit).Value = oIM.isFromQuoteTemplate;
            }
            else
            {
                cmd.Parameters.Add("@FromQuoteTemplate", SqlDbType.Bit).Value = DBNull.Value;
            }

            // Enum-like fields in this block are cast to their integer values for TinyInt columns,
            // so those values must fit in 0 to 255.
            cmd.Parameters.Add("@ContractAdjustment", SqlDbType.TinyInt).Value = Convert.ToByte(oIM.ContractAdjustment);

            cmd.Parameters.Add("@LineItemOptionsExtracted", SqlDbType.TinyInt).Value = (int)oIM.LineItemOptionsExtracted;
            cmd.Parameters.Add("@StopType", SqlDbType.TinyInt).Value = (int)oIM.StopType;
            cmd.Parameters.Add("@ReturnLIM", SqlDbType.TinyInt).Value = (int)oIM.ReturnLIM;

            cmd.Parameters.Add("@PKVersionNumber", SqlDbType.Int).Value = oIM.PKVersionNumber;
            cmd.Parameters.Add("@ExcludeFromPostOrderIntegrations", SqlDbType.Bit).Value = Convert.ToByte(oIM.ExcludeFromPostOrderIntegrations);

            cmd.Parameters.Add("@ConfiguratorClass", SqlDbType.TinyInt).Value = (int)oIM.ConfiguratorClass;

            // A dealer vendor counts only with a positive VendorID. The dealer quote ID is sent
            // only together with a vendor, so a quote ID without a vendor is never stored.
            if (oIM.DealerVendor != null && oIM.DealerVendor.VendorID > 0)
            {
                cmd.Parameters.Add("@DealerVendorID", SqlDbType.Int).Value = oIM.DealerVendor.VendorID;
                if (oIM.DealerVendor.QuoteID != Guid.Empty)
                {
                    cmd.Parameters.Add("@DealerVendorQuoteID", SqlDbType.UniqueIdentifier).Value = oIM.DealerVendor.QuoteID;
                }
                else
                {
                    cmd.Parameters.Add("@DealerVendorQuoteID", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
                }
            }
            else
            {
                cmd.Parameters.Add("@DealerVendorID", SqlDbType.Int).Value = DBNull.Value;
                cmd.Parameters.Add("@DealerVendorQuoteID", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
            }

            // When the current unit configuration hash differs from the original one, for example
            // "A" before and "B" now, the configuration has changed and the server time from
            // existingData is stored. Otherwise the line item's own date is kept if it was ever
            // set. If neither applies, @UnitConfigLastModified is not added at all.
            if (oIM.OriginalUnitConfigurationHashCode != oIM.UnitConfigurationHashCode)
            {
                // if the unit configuration was changed, then update the corresponding date...
                cmd.Parameters.Add("@UnitConfigLastModified", SqlDbType.DateTime).Value =
                    existingData.ServerTime.ToString("yyyy-MM-dd HH:mm:ss");
            }
            else if (oIM.UnitConfigLastModified != DateTime.MinValue)
            {
                // otherwise, use the original value if it's valid
                cmd.Parameters.Add("@UnitConfigLastModified", SqlDbType.DateTime).Value =
                    oIM.UnitConfigLastModified.ToString("yyyy-MM-dd HH:mm:ss");
            }

            if (oIM.CustomHashCode != null && oIM.CustomHashCode.Length > 0)
            {
                cmd.Parameters.Add("@CustomHashCode", SqlDbType.Char).Value = oIM.CustomHashCode;
            }
            else
            {
                cmd.Parameters.Add("@CustomHashCode", SqlDbType.Char).Value = DBNull.Value;
            }
            cmd.Parameters.Add("@BrandID", SqlDbType.Int).Value = oIM.BrandID;
            // A rule version of zero or less means no centralized product filter rule applies, and
            // is stored as NULL.
            if (oIM.CentralizedProductFilterRuleVersion > 0)
                cmd.Parameters.Add("@CentralizedProductFilterRuleVersion", SqlDbType.Int).Value = oIM.CentralizedProductFilterRuleVersion;
            else
                cmd.Parameters.Add("@CentralizedProductFilterRuleVersion", SqlDbType.Int).Value = DBNull.Value;
            cmd.Parameters.Add("@Rejected", System.Data.SqlDbType.Bit).Value = oIM.Rejected;
            cmd.Parameters.Add("@Deleted", System.Data.SqlDbType.TinyInt).Value = oIM.Deleted;

            // DateTime.MinValue marks an unset timestamp and is stored as NULL. The same rule
            // holds for LastEngineeringTime below.
            if (oIM.LastPKModification == DateTime.MinValue)
            {
                cmd.Parameters.Add("@LastPKModification", System.Data.SqlDbType.DateTime).Value = System.DBNull.Value;
            }
            else
            {
                cmd.Parameters.Add("@LastPKModification", System.Data.SqlDbType.DateTime).Value = oIM.LastPKModification;
            }

            // The quote's last-modified time comes from the caller rather than from oIM, and is
            // passed as a SmallDateTime, which holds minutes but not seconds.
            cmd.Parameters.Add("@QuoteLastModified", System.Data.SqlDbType.SmallDateTime).Value = quoteLastModified;

            if (oIM.LastEngineeringTime == DateTime.MinValue)
            {
                cmd.Parameters.Add("@LastEngineeringTime", System.Data.SqlDbType.SmallDateTime).Value = System.DBNull.Value;
            }
            else
            {
                cmd.Parameters.Add("@LastEngineeringTime", System.Data.SqlDbType.SmallDateTime).Value = oIM.LastEngineeringTime;
            }

            if (!oIM.DMSServicePlaceholder)
            {
                cmd.Parameters.Add("@DMSServicePlaceholder", System.Data.SqlDbType.Bit).Value = System.DBNull.Value;
            }
            else
            {
                cmd.Parameters.Add("@DMSServicePlaceholder", System.Data.SqlDbType.Bit).Value = oIM.DMSServicePlaceholder;
            }

            // NotSpecified becomes NULL. Any other source value is cast to a byte.
            if (oIM.PartUnitOfMeasureSource == PartUnitOfMeasureSource.NotSpecified)
            {
                cmd.Parameters.Add("@PartUnitOfMeasureSource", System.Data.SqlDbType.TinyInt).Value = System.DBNull.Value;
            }
            else
            {
                cmd.Parameters.Add("@PartUnitOfMeasureSource", System.Data.SqlDbType.TinyInt).Value = (byte)oIM.PartUnitOfMeasureSource;
            }

            cmd.Parameters.Add("@VendorIndependentPricing", System.Data.SqlDbType.Bit).Value = oIM.VendorIndependentPricing;

            // String.IsNullOrEmpty here matches the earlier checks for null or zero length.
            if (!String.IsNullOrEmpty(oIM.IntegrationID))
            {
                cmd.Parameters.Add("@IntegrationID", System.Data.SqlDbType.VarChar).Value = oIM.IntegrationID;
            }
            else
            {
                cmd.Parameters.Add("@IntegrationID", System.Data.SqlDbType.VarChar).Value = System.DBNull.Value;
            }

            // Reorder flag modification
            cmd.Parameters.Add("@ReorderFlag", SqlDbType.Bit).Value = oIM.ReorderFlag;


            // InitialConfigurationMethods.None is stored as NULL, and any other method as its byte
            // value.
            if (oIM.InitialConfigurationMethod == InitialConfigurationMethods.None)
            {
                cmd.Parameters.Add("@InitialConfigurationMethod", SqlDbType.TinyInt).Value = DBNull.Value;
            }
            else
            {
                cmd.Parameters.Add("@InitialConfigurationMethod", SqlDbType.TinyInt).Value = (byte)oIM.InitialConfigurationMethod;
            }
            
            if (oIM.ImageFileID != Guid.Empty)
            {
                cmd.Parameters.Add("@ImageFileID", SqlDbType.UniqueIdentifier).Value = oIM.ImageFileID;
            }
            else
            {
                cmd.Parameters.Add("@ImageFileID", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
            }

            // A ClientSKUID of zero means no client SKU, and then the version is also stored as
            // NULL, so the two columns are either both set or both NULL.
            if (oIM.ClientSKUID == 0)
            {
                cmd.Parameters.Add("@ClientSKUID", SqlDbType.Int).Value = DBNull.Value;
                cmd.Parameters.Add("@ClientSKUVersion", SqlDbType.Int).Value = DBNull.Value;
            }
            else
            {
                cmd.Parameters.Add("@ClientSKUID", SqlDbType.Int).Value = oIM.ClientSKUID;
                cmd.Parameters.Add("@ClientSKUVersion", SqlDbType.Int).Value = oIM.ClientSKUVersion;
            }

            // CultureID tracks which culture of product knowledge was used to configure the line item
            cmd.Parameters.Add("@PKCultureID", SqlDbType.Int).Value = oIM.PKCultureID;


            //touch enterprise changes
            if(!string.IsNullOrEmpty(oIM.TouchQuote.CustomLineName))
            {
                // The custom line name goes into a VarChar column, not the type chosen for
                // @Description.
                cmd.Parameters.Add("@CustomLineName", SqlDbType.VarChar).Value = oIM.TouchQuote.CustomLineName;
            }
            else
            {
                cmd.Parameters.Add("@CustomLineName", SqlDbType.VarChar).Value = DBNull.Value;
            }

            // Checking for null values after the changes to use arbitrary product knowledge fields
            // this function is used for both inserting a new line item into the database 
            // as well as updating one in the database - since pretty much all of the parameters
            // are added one place or another.
            foreach (SqlParameter sp in cmd.Parameters)
            {
                // A parameter whose Value is null is not sent to SQL Server as NULL, so this last
                // pass turns every remaining null, for example a null string property, into
                // DBNull.Value.
                if (sp.Value == null)
                    sp.Value = DBNull.Value;
            }
        }

        #endregion

        #region IRemoteDataAccessSQL implementation

        #region GetVersionInfo

        /// <summary>
        /// Returns configurator and version details for a version ID, caching one result per
        /// version and class pair. If no row matches, an empty ConfiguratorStruct carrying only
        /// ClassToLoad is cached and returned, and later calls with the same key return it without
        /// querying again.
        /// </summary>
        public override ConfiguratorStruct GetVersionInfo(Guid VersionID, ConfiguratorClasses ClassToLoad)
        {
            // The cache key is the version GUID's text followed by the enum name, so one version
            // loaded with two different classes gives two entries.
            string sLookupString = VersionID.ToString() + ClassToLoad.ToString();

            DataSet Info;
            // The lock covers the cache lookup, the query and the insert, so concurrent callers
            // wait for one another and a key is never added twice; database work here also blocks
            // the other locked methods of this instance.
            lock (m_oLockObject)
            {
                if (m_dicVersionInfo.ContainsKey(sLookupString))
                    return m_dicVersionInfo[sLookupString];

                // This method opens its own connection from sDataBaseLocation instead of using
                // GetSqlConnection.
                using (SqlConnection cn = new SqlConnection())
                {
                    cn.ConnectionString = sDataBaseLocation;
                    cn.Open();

                    ConfiguratorStruct retStruct = new ConfiguratorStruct();

                    using (SqlCommand cmd = new SqlCommand("SELECT Configurators.AssemblyName, Configurators.ClassName, Configurators.ConfiguratorName, Configurators.ConfiguratorID, Configurators.LastUpdateCheck, Configurators.TTL, Configurators.ConfiguratorType ,Versions.VersionID, Versions.Version, Versions.WorkingPath, Versions.PKVersion, versions.localdataaccesstype, versions.IncrementalPKType, versions.CompiledPKDLLType, Configurators.SecondaryClassName, Configurators.SecondaryConfiguratorName FROM Configurators INNER JOIN Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID and Versions.VersionID = @VersionID", cn))
                    {
                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.Add("@VersionID", SqlDbType.UniqueIdentifier).Value = VersionID;
                        // The adapter fills the DataSet table named "Version", which is then read
                        // as both Tables["Version"] and Tables[0].
                        SqlDataAdapter myDataAdapter = new SqlDataAdapter(cmd);
                        Info = new DataSet();
                        myDataAdapter.Fill(Info, "Version");

                        if (Info.Tables["Version"].Rows.Count > 0)
                        {

                            foreach (DataRow dr in Info.Tables[0].Rows)
                            {
                                // The join already limits rows to VersionID, and this check takes
                                // the first match, after which the loop stops at the break.
                                if ((Guid)dr["VersionID"] == VersionID)
                                {
                                    retStruct.AssemblyName = (string)dr["AssemblyName"];
                                    retStruct.ClassName = (string)dr["ClassName"];
                                    retStruct.ConfiguratorID = (Guid)dr["ConfiguratorID"];
                                    retStruct.ConfiguratorName = (string)dr["ConfiguratorName"];
                                    retStruct.LastUpdateCheck = (DateTime)dr["LastUpdateCheck"];
                                    retStruct.TTL = (int)dr["TTL"];
                                    retStruct.VersionNumber = (int)dr["Version"];
                                    retStruct.Version = (Guid)dr["VersionID"];
                                    retStruct.WorkingPath = (string)dr["WorkingPath"];
                                    retStruct.PKVersion = (int)dr["PkVersion"];
                                    retStruct.ConfiguratorType = (int)dr["ConfiguratorType"];

                                    // These columns can be NULL in the database, so each is copied
                                    // only when present and otherwise keeps the struct's default.
                                    if (dr["IncrementalPKType"] != DBNull.Value)
                                        retStruct.IncrementalPKType = (int)dr["IncrementalPKType"];

                                    if (dr["CompiledPKDLLType"] != DBNull.Value)
                                        retStruct.CompiledPKDLLType = (int)dr["CompiledPKDLLType"];

                                    if (dr["LocalDataAccessType"] != DBNull.Value)
                                        retStruct.LocalDataAccessType = (int)dr["LocalDataAccessType"];

                                    if (dr["SecondaryClassName"] != DBNull.Value)
                                        retStruct.SecondaryClassName = (string)dr["SecondaryClassName"];

                                    if (dr["SecondaryConfiguratorName"] != DBNull.Value)
                                        retStruct.SecondaryConfiguratorName = (string)dr["SecondaryConfiguratorName"];

                                    // Two more lookups per cache miss fetch the PK version XML and
                                    // the brand PK versions by configurator type and PK version,
                                    // and the brand IDs are taken from the keys of the brand
                                    // dictionary.
                                    retStruct.PKVersionXML = GetPKVersionXML(retStruct.ConfiguratorType, retStruct.PKVersion);
                                    retStruct.BrandPKVersionInformation = GetBrandPKVersions(retStruct.ConfiguratorType, retStruct.PKVersion);
                                    retStruct.BrandIDs = new List<int>(retStruct.BrandPKVersionInformation.Keys);

                                    break;
                                }
                            }
                        }
                    }

                    // ClassToLoad is set after the query, so the cached struct records the class
                    // even when no row was found.
                    retStruct.ClassToLoad = ClassToLoad;
                    m_dicVersionInfo.Add(sLookupString, retStruct);

                    return retStruct;
                }
            }
        }

        #endregion

        #region Version Tracking IDataAccess Implementation

        /// <summary>
        /// Finds the version ID for a PK version and configurator type, caching the result under
        /// the lock shared with GetVersionInfo.
        /// </summary>
        public override Guid GetVersionID(int PKVersion, ConfiguratorTypes type)
        {
            // For PK version 12 and a type named UnitConfigurator, the key is
            // "12UnitConfigurator".
            string sLookupString = PKVersion.ToString() + type.ToString();

            lock (m_oLockObject)
            {
                if (m_dicVersionIDs.ContainsKey(sLookupString))
                    return m_dicVersionIDs[sLookupString];

                Guid versionID = Guid.Empty;
                using (SqlConnection versionCN = new SqlConnection())
                {
                    versionCN.ConnectionString = sDataBaseLocation;
                    versionCN.Open();
                    using (SqlCommand versionCMD = new SqlCommand("Select VersionID from versions inner join configurators on configurators.configuratorid = versions.configuratorid where PKVersion = @PKVersion and configurators.configuratortype = @ConfiguratorType", versionCN))
                    {
                        versionCMD.CommandType = System.Data.CommandType.Text;
                        versionCMD.Parameters.Add("@PKVersion", SqlDbType.Int).Value = PKVersion;
                        versionCMD.Parameters.Add("@ConfiguratorType", SqlDbType.Int).Value = Convert.ToInt32(type);

                        using (SqlDataReader DR = versionCMD.ExecuteReader())
                        {
                            // Only the first returned row is read. When there is none, versionID
                            // stays Guid.Empty.
                            if (DR.Read())
                            {
                                versionID = DR.GetGuid(0);
                            }
                        }
                    }
                }

                // Guid.Empty is cached as well, so a version that is missing on the first call is
                // reported as Guid.Empty until the instance is recreated, even if the row is added
                // later.
                m_dicVersionIDs.Add(sLookupString, versionID);

                return versionID;
            }
        }

        #endregion

        //Post Order Integration
        public override bool QuoteExistsInArchive(Guid quoteID)
        {
            using (SqlConnection cn = GetSqlConnection())
            {
                return QuoteExistsInArchive(quoteID, cn);
            }

        }

        /// <summary>
        /// Runs the QuoteExistsInArchive stored procedure on a connection the caller supplies and
        /// returns true if it yields at least one row. The column values of that row are not read.
        /// </summary>
        private bool QuoteExistsInArchive(Guid quoteID, SqlConnection conn)
        {
            bool returnVal = false;
            // CreateCommand builds the command for the stored procedure name on the given
            // connection.
            using (SqlCommand cmd = CreateCommand(conn, "QuoteExistsInArchive", CommandType.StoredProcedure))
            {
                cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        returnVal = true;
                    }
                }
            }
            return returnVal;
        }

        /// <summary>
        /// Returns the first column of the first row from GetQuoteArchiveDate, or DateTime.MinValue
        /// when the procedure returns no rows.
        /// </summary>
        public override DateTime GetQuoteArchiveDate(Guid quoteID)
        {
            DateTime returnVal = DateTime.MinValue;
            using (SqlConnection cn = new SqlConnection())
            {
                cn.ConnectionString = sDataBaseLocation;
                cn.Open();
                using (SqlCommand cmd = new SqlCommand("GetQuoteArchiveDate", cn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // GetDateTime throws if that column holds NULL, so the procedure is
                            // expected to return a non-null date in any row it gives back.
                            returnVal = reader.GetDateTime(0);
                        }
                    }
                }
            }
            return returnVal;
        }

        /// <summary>
        /// Lists the application IDs linked to a user through the GetUsersToApps stored procedure,
        /// reading the first column of each row as a string.
        /// </summary>
        public override List<string> GetUsersToApps(Guid UserID)
        {
            // The shared lock is held for the whole query, so this call also waits behind the
            // cached version lookups.
            lock (m_oLockObject)
            {
                List<string> appIDList = new List<string>();
                using (SqlConnection cn = new SqlConnection())
                {
                    cn.ConnectionString = sDataBaseLocation;
                    cn.Open();
                    if (cn != null)
                    {
                        using (SqlCommand cmd = new SqlCommand("GetUsersToApps", cn))
                        {
                            cmd.CommandTimeout = CommandTimeOut;
                            cmd.CommandType = System.Data.CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@UserID", UserID);
                            using (SqlDataReader reader = cmd.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    // NULL application IDs are skipped, so the list holds only
                                    // real strings, and it is empty when the user has none.
                                    if (!reader.IsDBNull(0))
                                    {
                                        appIDList.Add(reader.GetString(0));

                                    }
                                }
                            }
                        }
                    }
                }
                // A new list is built on every call, and nothing is cached here.
                return appIDList;
            }
        }


        /// <summary>
        /// Gets the apps a group is allowed to. 
        /// </summary>
        /// <param name="GroupID">The group ID.</param>
        /// <returns></returns>
        public override List<string> GetGroupsToApps(Guid GroupID)
        {
            // Works like GetUsersToApps but passes a group ID to GetGroupsToApps, under the same
            // lock.
            lock (m_oLockObject)
            {
                List<string> appIDList = new List<string>();
                using (SqlConnection cn = new SqlConnection())
                {
                    cn.ConnectionString = sDataBaseLocation;
                    cn.Open();
                    if (cn != null)
                    {
                        using (SqlCommand cmd = new SqlCommand("GetGroupsToApps", cn))
                        {
                            cmd.CommandTimeout = CommandTimeOut;
                            cmd.CommandType = System.Data.CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@GroupID", GroupID);
                            using (SqlDataReader reader = cmd.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    // Rows with a NULL first column are left out of the returned
                                    // list.
                                    if (!reader.IsDBNull(0))
                                    {
                                        appIDList.Add(reader.GetString(0));
                                    }
                                }
                            }
                        }
                    }
                }
                return appIDList;
            }
        }

        #endregion // IRemoteDataAccessSQL Implementation 
    }
}
