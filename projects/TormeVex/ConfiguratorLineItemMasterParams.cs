/*
 * Holds the inputs a configurator call is made with and the values it sets back, as plain settable
 * properties with no logic of their own. The copy constructor in the other part of this class
 * copies every readable, writable, non-indexed property. ConfiguratorParameterSerialization
 * carries a property's non-null value only when it is plain or its type has GetSerialization, so a
 * new property here is copied without further code.
 */
using System;

using TormeVex.Preferences;
using TormeVex.Quotation;

namespace TormeVex
{
    /// <summary>What a new or edit request hands the configurator, and what it hands back.</summary>
    public partial class ConfiguratorLineItemMasterParams
    {
        public clsLineItemMaster LineItemMaster { get; set; }
        public LineItemMasterList LineItemMasterList { get; set; }
        public clsLineItemMaster BaseLIMObjectForNewLine { get; set; }
        public PreferenceGroupList PreferenceConfiguration { get; set; }
        public clsPreferencesList UpdatedPreferences { get; set; }
        public bool UpdatePreferences { get; set; }
        public string QuickCode { get; set; }
        public IASIProgressCallback4 QuoteOpenProgressDialog { get; set; }
        public int WindowSetID { get; set; }
        public ParadigmPlus.AssessmentModes InAssessmentMode { get; set; }
        public int AssessmentNomenclatureID { get; set; }
        public bool StartWithExistingConfiguration { get; set; }
        public bool ClearDimensionsAndLocation { get; set; }
        public bool TQUsesStandardCatalog { get; set; }
        /// <summary>
        /// Guid has its own branch in FromXml because Convert.ChangeType cannot produce a Guid.
        /// </summary>
        public Guid SelectedSectionID { get; set; }
        public string SelectedSectionName { get; set; }
        public AssessmentTQSpecialColumnType SelectedSectionSpecialColumnType { get; set; }
        public bool ReadOnly { get; set; }
    }
}
