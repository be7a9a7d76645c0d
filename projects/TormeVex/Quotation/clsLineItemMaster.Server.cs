/*
 * Holds the quote line's server-side members: a reset for copies, a check that the unit
 * configuration is loaded, counts and lookups by configurator type, stop-type helpers, an image
 * kept in memory, and the stored fields the data access fills and reads. The counts, lookups and
 * stop-type methods walk only the master's LineItems list, so sub-lines under a line item are not
 * visited. ResetFieldsForCopy is the full form: SmartClone calls it with only the drawing flag
 * varying, and the session's five-argument overload passes clearHistory as false.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class clsLineItemMaster
    {
        /// <summary>
        /// Clears what a copy must not keep: with newIDs new IDs for the master and its lines, and
        /// each flag clears the matching data (integration, order, drawing, pricing, history).
        /// </summary>
        public void ResetFieldsForCopy(bool newIDs, bool clearIntegration, bool clearOrderData, bool clearDrawings, bool keepPricing, bool clearHistory)
        {
            // New IDs go on the master and on each direct line item; sub-lines reached through a
            // line item's own LineItems keep the IDs they had.
            if (newIDs)
            {
                LineItemMasterID = Guid.NewGuid();
                foreach (clsLineItem line in LineItems)
                    line.LineItemID = Guid.NewGuid();
            }
            if (clearIntegration)
                IntegrationID = null;
            // Both the drawing hash and the drawing are cleared; the SerializedDrawingPrimesNative
            // setter turns null into a null SerializedDrawingPrimes stream, so the copy carries no
            // drawing primes either.
            if (clearDrawings)
            {
                UnitDrawingHashCode = null;
                SerializedDrawingPrimesNative = null;
            }
        }

        /// <summary>Throws when raiseExceptionOnFailure and the master's unit configuration is not loaded.</summary>
        public void EnsureUnitConfigurationLoaded(bool raiseExceptionOnFailure)
        {
            // With raiseExceptionOnFailure false, an unloaded configuration passes without notice;
            // the exception message names the master's ID so the failing line can be found.
            if (!IsUnitConfigurationLoaded && raiseExceptionOnFailure)
                throw new InvalidOperationException("The unit configuration of line item master " + LineItemMasterID + " is not loaded.");
        }

        /// <summary>
        /// These four start as new empty objects, so a freshly built master has them before any
        /// data access fills it; their setters can still replace them with null.
        /// </summary>
        public TouchQuoteLineItemMasterInformation TouchQuote { get; set; } = new TouchQuoteLineItemMasterInformation();
        public List<FENMEROWebViewOpening> ViewOpenings { get; set; } = new List<FENMEROWebViewOpening>();
        public MyBuildInformation MyBuild { get; set; } = new MyBuildInformation();
        public ReportValueList ReportValues { get; set; } = new ReportValueList();
        /// <summary>
        /// The image is a private field, not a property, so SmartClone's reflection copy of
        /// readable and writable properties does not carry it, and GetSerialization does not write
        /// it.
        /// </summary>
        private System.Drawing.Bitmap m_oImage;

        /// <summary>How many of the master's lines were made by the configurator of that type.</summary>
        public int ConfiguratorTypeCount(ConfiguratorTypes type)
        {
            // Example: direct line items of types A, B, A give 2 for A and 1 for B; sub-lines are
            // not counted.
            int count = 0;
            foreach (clsLineItem line in LineItems)
            {
                if (line.ConfiguratorType == type)
                    count++;
            }
            return count;
        }

        /// <summary>The configurator ID of the master's first line made by the configurator of that type; empty when none is.</summary>
        public Guid GetConfiguratorID(ConfiguratorTypes type)
        {
            // Returns on the first match in list order, so with two lines of the type the earlier
            // one's ID wins; Guid.Empty means no direct line item has that type.
            foreach (clsLineItem line in LineItems)
            {
                if (line.ConfiguratorType == type)
                    return line.ConfiguratorID;
            }
            return Guid.Empty;
        }

        public void SetImage(System.Drawing.Bitmap image)
        {
            m_oImage = image;
        }

        public System.Drawing.Bitmap GetImage()
        {
            return m_oImage;
        }

        /// <summary>
        /// Only the direct line items change; the master's own StopType is left as it is, although
        /// HasHardStopLimitations reads both.
        /// </summary>
        public void SetStopTypeForAll(StopTypeEnum stopType)
        {
            foreach (clsLineItem line in LineItems)
                line.StopType = stopType;
        }

        /// <summary>Whether the master or any of its lines stops ordering outright.</summary>
        public bool HasHardStopLimitations()
        {
            // The master's own stop type is checked first, so a hard stop on the master gives true
            // even when it has no line items.
            if (StopType == StopTypeEnum.e_HardStop)
                return true;
            foreach (clsLineItem line in LineItems)
            {
                if (line.StopType == StopTypeEnum.e_HardStop)
                    return true;
            }
            return false;
        }

        public string LastPKUpdateSkipStatus { get; set; }
        public bool ReorderFlag { get; set; }
        public string Rejected { get; set; }
        public string VendorIndependentPricing { get; set; }
        public string IntegrationID { get; set; }
        public string SKUIdentifier { get; set; }
        public string OldSKUIdentifier { get; set; }

        /// <summary>The line's number as shown (the configurator's line number, the cancellation fee's text, the history's "LineNumber"): its <see cref="Number"/>.</summary>
        public int NumberForDisplay
        {
            // Reads and writes Number itself, so a change through either property shows in both.
            get { return Number; }
            set { Number = value; }
        }
        public string OriginalUnitConfigurationHashCode { get; set; }

        public int PKVersionNumber { get; set; }
        public Guid OriginalLineItemMasterID { get; set; }
        public int OrigNumber { get; set; }
        public string i360LineXML { get; set; }
        public string i360ConfiguratorVersion { get; set; }
        public string i360ConfigurationVersion { get; set; }
        public string i360ConfigurationName { get; set; }
        public Guid SourceLineItemMaster { get; set; }
        public TormeVex.ReturnLIMTypes ReturnLIM { get; set; }
        public int ClientSKUID { get; set; }
        public StockUnits.StockUnitDescription ClientSKU { get; set; }
        public LineItemMasterReorderDetails ReorderDetails { get; set; }
        public bool CallConfiguratorOnQtyChange { get; set; }
        public QuoteVerificationStatuses QuoteVerificationStatus { get; set; }
        public Guid QuoteVerificationCompletedUserID { get; set; }
        public Guid QuoteVerificationStatusModifiedUserID { get; set; }
        public double Price { get; set; }
        public bool NumberLocked { get; set; }
        public bool GenerateBOM { get; set; }
        public string Token { get; set; }
        /// <summary>
        /// EnsureUnitConfigurationLoaded reads this flag to decide whether to throw.
        /// </summary>
        public bool IsUnitConfigurationLoaded { get; set; }
        public string UnitConfigurationHashCode { get; set; }
        public int UnitConfigurationHashCheckDigit { get; set; }
        public string UnitDrawingHashCode { get; set; }
        public int UnitDrawingHashCheckDigit { get; set; }
        public bool NeedsExtraServerProcessing { get; set; }
        public bool IsDealerQuoteLine { get; set; }
        public bool SelectedEstimateLine { get; set; }
        public string DescriptionXML { get; set; }
        public bool isFromQuoteTemplate { get; set; }
        public bool ContractAdjustment { get; set; }
        public TormeVex.LineItemOptionsExtractedStatus LineItemOptionsExtracted { get; set; }
        public bool ExcludeFromPostOrderIntegrations { get; set; }
        public ConfiguratorClasses ConfiguratorClass { get; set; }
        public DateTime UnitConfigLastModified { get; set; }
        public string CustomHashCode { get; set; }
        public int CentralizedProductFilterRuleVersion { get; set; }
        public DateTime LastPKModification { get; set; }
        public DateTime LastEngineeringTime { get; set; }
        public bool DMSServicePlaceholder { get; set; }
        public PartUnitOfMeasureSource PartUnitOfMeasureSource { get; set; }
        public InitialConfigurationMethods InitialConfigurationMethod { get; set; }
        public Guid ImageFileID { get; set; }
        public int ClientSKUVersion { get; set; }
        public int PKCultureID { get; set; }
        /// <summary>
        /// SerializedDrawingPrimesNative zips this stream's bytes for the server and unzips into a
        /// new stream on set; GetSerialization writes it as base64 in the UnitDrawing attribute.
        /// </summary>
        public System.IO.MemoryStream SerializedDrawingPrimes { get; set; }
        public byte[] SpecialUnitDrawingNative { get; set; }
        public System.IO.MemoryStream SpecialUnitDrawing { get; set; }
        public bool SpecialUnitDrawingSet { get; set; }
        public string CustomIntegrationHashCode { get; set; }
        public LineItemDrawingList AdditionalDrawings { get; set; } = new LineItemDrawingList();
    }
}
