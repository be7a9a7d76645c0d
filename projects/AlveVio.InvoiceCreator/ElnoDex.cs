/*
 * Extends the base invoice creator with extra per-line custom fields and a header value, and
 * filters which line item masters get packaged. Setup runs the base setup first, then copies an
 * ERP number from the quote header XML into HeadField20. Each line item adds one list of
 * currency-formatted saved amounts to CustomFields, with one extra entry per grouped price
 * modifier when grouping applies. PackageQuote works on a clone, drops masters whose first line
 * item has ExtraFields[6] other than "1", and packages the unfiltered quote if nothing remains.
 */
using System;
using System.Collections.Generic;
using TormeVex.Quotation;
using TormeVex.NameValue;
using ZALDETIA.ApplicationConfiguration;
using System.IO;
using System.Xml;
using TormeVex.XmlParadigm;
using ZALDETIA.IDataAccess;
using TormeVex.SQLQuery;
using ZALDETIA.User;


namespace AlveVio.InvoiceCreator
{
    public class ElnoDex : WeltaRia.BaseInvoiceCreator
    {
        public override void SetupInvoiceCreator(clsQuotation QuoteData, ZALDETIA.User.clsUser oUser, ZALDETIA.IDataAccess.IDataAccess oDA)
        {
            base.SetupInvoiceCreator(QuoteData, oUser, oDA);
            SetAlveVioExtraHeaderData(QuoteData);
        }

        protected override void SetupLineItem(clsQuotation QuoteData, clsLineItemMaster oLIM, clsLineItem oLI)
        {
            base.SetupLineItem(QuoteData, oLIM, oLI);

            clsNameValueList customFields = new clsNameValueList();

            clsNameValue amountSaved = new clsNameValue();
            amountSaved.Name = "TheDollarAmountSavedForTheLineItem";
            // The "C" format follows the current culture's currency rules.
            amountSaved.Value = oLI.Discounts.TotalAmount.ToString("C");
            customFields.Add(amountSaved);

            bool UseGroupers = false;

            // An overridden dealer price or discount turns grouping off, whatever the
            // configuration says.
            if (oLI.OverrideDealerPrice || oLI.OverrideDealerDiscount)
            {
                UseGroupers = false;
            }
            else if (m_oAppConfig != null)
            {
                // When configuration is present its setting decides; the modifier scan below runs
                // only without it.
                UseGroupers = m_oAppConfig.GroupPriceModsDiscounts;
            }
            else
            {
                // Grouping is enabled as soon as any price modifier has a non-empty Grouper, and
                // the loop stops there.
                for (int i = 0; !UseGroupers && i < PriceMods.Count; i++)
                {
                    clsNameValueVisible mod = PriceMods[i];
                    UseGroupers = mod.Grouper != null && mod.Grouper.Length > 0;
                }
            }

            Dictionary<string, ModGroup> _Groups = null;
            if (UseGroupers)
            {
                clsNameValueVisible UnMatchedModifier = null;
                _Groups = ModGroup.Split(PriceMods, DiscountMods, out UnMatchedModifier);

                foreach (clsNameValueVisible PriceMod in PriceMods)
                {
                    // Price modifiers without a group entry get no saved-amount field.
                    if (!_Groups.ContainsKey(PriceMod.Name))
                    {
                        continue;
                    }

                    ModGroup _ModGroup = _Groups[PriceMod.Name];

                    clsNameValue thePriceModAmountSaved = new clsNameValue();
                    thePriceModAmountSaved.Name = "TheDollarAmountSavedFor" + PriceMod.Name;
                    thePriceModAmountSaved.Value = _ModGroup.GetDiscountAmount(PriceMod).ToString("C");

                    customFields.Add(thePriceModAmountSaved);
                }
            }


            // Each call appends one list, so CustomFields holds one entry per line item, in the
            // order SetupLineItem is called.
            if (CustomFields == null)
                CustomFields = new clsNameValueLists();

            CustomFields.Add(customFields);
        }

        private void SetAlveVioExtraHeaderData(clsQuotation QuoteData)
        {
            string strXML = QuoteData.QuoteHeader.QuoteHeaderXML;
            XmlDocument xmldoc = new XmlDocument();
            // LoadXml throws an XmlException if the header XML is malformed.
            xmldoc.LoadXml(strXML);


            XmlNode Erp = xmldoc.DocumentElement.SelectSingleNode("QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/ERPNumber");

            // If the node is absent, HeadField20 keeps whatever value it already had.
            if (Erp != null)
                HeadField20 = Erp.InnerText;
        }

        public override void PackageQuote(string Path, clsQuotation QuoteData, clsUser User, IDataAccess DA, ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration oConfig)
        {
            // Removals happen on the clone so the caller's quote keeps all its masters.
            clsQuotation packageThisQuote = QuoteData.SmartClone();

            // Iterating backwards lets RemoveAt run without shifting indices that have not been
            // visited yet.
            for (int i = packageThisQuote.LineItemMasters.Count - 1; i >= 0; i--)
            {
                // Masters that are null, have no line items, or have a null first item are never
                // removed.
                if (packageThisQuote.LineItemMasters[i] != null &&
                    packageThisQuote.LineItemMasters[i].LineItems.Count > 0 && packageThisQuote.LineItemMasters[i].LineItems[0] != null &&
                    !"1".Equals(packageThisQuote.LineItemMasters[i].LineItems[0].ExtraFields[6]))
                {
                    packageThisQuote.LineItemMasters.RemoveAt(i);
                }
            }
            // If every master was removed, the original unfiltered quote is packaged instead.
            if (packageThisQuote.LineItemMasters.Count == 0)
            {
                packageThisQuote = QuoteData;
            }
            base.PackageQuote(Path, packageThisQuote, User, DA, oConfig);
        }
    }
}
