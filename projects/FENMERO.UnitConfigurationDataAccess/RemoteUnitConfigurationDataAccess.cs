/*
 * Serves unit configurations for a line item master from SQL and blob storage through a DataAccess
 * built from the connection settings. Every public getter funnels into ObtainUnitConfiguration,
 * which asks DataAccess for the stored result. Hash-code-backed data is run through
 * UnitConfigurationHelper to rebuild it against the line item master, while other data passes
 * through unchanged. The result is then converted between zipped bytes and text to match what the
 * caller asked for. When the master has no line items and fixing is allowed, the line item ID tree
 * is fetched first and handed to the helper.
 */
using System.Collections;
using System.Collections.Generic;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.Quotation;

namespace FENMERO.UnitConfigurationDataAccess
{
    public class RemoteUnitConfigurationDataAccess : IUnitConfigurationDataAccess
    {
        private readonly RemoteUnitConfigurationDataAccessConfiguration _configuration;
        private readonly DataAccess _dataAccess;

        public string DatabaseLocation => this._configuration.ConnectionString;

        public bool EnablePOFunctionality => this._configuration.EnablePOFunctionality;

        public RemoteUnitConfigurationDataAccess(RemoteUnitConfigurationDataAccessConfiguration configuration)
        {
            this._configuration = configuration;
            // The SQL part gets only the connection string, and the blob part gets the four unit
            // configuration provider, location, token and key settings.
            this._dataAccess = new DataAccess(new UnitConfigurationDataAccess.Configuration(new UnitConfigurationDataAccess.Configuration.SqlConfiguration(this._configuration.ConnectionString), new UnitConfigurationDataAccess.Configuration.BlobConfiguration(configuration.UnitConfigurationProvider, configuration.UnitConfigurationLocation, configuration.UnitConfigurationToken, configuration.UnitConfigurationKey)));
        }

        public byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig)
        {
            // Never loads canceled lines; the four-argument overload lets the caller choose.
            return (byte[])this.ObtainUnitConfiguration(LineItemMaster, true, FixUnitConfigIfAppropriate, out NeedFixUnitConfig, false);
        }

        public byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig, bool LoadForCanceledLines)
        {
            return (byte[])this.ObtainUnitConfiguration(LineItemMaster, true, FixUnitConfigIfAppropriate, out NeedFixUnitConfig, LoadForCanceledLines);
        }

        public string UnitConfiguration(clsLineItemMaster LineItemMaster)
        {
            bool NeedFixUnitConfig;
            // Fixing is always requested here, so NeedFixUnitConfig is always false and is
            // discarded.
            return (string)this.ObtainUnitConfiguration(LineItemMaster, false, true, out NeedFixUnitConfig, false);
        }

        /// <summary>
        /// Returns a byte[] when AsZipped is true and a string otherwise, boxed as object so the
        /// public wrappers can cast it back.
        /// </summary>
        private object ObtainUnitConfiguration(clsLineItemMaster LineItemMaster, bool AsZipped, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig, bool LoadForCanceledLines)
        {
            NeedFixUnitConfig = false;
            string UnitConfiguration1;
            byte[] UnitConfigurationNative1;
            UnitConfigurationResult source = this._dataAccess.ObtainUnitConfiguration(LineItemMaster.LineItemMasterID);
            if (source.FromHashCode)
            {
                byte[] unitConfigurationNative = source.UnitConfigurationNative;
                LineItemIDList lineItemIdList = (LineItemIDList)null;
                // The ID tree is fetched only when the master has no loaded line items and fixing
                // is allowed; otherwise the helper receives null.
                if (LineItemMaster.LineItems.Count == 0 & FixUnitConfigIfAppropriate)
                    lineItemIdList = this.AcquireLineItemIDListForLineItemMaster(LineItemMaster);
                UnitConfigurationHelper.LoadUnitConfigurationFromBinaryData(unitConfigurationNative, LineItemMaster, lineItemIdList, AsZipped ? DesiredUnitConfigurationFormat.Native : DesiredUnitConfigurationFormat.XML, FixUnitConfigIfAppropriate, out UnitConfiguration1, out UnitConfigurationNative1, this._configuration.EnablePOFunctionality, LoadForCanceledLines);
                // True only when fixing was off and the helper still produced non-empty text or
                // bytes; for example fix off with 500 bytes returned gives true, while fix on
                // always gives false.
                NeedFixUnitConfig = !FixUnitConfigIfAppropriate && ((UnitConfigurationNative1 != null && UnitConfigurationNative1.Length != 0) || !string.IsNullOrEmpty(UnitConfiguration1));
            }
            else
            {
                // Data not backed by a hash code is returned as stored, with NeedFixUnitConfig
                // left false.
                UnitConfiguration1 = source.UnitConfiguration;
                UnitConfigurationNative1 = source.UnitConfigurationNative;
            }
            // The requested form is filled in from the other form only when it is empty: bytes are
            // zipped from text, or text is unzipped from bytes; if neither has data, the requested
            // value is returned as it stands, possibly null.
            if (AsZipped)
            {
                if ((UnitConfigurationNative1 == null || UnitConfigurationNative1.Length == 0) && !string.IsNullOrEmpty(UnitConfiguration1))
                    UnitConfigurationNative1 = TormeVex.Zip.ZipData(UnitConfiguration1);
            }
            else if (string.IsNullOrEmpty(UnitConfiguration1) && UnitConfigurationNative1 != null && UnitConfigurationNative1.Length != 0)
                UnitConfiguration1 = TormeVex.Zip.UnZipData(UnitConfigurationNative1);
            if (!AsZipped)
                return (object)UnitConfiguration1;
            return (object)UnitConfigurationNative1;
        }

        /// <summary>
        /// Builds a LineItemIDList from the flat parent-to-children map: top-level entries are the
        /// master's direct children, each with its descendants attached recursively. Returns an
        /// empty list when the map is empty or has no entry for the master.
        /// </summary>
        private LineItemIDList AcquireLineItemIDListForLineItemMaster(clsLineItemMaster LineItemMaster)
        {
            LineItemIDList lineItemIdList = new LineItemIDList();
            Dictionary<System.Guid, List<System.Guid>> dictionary = this._dataAccess.AcquireLineItemIDsForLineItemMaster(LineItemMaster.LineItemMasterID);
            if (dictionary.Keys.Count == 0)
                return lineItemIdList;
            if (dictionary.ContainsKey(LineItemMaster.LineItemMasterID))
            {
                foreach (System.Guid parentLineItemId in dictionary[LineItemMaster.LineItemMasterID])
                {
                    LineItemID lineItemId = new LineItemID()
                    {
                        ParentLineItemID = parentLineItemId
                    };
                    this.AddChildren(lineItemId, dictionary);
                    ((ArrayList)lineItemIdList).Add((object)lineItemId);
                }
            }
            return lineItemIdList;
        }

        /// <summary>
        /// Depth-first: each child gets all its descendants before it is appended to oLID.ChildIDs,
        /// so order follows the map's lists. IDs with no map entry are leaves and end the
        /// recursion.
        /// </summary>
        private void AddChildren(LineItemID oLID, Dictionary<System.Guid, List<System.Guid>> ParentToChildMapping)
        {
            if (!ParentToChildMapping.ContainsKey(oLID.ParentLineItemID))
                return;
            foreach (System.Guid parentLineItemId in ParentToChildMapping[oLID.ParentLineItemID])
            {
                LineItemID lineItemId = new LineItemID()
                {
                    ParentLineItemID = parentLineItemId
                };
                this.AddChildren(lineItemId, ParentToChildMapping);
                ((ArrayList)oLID.ChildIDs).Add((object)lineItemId);
            }
        }
    }
}
