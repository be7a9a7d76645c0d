using System;
using System.Collections.Generic;
using System.Linq;

using TormeVex;
using TormeVex.Brands;
using TormeVex.PKConformanceRules;
using TormeVex.Quotation;
using WeltaRia.WebCommon;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// Options for updating a line to the latest PK. It has no Sync methods.
    /// </summary>
    public class CallConfiguratorUpdatePKToLatestParams
    {
        /// <summary>
        /// Used when editing a line item (not a quickstart)
        /// </summary>
        public clsLineItemMaster LineItemMaster { get; set; }

        /// <summary>
        /// Keep the prices when doing the upgrade prices.
        /// </summary>
        public bool KeepPrices { get; set; }

        /// <summary>
        /// Keep the customer prices when doing the upgrade prices.
        /// </summary>
        public bool KeepCustomerPrices { get; set; }

        /// <summary>
        /// When this is true, the configurator will ignore PK changes that were made in quotes after
        /// the last_modified date of the quote. Generally, this means that the configurator can only
        /// update a quote when a new PK version has been checked in. Updates for stockunit changes are
        /// not safe for this yet.
        /// </summary>
        public bool IgnoreChangedPKData { get; set; }

        /// <summary>
        /// The Changes xml that is passed to the configurator.
        /// </summary>
        public string ChangesXml { get; set; }

        /// <summary>
        /// When this is true, the configurator will only update pricing for quotes made using the same configurator
        /// type. This prevents cross brand scenarios where an edit could break the line.
        /// </summary>
        public bool IgnoreOtherConfigTypes { get; set; }

        /// <summary>
        /// When a PK conversion is done as the result of a StockUnit PK change or a Brand conversion, the new 
        /// line created will have an increment minor line number passed in. This variable holds this line number. 
        /// Note, this new line number is intended as a short term measure. It saves the customer users from having 
        /// to drop a stockunit just to get it behind all others. In the near future, stock units will have their own 
        /// sort placement and this feature will be retired.
        /// </summary>
        public int OverriddenMinorLineNumber { get; set; }

        /// <summary>
        /// When a brand transformation is done, this info is the source of the transforms used.
        /// </summary>
        public TransformationPKInfoList TransformationPKInfoList { get; set; }

        public PKConformanceRuleList ConformanceRulesToRun { get; set; }

        /// <summary>
        /// If the configurator type is passed in, do not choose it for the classic vs new vs assessment combination
        /// </summary>
        public ConfiguratorTypes? ParentConfiguratorType { get; set; }

        public PKConformanceRuleList ConformanceRuleResults { get; set; }

        public bool ForCopy { get; set; }

        public bool RunNomenclaturePKTest { get; set; }

        public string SerializedNomenclaturePKTestData { get; set; }

        public bool CalculateQASnapshot { get; set; }
        public string OutputQASnapshotSerialized { get; set; }
        public string InputQASnapshotSerialized { get; set; }
        public HashSet<PKTestingQAError> OutputQADifferences { get; set; }
        public CPBrandList AvailableBrands { get; set; }
        public TormeVex.ClientInformationPassedToConfigurator ClientInfoPassedToConfigurator { get; set; }
        /// <summary>
        /// These are the same types that SetupConfiguratorPKVendorClientInfo takes; that method
        /// loads either one from the database when it is given null.
        /// </summary>
        public PKVendorList ActivePKVendors { get; set; }
        public Dictionary<int, Guid> PKVendorClientMapping { get; set; }
        public bool AnswerUnansweredQuestions { get; set; }

        public CallConfiguratorUpdatePKToLatestParams()
        {
            this.Reset();
        }

        /// <summary>
        /// Reset leaves PKVendorClientMapping and ForCopy unchanged.
        /// </summary>
        public void Reset()
        {
            this.LineItemMaster = null;
            this.KeepCustomerPrices = false;
            this.KeepPrices = false;
            this.ChangesXml = string.Empty;
            this.IgnoreChangedPKData = false;
            this.IgnoreOtherConfigTypes = false;
            // The value stays -1 unless a conversion supplies a line number.
            this.OverriddenMinorLineNumber = -1;
            this.TransformationPKInfoList = null;
            // Both rule lists start empty rather than null, so callers can add to them without a
            // check.
            this.ConformanceRulesToRun = new PKConformanceRuleList();
            this.ConformanceRuleResults = new PKConformanceRuleList();
            this.ParentConfiguratorType = null;
            this.RunNomenclaturePKTest = false;
            this.SerializedNomenclaturePKTestData = null;
            this.CalculateQASnapshot = false;
            this.OutputQASnapshotSerialized = string.Empty;
            this.InputQASnapshotSerialized = string.Empty;
            this.OutputQADifferences = null;
            this.AvailableBrands = null;
            this.ClientInfoPassedToConfigurator = null;
            this.ActivePKVendors = null;
            this.AnswerUnansweredQuestions = false;
        }
    }
}
