using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.TemplatesLogicCore
{
    public static partial class LookupTableHelper
    {
        /// <summary>
        /// Deletes a lookup table and logs the deletion, as a save logs its change (015's
        /// frmLookUps).
        /// </summary>
        public static void DeleteLookup(IEditorDataAccess dataAccess, PKChangeControl changeControl, int lookupID, RuleLookupUseTypes useType)
        {
            RuleLookup lookup = dataAccess.GetRuleLookupTable(useType, lookupID);
            dataAccess.DeleteRuleLookupTable(lookupID, useType);
            if (changeControl != null && lookup != null)
                changeControl.SaveRuleLookUpChange(lookup, ChangeControlActions.Delete);
        }
    }
}
