/*
 * Holds the settings that govern adding, editing, copying and deleting a quote's lines, and fills
 * them from configuration attributes. ProcessUpdatePKSetting takes one attribute's name, its raw
 * text and its flag reading, sets the matching property, and hands any name it does not match to
 * ProcessInvoicingSetting. The setters are private, so only this parsing changes the values, and a
 * later attribute with the same name overwrites an earlier one.
 */
namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings ZALDETIA.UpdatePK's EditItemShared reads when it adds, edits, copies and deletes lines.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>
        /// Each flag below is set from bValue, not from the raw text, so its value follows however
        /// the caller read that text as a flag.
        /// </summary>
        public bool AllowIncrementalInsert { get; private set; }
        public bool AllowReturnsOnServiceOrders { get; private set; }
        public bool DisallowCustomerMarkupForManualLines { get; private set; }
        public bool DiscountUserEnteredParts { get; private set; }
        public bool DisplayCommentOnMaster { get; private set; }
        public bool EnableCustomProcessWF { get; private set; }
        public bool EnableLineItemZeroQtyCancel { get; private set; }
        public bool EnforceLineItemDates { get; private set; }
        public bool GenerateWorkflowTasksForLineItemChildLines { get; private set; }
        public bool PromptForCancelFeeIfPastLRD { get; private set; }
        public bool RequirePriceBookBeforeNewLine { get; private set; }
        public bool ResetNumberAfterDelete { get; private set; }
        public bool SpecialOrderQuotes { get; private set; }
        public bool UseCustomerListPrice { get; private set; }
        public bool UseDynamicSpecialOrderStatus { get; private set; }
        public bool ViewPendingCustomData { get; private set; }

        /// <summary>The special-order screens' assembly and classes, loaded in place of the built-in ones when set.</summary>
        public string SpecialOrderAssembly { get; private set; } = string.Empty;
        public string SpecialOrderClass { get; private set; } = string.Empty;
        public string SpecialOrderReadOnlyClass { get; private set; } = string.Empty;

        /// <summary>The most lines a quote may hold; -1: no limit.</summary>
        public int MaximumLineItemMastersPerQuote { get; private set; } = -1;

        /// <summary>
        /// sValue is the attribute's text and bValue its flag reading; each case uses the one that
        /// fits its setting.
        /// </summary>
        private void ProcessUpdatePKSetting(string Name, string sValue, bool bValue)
        {
            switch (Name)
            {
                // Enum.Parse ignores case here, but text naming no NoteStructureVersion member
                // throws instead of keeping the previous value.
                case "NoteStructure": NoteStructure = (TormeVex.NoteStructureVersion)System.Enum.Parse(typeof(TormeVex.NoteStructureVersion), sValue, true); break;
                case "AllowIncrementalInsert": AllowIncrementalInsert = bValue; break;
                case "AllowReturnsOnServiceOrders": AllowReturnsOnServiceOrders = bValue; break;
                case "DisallowCustomerMarkupForManualLines": DisallowCustomerMarkupForManualLines = bValue; break;
                case "DiscountUserEnteredParts": DiscountUserEnteredParts = bValue; break;
                case "DisplayCommentOnMaster": DisplayCommentOnMaster = bValue; break;
                case "EnableCustomProcessWF": EnableCustomProcessWF = bValue; break;
                case "EnableLineItemZeroQtyCancel": EnableLineItemZeroQtyCancel = bValue; break;
                case "EnforceLineItemDates": EnforceLineItemDates = bValue; break;
                case "GenerateWorkflowTasksForLineItemChildLines": GenerateWorkflowTasksForLineItemChildLines = bValue; break;
                case "PromptForCancelFeeIfPastLRD": PromptForCancelFeeIfPastLRD = bValue; break;
                case "RequirePriceBookBeforeNewLine": RequirePriceBookBeforeNewLine = bValue; break;
                case "ResetNumberAfterDelete": ResetNumberAfterDelete = bValue; break;
                case "SpecialOrderQuotes": SpecialOrderQuotes = bValue; break;
                case "UseCustomerListPrice": UseCustomerListPrice = bValue; break;
                case "UseDynamicSpecialOrderStatus": UseDynamicSpecialOrderStatus = bValue; break;
                case "ViewPendingCustomData": ViewPendingCustomData = bValue; break;
                // Text settings are stored as given, so an empty attribute clears a value that an
                // earlier file set.
                case "SpecialOrderAssembly": SpecialOrderAssembly = sValue; break;
                case "SpecialOrderClass": SpecialOrderClass = sValue; break;
                case "SpecialOrderReadOnlyClass": SpecialOrderReadOnlyClass = sValue; break;
                // A limit that does not parse, such as "ten" or "", leaves the previous value in
                // place (-1, no limit, if nothing set it), while "0" is stored as 0.
                case "MaximumLineItemMastersPerQuote":
                    int iValue;
                    if (int.TryParse(sValue, out iValue))
                        MaximumLineItemMastersPerQuote = iValue;
                    break;
                // Names not matched here are passed on together with both the text and the flag,
                // so the next reader can choose between them in the same way.
                default: ProcessInvoicingSetting(Name, sValue, bValue); break;
            }
        }
    }
}
