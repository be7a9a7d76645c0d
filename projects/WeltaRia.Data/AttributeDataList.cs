using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace WeltaRia.Data
{
    /// <summary>
    /// The rows a RaptorDB attribute store keeps under one key (the editor's RaptorAttributeTableUtils
    /// writes them, RaptorDataAccessStatic reads them), stored as a count and then each row's
    /// effective date (ticks) and value.
    /// </summary>
    public class AttributeDataList : List<AttributeData>
    {
        public static int CompareByDate(AttributeData x, AttributeData y)
        {
            return x.EffectiveDate.CompareTo(y.EffectiveDate);
        }

        public bool ContainsValues(DateTime effectiveDate, string value)
        {
            return this.Any(oAttribute => oAttribute.EffectiveDate == effectiveDate && oAttribute.Value == value);
        }

        /// <summary>The row in force on the date: the latest effective on or before it; null when none is.</summary>
        public AttributeData GetEffective(DateTime effectiveDate)
        {
            return this.Where(oAttribute => oAttribute.EffectiveDate <= effectiveDate).OrderBy(oAttribute => oAttribute.EffectiveDate).LastOrDefault();
        }

        public byte[] GetBinarySerialization()
        {
            using (MemoryStream oStream = new MemoryStream())
            using (BinaryWriter oWriter = new BinaryWriter(oStream))
            {
                oWriter.Write(Count);
                foreach (AttributeData oAttribute in this)
                {
                    oWriter.Write(oAttribute.EffectiveDate.Ticks);
                    oWriter.Write(oAttribute.Value);
                }
                oWriter.Flush();
                return oStream.ToArray();
            }
        }

        /// <summary>Adds the rows of a stored value; no value (a key the store lacks) adds none.</summary>
        public void LoadBinarySerialization(byte[] data)
        {
            if (data == null)
            {
                return;
            }
            using (BinaryReader oReader = new BinaryReader(new MemoryStream(data)))
            {
                int iCount = oReader.ReadInt32();
                for (int i = 0; i < iCount; i++)
                {
                    Add(new AttributeData { EffectiveDate = new DateTime(oReader.ReadInt64()), Value = oReader.ReadString() });
                }
            }
        }
    }
}
