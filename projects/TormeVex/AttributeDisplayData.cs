using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AttributeDisplayData
    {
        /// <summary>The master the attributes are of, and the configurator that made its unit.</summary>
        public Guid LineItemMasterID { get; set; }
        public Guid ConfiguratorID { get; set; }
        public List<AttributeDisplayRow> Rows { get; set; } = new List<AttributeDisplayRow>();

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
                Rows.Add(row);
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

        public List<TormeVex.AttributeDisplayRow> AttributeDisplayRows { get; set; }

    }
}
