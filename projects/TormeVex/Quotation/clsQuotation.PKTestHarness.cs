using System.Collections.Generic;
using System.Linq;
using TormeVex.NameValue;

namespace TormeVex.Quotation
{
    public partial class clsQuotation
    {
        /// <summary>The brands of the quote's lines, each once, in line order.</summary>
        public List<int> BrandIDs
        {
            get { return LineItemMasters.Cast<clsLineItemMaster>().Select(line => line.BrandID).Distinct().ToList(); }
        }

        /// <summary>The line's place in the quote; -1 when the quote does not hold it.</summary>
        public int FindLineItemMasterIndex(clsLineItemMaster lineItemMaster)
        {
            return LineItemMasters.IndexOf(lineItemMaster);
        }

        /// <summary>The customer list price codes the quote's lines are priced with (the client's, when it uses them).</summary>
        public DiscountCodeList CustomerListPriceCodePreferences { get; set; } = new DiscountCodeList();

        /// <summary>The discount codes the quote's lines are priced with.</summary>
        public DiscountCodeList DiscountCodePreferences { get; set; } = new DiscountCodeList();

        /// <summary>
        /// The quote's line PK attributes again from its lines: each extra field that a line item (at any depth)
        /// names, once, with the total quantity of the lines that name it.
        /// </summary>
        public void UpdateLinePKAttributes()
        {
            var totals = new Dictionary<string, double>();
            var names = new List<string>();
            foreach (clsLineItemMaster line in LineItemMasters)
            {
                foreach (string name in line.GetAllLineItems().SelectMany(item => item.ExtraDataClass.ExtraFields.Cast<clsNameValue>()).Select(nv => nv.Name).Distinct())
                {
                    if (!totals.ContainsKey(name))
                    {
                        names.Add(name);
                        totals[name] = 0;
                    }
                    totals[name] += line.Quantity;
                }
            }
            LinePKAttributes = new clsNameValueList();
            foreach (string name in names)
                LinePKAttributes.Add(new clsNameValue(name, totals[name].ToString()));
        }
    }
}
