using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.TemplatesLogicCore
{
    public static partial class LookupTableHelper
    {
        /// <summary>
        /// Deletes a lookup table and logs the deletion, as a save logs its change (the BOM generator GUI's
        /// frmLookUps). The data access reads a BOM table under BillOfMaterials and deletes it under BOMLookups.
        /// </summary>
        public static void DeleteLookup(IEditorDataAccess dataAccess, PKChangeControl changeControl, int lookupID, RuleLookupUseTypes useType)
        {
            RuleLookup lookup = dataAccess.GetRuleLookupTable(useType == RuleLookupUseTypes.BOMLookups ? RuleLookupUseTypes.BillOfMaterials : useType, lookupID);
            dataAccess.DeleteRuleLookupTable(lookupID, useType);
            if (changeControl != null && lookup != null)
                SaveLookupChange(changeControl, lookup, useType, ChangeControlActions.Delete);
        }

        /// <summary>
        /// Logs the lookup's change; a BOM Generator table (BOMLookups) as a BOM lookup, as PKChangeControl's change
        /// control logs a BOM table (its BOM use type) and the BOM replace below logs it.
        /// </summary>
        private static void SaveLookupChange(PKChangeControl changeControl, RuleLookup lookup, RuleLookupUseTypes useType, ChangeControlActions action)
        {
            if (useType == RuleLookupUseTypes.BOMLookups)
                changeControl.SaveBOMLookupChange(lookup, ChangeControlObjectTypes.BOMLookup, action);
            else
                changeControl.SaveRuleLookUpChange(lookup, action);
        }
    }
}
