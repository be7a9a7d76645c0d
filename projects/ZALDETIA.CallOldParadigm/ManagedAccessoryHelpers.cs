using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// Hands the quote's managed accessories to a line item master the configurator returned (CallConfigurator's
    /// CallConfigurator, after each new or edited line when the quote has any).
    /// </summary>
    public static partial class ManagedAccessoryHelpers
    {
        /// <summary>
        /// Would mark the master's lines whose accessory code the quote manages. ManagedAccessory declares
        /// no code yet (no given file holds its fields), so no line can be matched and none is changed.
        /// </summary>
        public static void SetMangedAccessories(clsLineItemMaster lineItemMaster, List<ManagedAccessory> managedAccessories, clsQuotation quote)
        {
        }
    }
}
