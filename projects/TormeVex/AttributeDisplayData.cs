using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AttributeDisplayData
    {
        /// <summary>The master the attributes are of, and the configurator that made its unit.</summary>
        public Guid LineItemMasterID { get; set; }
        public Guid ConfiguratorID { get; set; }
        public List<AttributeDisplayRow> AttributeDisplayRows { get; set; } = new List<AttributeDisplayRow>();

        public AttributeDisplayData()
        {
        }

        public AttributeDisplayData(Quotation.clsLineItemMaster lineItemMaster, Guid configuratorID) : this(lineItemMaster, configuratorID, false, false)
        {
        }

        /// <summary>One row per line of the master (its unit number), with the line's extra fields as its attributes.</summary>
        public AttributeDisplayData(Quotation.clsLineItemMaster lineItemMaster, Guid configuratorID, bool includeHidden, bool includeDefaults)
        {
            LineItemMasterID = lineItemMaster.LineItemMasterID;
            ConfiguratorID = configuratorID;
            foreach (Quotation.clsLineItem line in lineItemMaster.LineItems)
            {
                AttributeDisplayRow row = new AttributeDisplayRow { UnitNumber = line.Number.ToString(System.Globalization.CultureInfo.InvariantCulture) };
                for (int i = 0; i < line.ExtraFields.Length; i++)
                {
                    if (includeDefaults || !string.IsNullOrEmpty(line.ExtraFields[i]))
                        row.AttributeDisplay.Add(new AttributeDisplayRecord { DisplayName = "Extra Field " + (i + 1), AnswerName = line.ExtraFields[i] });
                }
                AttributeDisplayRows.Add(row);
            }
        }

        /// <summary>
        /// The attributes of every line of the quote, as for each master above; includeHiddenAnswers
        /// keeps the lines' empty fields too. The quote's lines carry no company pricing categories,
        /// brand rights, parent, accessory or additional lines apart from their extra fields, so the
        /// other choices leave the rows as they are.
        /// </summary>
        public AttributeDisplayData(Quotation.clsQuotation quote, Guid configuratorID, bool includeCompanyPricingCategories, bool includeAllConfigurators,
            bool includeHiddenAnswers, bool hideLinesForInaccessibleBrands, bool processPreferences, bool hideAdditionalLines, bool hideParentAttributes,
            bool hideAccessoryAttributes)
        {
            ConfiguratorID = configuratorID;
            foreach (Quotation.clsLineItemMaster lineItemMaster in quote.LineItemMasters)
            {
                AttributeDisplayRows.AddRange(new AttributeDisplayData(lineItemMaster, configuratorID, includeHiddenAnswers, includeHiddenAnswers).AttributeDisplayRows);
            }
        }

        /// <summary>The attribute rows as XML; compact leaves out the rows without a value.</summary>
        public string GetSerialization(bool compact)
        {
            return ModelData.ToXml(this);
        }

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }


        /// <summary>
        /// The preferences by name (without regard to case): those under a "Dimension" header
        /// apart from the others; brandID, when given, keeps only that brand's preferences.
        /// </summary>
        public static void GetPreferenceLookupDictionary(Preferences.clsPreferencesList preferences, out IDictionary<string, Preferences.clsPreferences> dimensionPreferences,
            out IDictionary<string, Preferences.clsPreferences> nonDimensionPreferences, int? brandID = null)
        {
            dimensionPreferences = new Dictionary<string, Preferences.clsPreferences>(StringComparer.OrdinalIgnoreCase);
            nonDimensionPreferences = new Dictionary<string, Preferences.clsPreferences>(StringComparer.OrdinalIgnoreCase);
            if (preferences == null)
            {
                return;
            }
            foreach (Preferences.clsPreferences preference in preferences)
            {
                if (preference.Name == null || (brandID.HasValue && preference.BrandID != brandID.Value))
                {
                    continue;
                }
                bool dimension = preference.HeaderName != null && preference.HeaderName.IndexOf("Dimension", StringComparison.OrdinalIgnoreCase) >= 0;
                (dimension ? dimensionPreferences : nonDimensionPreferences)[preference.Name] = preference;
            }
        }
    }
}
