using System;
using System.Linq;

using TormeVex;
using TormeVex.PerformanceData;
using TormeVex.Quotation;
using TormeVex.Preferences;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// Options for editing a line. Reset sets the defaults, and the Sync methods copy a fixed
    /// subset to and from the configurator parameters.
    /// </summary>
    public class CallConfiguratorEditParams
    {
        /// <summary>
        /// Used when editing a line item (not a quickstart)
        /// </summary>
        public clsLineItemMaster LineItemMaster { get; set; }

        /// <summary>
        /// Used when changing brand
        /// </summary>
        public ConfiguratorStruct OverrideConfiguratorStruct;

        /// <summary>
        /// Keep the prices when brand is changed.
        /// </summary>
        public bool KeepPrices { get; set; }

        /// <summary>
        /// This parameter disables the edit mode, but allows the user to change the item's tag.
        /// </summary>
        public bool ReadOnly { get; set; }

        /// <summary>
        /// This parameter disables the mull type.
        /// </summary>
        public bool LockMullType { get; set; }

        /// <summary>
        /// Keep the customer prices when brand is changed.
        /// </summary>
        public bool KeepCustomerPrices { get; set; }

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
        /// Called from the Brand Manager to allow the copy line programming point to end up creating 
        /// more than one line
        /// </summary>
        public bool AllowMultiSelect { get; set; }

        /// <summary>
        /// This parameter allows the user to change the brand of a line after it has been created.
        /// </summary>
        public bool AllowChangeBrandOnEdit { get; set; }

        /// <summary>
        /// The almost edited lines (after changing from a single PK line to multi PK)
        /// </summary>
        public LineItemMasterList AdditionalLines { get; set; }

        /// <summary>
        /// used when splitting lines passes in what should be the base line instead of LineItemMaster
        /// </summary>
        public clsLineItemMaster BaseLIMObjectForNewLine { get; set; }

        /// <summary>
        /// If the configurator type is passed in, do not choose it for the classic vs new vs assessment combination
        /// </summary>
        public ConfiguratorTypes? ParentConfiguratorType { get; set; }

        public bool RunNomenclaturePKTest { get; set; }

        public NomenclaturePKTestResultData NomenclaturePKTestData { get; set; }

        /// <summary>
        /// If there are multi-part lines that are being updated from the task pane and the "visible" (selected) line
        /// is also being updated, this is the ID of the section within that line that was originally selected (e.g. 
        /// 1.1 instead of 1.2)
        /// </summary>
        public Guid SelectedSectionID;

        /// <summary>
        /// If there are multi-part lines that are being updated from the task pane and the "visible" (selected) line
        /// is also being updated, this is the name of the section within that line that was originally selected (e.g. 
        /// Frame/Mull 1 instead of Unit 2)
        /// </summary>
        public string SelectedSectionName;

        /// <summary>
        /// If there are multi-part lines that are being updated from the task pane and the "visible" (selected) line
        /// is also being updated, this is the special column type of the section within that line that was originally 
        /// selected (e.g. 1.1 instead of 1.2)
        /// </summary>
        public AssessmentTQSpecialColumnType SelectedSectionSpecialColumnType;

        public ParadigmPlus.AssessmentModes InAssessmentMode;

        public CallConfiguratorEditParams()
        {
            this.Reset();
        }

        /// <summary>
        /// Reset leaves OverrideConfiguratorStruct and ConfiguratorCalledFromPurchaseView
        /// unchanged.
        /// </summary>
        public void Reset()
        {
            this.KeepCustomerPrices = false;
            this.KeepPrices = false;
            this.LineItemMaster = null;
            this.LockMullType = false;
            this.PreferenceConfiguration = null;
            this.ReadOnly = false;
            this.UpdatePreferences = false;
            this.UpdatedPreferences = null;
            this.ConfigurationSessionPerformanceData = new ConfigurationSessionPerformanceInfo();
            this.AllowMultiSelect = false;
            this.AdditionalLines = null;
            this.BaseLIMObjectForNewLine = null;
            this.AllowChangeBrandOnEdit = false;
            this.ParentConfiguratorType = null;
            this.RunNomenclaturePKTest = false;
            this.NomenclaturePKTestData = null;
            // These defaults apply when no section of a multi-part line was originally selected.
            this.SelectedSectionID = Guid.Empty;
            this.SelectedSectionName = string.Empty;
            this.SelectedSectionSpecialColumnType = AssessmentTQSpecialColumnType.None;
            this.InAssessmentMode = ParadigmPlus.AssessmentModes.None;
        }

        /// <summary>
        /// KeepPrices, KeepCustomerPrices, LockMullType, AllowMultiSelect and
        /// AllowChangeBrandOnEdit are not copied; BaseLIMObjectForNewLine and ReadOnly are.
        /// </summary>
        public void SyncToLineItemMasterParams(ConfiguratorLineItemMasterParams oConfigLIMParams)
        {
            //Used in the configurator and in the CallConfigurator code
            oConfigLIMParams.LineItemMaster = this.LineItemMaster;
            oConfigLIMParams.PreferenceConfiguration = this.PreferenceConfiguration;
            oConfigLIMParams.BaseLIMObjectForNewLine = this.BaseLIMObjectForNewLine;
            oConfigLIMParams.UpdatedPreferences = this.UpdatedPreferences;
            oConfigLIMParams.UpdatePreferences = this.UpdatePreferences;
            oConfigLIMParams.SelectedSectionID = this.SelectedSectionID;
            oConfigLIMParams.SelectedSectionName = this.SelectedSectionName;
            oConfigLIMParams.SelectedSectionSpecialColumnType = this.SelectedSectionSpecialColumnType;
            oConfigLIMParams.InAssessmentMode = this.InAssessmentMode;
            oConfigLIMParams.ReadOnly = this.ReadOnly;
        }

        /// <summary>
        /// This does not mirror SyncToLineItemMasterParams: BaseLIMObjectForNewLine and ReadOnly
        /// are not read back, and AdditionalLines comes from the configurator's LineItemMasterList.
        /// </summary>
        public void SyncFromLineItemMasterParams(ConfiguratorLineItemMasterParams oConfigLIMParams)
        {
            //Used in the configurator and in the CallConfigurator code
            this.LineItemMaster = oConfigLIMParams.LineItemMaster;
            this.PreferenceConfiguration = oConfigLIMParams.PreferenceConfiguration;
            this.UpdatedPreferences = oConfigLIMParams.UpdatedPreferences;
            this.UpdatePreferences = oConfigLIMParams.UpdatePreferences;
            this.AdditionalLines = oConfigLIMParams.LineItemMasterList;
            this.SelectedSectionID = oConfigLIMParams.SelectedSectionID;
            this.SelectedSectionName = oConfigLIMParams.SelectedSectionName;
            this.SelectedSectionSpecialColumnType = oConfigLIMParams.SelectedSectionSpecialColumnType;
            this.InAssessmentMode = oConfigLIMParams.InAssessmentMode;
        }
    }
}
