using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.TemplatesLogicCore
{
    public static partial class LookupTableHelper
    {
        /// <summary>
        /// Whether saving the edited lookup leaves the rule scripts that read it to be updated (the BOM generator GUI's
        /// range tables): its stored table, the one handed or else the one the data access reads by the
        /// lookup's ID, reads another dimension or lookup type. A table not stored yet needs none.
        /// The data access reads a BOM table under BillOfMaterials and saves it under BOMLookups.
        /// </summary>
        public static bool EditRequiresScriptChanges(RuleLookup lookup, RuleLookup storedLookup, IEditorDataAccess dataAccess)
        {
            if (storedLookup == null && lookup.ID > 0)
                storedLookup = dataAccess.GetRuleLookupTable(lookup.UseType == RuleLookupUseTypes.BOMLookups ? RuleLookupUseTypes.BillOfMaterials : lookup.UseType, lookup.ID);
            return storedLookup != null
                && (storedLookup.MainDimensionID != lookup.MainDimensionID || storedLookup.BOMLookupType != lookup.BOMLookupType);
        }
    }
}
