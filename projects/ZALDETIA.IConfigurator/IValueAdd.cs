using System;
using System.Collections.Generic;
using TormeVex.Quotation;

namespace WeltaRia
{
    /// <summary>
    /// A value-add configurator: it configures the value-add items of a parent line, or, in global mode,
    /// of every line of a quote. No configurator in the tree implements it; the callers cast to it.
    /// </summary>
    public interface IValueAdd
    {
        /// <summary>The parent line item, as its serialization.</summary>
        string ParentLineItemSerial { set; }

        /// <summary>Lets the user choose value-add items for the quote's lines; the choice of each line by its ID.</summary>
        Dictionary<Guid, string> OpenValueAddConfiguratorInGlobalMode(clsQuotation quote);

        /// <summary>The value-add line items of a line for the choice made for it in global mode.</summary>
        List<clsLineItem> GetValueAddLineItemsFromGlobalMode(clsLineItemMaster lineItemMaster, string choice);
    }
}
