using System;
using System.Linq;

using TormeVex;
using TormeVex.PerformanceData;
using TormeVex.PKConformanceRules;
using TormeVex.Quotation;
using TormeVex.Preferences;

using WeltaRia;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// Options for creating new lines. Reset sets the defaults, and the Sync methods copy a fixed
    /// subset to and from the configurator parameters.
    /// </summary>
    public class CallConfiguratorNewParams
    {
        /// <summary>
        /// This will get filled with the new lines that are created during multi select
        /// </summary>
        public LineItemMasterList LineItemMasterList { get; set; }

        /// <summary>
        /// Used when editing a line item (not a quickstart)
        /// </summary>
        public clsLineItemMaster LineItemMaster { get; set; }

        /// <summary>
        /// Used for a special order brand window.
        /// </summary>
        public bool SpecialOrder { get; set; }

        /// <summary>
        /// Is the configurator being called to nom in a dealer quote?
        /// </summary>
        public bool IsDealerQuoteLine { get; set; }

        /// <summary>
        /// Does the user have permission to add muliple lines to quote?
        /// </summary>
        public bool AllowMultiSelect { get; set; }

        /// <summary>
        /// Used to create a line based on a quick code.
        /// </summary>
        public string QuickCode { get; set; }

        /// <summary>
        /// This will get filled if the configurator couldn't create a new line for some reason.
        /// </summary>
        public string ErrorMessage { get; set; }

        /// <summary>
        /// Use this to ignore user and group defaults and start with what's passed in.
        /// </summary>
        public bool UpdatePreferences { get; set; }

        /// <summary>
        /// The result of the key matrix before it is passed to the configurator.
        /// This is used when users and groups use different people for the key matrix.
        /// </summary>
        public PreferenceGroupList PreferenceConfiguration { get; set; }

        /// <summary>
        /// These preferences we be passed to the configurator to use as the defaults.
        /// </summary>
        public clsPreferencesList UpdatedPreferences { get; set; }

        /// <summary>
        /// Are we calling the configurator from the purchasing screen context ?
        /// </summary>
        public bool ConfiguratorCalledFromPurchaseView { get; set; } 

        /// <summary>
        /// Object which holds all of the performance data relating to the user's configurator session.
        /// </summary>
        public ConfigurationSessionPerformanceInfo ConfigurationSessionPerformanceData { get; set; }

        /// <summary>
        /// Can the user continue adding parts to the quote without doing anything else?
        /// </summary>
        public bool CanAddParts { get; set; }

        /// <summary>
        /// If the configurator type is passed in, do not choose it for the classic vs new vs assessment combination
        /// </summary>
        public ConfiguratorTypes? ParentConfiguratorType { get; set; }

        public bool ReadOnly { get; set; }

        public bool RunNomenclaturePKTest { get; set; }

        public NomenclaturePKTestResultData NomenclaturePKTestData { get; set; }

        /// <summary>
        /// Called from a LaunchWindow configuratorPoints_LaunchWindow.  Used to get a progress dialog from the autoexpert part of 
        /// the configurator.
        /// </summary>
        public TormeVex.IASIProgressCallback4 QuoteOpenProgressDialog { get; set; }

        /// <summary>
        /// Used to serialize the parameters used to launch touch quote, so we can use the same configuration information in the nomenclature window
        /// that does not use the touch quote programming point in the configurator.
        /// </summary>
        public string TouchQuoteParametersSerialized { get; set; }
        public ParadigmPlus.AssessmentModes InAssessmentMode { get; set; }
        public bool TQUsesStandardCatalog { get; set; }
        public int AssessmentNomenclatureID { get; set; }
        public bool StartWithExistingConfiguration { get; set; }
        public bool ClearDimensionsAndLocation { get; set; }
        public int WindowSetID { get; set; }

        public CallConfiguratorNewParams()
        {
            this.Reset();
        }

        /// <summary>
        /// Reset leaves ReadOnly, ConfiguratorCalledFromPurchaseView and WindowSetID unchanged.
        /// </summary>
        public void Reset()
        {
            this.AllowMultiSelect = false;
            this.ErrorMessage = string.Empty;
            this.IsDealerQuoteLine = false;
            this.LineItemMaster = null;
            this.LineItemMasterList = null;
            this.PreferenceConfiguration = null;
            this.QuickCode = string.Empty;
            this.SpecialOrder = false;
            this.UpdatePreferences = false;
            this.UpdatedPreferences = null;
            // A new object is created on every reset, so any performance data collected earlier is
            // dropped.
            this.ConfigurationSessionPerformanceData = new ConfigurationSessionPerformanceInfo();
            this.CanAddParts = false;
            this.ParentConfiguratorType = null;
            this.RunNomenclaturePKTest = false;
            this.NomenclaturePKTestData = null;
            this.QuoteOpenProgressDialog = null;
            this.TouchQuoteParametersSerialized = string.Empty;
            this.InAssessmentMode = ParadigmPlus.AssessmentModes.None;
            this.TQUsesStandardCatalog = false;
            this.AssessmentNomenclatureID = -1;
            this.StartWithExistingConfiguration = false;
            this.ClearDimensionsAndLocation = false;
        }

        /// <summary>
        /// Only the properties listed here reach the configurator; SpecialOrder, IsDealerQuoteLine,
        /// AllowMultiSelect and CanAddParts, for example, do not. A new property the configurator
        /// needs must be added both here and in SyncFromLineItemMasterParams.
        /// </summary>
        public void SyncToLineItemMasterParams(ConfiguratorLineItemMasterParams oConfigLIMParams)
        {
            //Used in the configurator and in the CallConfigurator code
            oConfigLIMParams.LineItemMaster = this.LineItemMaster;
            oConfigLIMParams.LineItemMasterList = this.LineItemMasterList;
            oConfigLIMParams.PreferenceConfiguration = this.PreferenceConfiguration;
            oConfigLIMParams.QuickCode = this.QuickCode;
            oConfigLIMParams.UpdatedPreferences = this.UpdatedPreferences;
            oConfigLIMParams.UpdatePreferences = this.UpdatePreferences;
            oConfigLIMParams.QuoteOpenProgressDialog = this.QuoteOpenProgressDialog;
            oConfigLIMParams.WindowSetID = this.WindowSetID;
            oConfigLIMParams.InAssessmentMode = this.InAssessmentMode;
            oConfigLIMParams.AssessmentNomenclatureID = this.AssessmentNomenclatureID;
            oConfigLIMParams.StartWithExistingConfiguration = this.StartWithExistingConfiguration;
            oConfigLIMParams.ClearDimensionsAndLocation = this.ClearDimensionsAndLocation;
            oConfigLIMParams.TQUsesStandardCatalog = this.TQUsesStandardCatalog;
        }

        /// <summary>
        /// This reads back the same set that SyncToLineItemMasterParams writes, so those values
        /// round-trip through the configurator.
        /// </summary>
        public void SyncFromLineItemMasterParams(ConfiguratorLineItemMasterParams oConfigLIMParams)
        {
            //Used in the configurator and in the CallConfigurator code
            this.LineItemMaster = oConfigLIMParams.LineItemMaster;
            this.LineItemMasterList = oConfigLIMParams.LineItemMasterList;
            this.PreferenceConfiguration = oConfigLIMParams.PreferenceConfiguration;
            this.QuickCode = oConfigLIMParams.QuickCode;
            this.UpdatedPreferences = oConfigLIMParams.UpdatedPreferences;
            this.UpdatePreferences = oConfigLIMParams.UpdatePreferences;
            this.QuoteOpenProgressDialog = oConfigLIMParams.QuoteOpenProgressDialog;
            this.WindowSetID = oConfigLIMParams.WindowSetID;
            this.InAssessmentMode = oConfigLIMParams.InAssessmentMode;
            this.AssessmentNomenclatureID = oConfigLIMParams.AssessmentNomenclatureID;
            this.StartWithExistingConfiguration = oConfigLIMParams.StartWithExistingConfiguration;
            this.ClearDimensionsAndLocation = oConfigLIMParams.ClearDimensionsAndLocation;
            this.TQUsesStandardCatalog = oConfigLIMParams.TQUsesStandardCatalog;
        }
    }
}
