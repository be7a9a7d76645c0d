using System;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.Data;

namespace WeltaRia.DECGraphic
{
    public partial interface IConfigurationDEC
    {
        /// <summary>Whether the user accepted the dialog (null while it was never shown).</summary>
        bool? FormWasAccepted { get; }
    }

    public partial class CombinedProductSelectionAndDECConfiguration
    {
        // What the configurator hands the dialogs.
        public LineItemMasterList LinesToBuild { get; set; }

        // A change to a similar product: the groups, the search results and what failed.
        public AWindowGroup ChangeProductNomenclatureWindowGroup { get; set; }
        public AWindowGroup ChangeProductOriginalWindowGroup { get; set; }
        public NomenclatureSearchResultList ChangeProductSearchResults { get; set; }
        public AWindowset ChangeProductWindowset { get; set; }
        public int ChangeProductTargetBrandID { get; set; }
    }
}
