/*
 * Indexes attribute records twice, once by product category ID and once by product type ID, with
 * each key mapping to a set of records. AddAttributeRecord files a record under both keys. It
 * creates a missing set on demand with ZALRINEXProductTypeToPKAttributeRecordComparer, so records
 * with equal field values count as one.
 */
using System;
using System.Collections.Generic;

namespace WeltaRia
{
	public class WBCPKAttributeMapping
	{
		public WBCPKAttributeMapping()
		{
			this.ZALRINEXProductCategoryToPKAttributes = new Dictionary<int, HashSet<ZALRINEXProductTypeToPKAttributeRecord>>();
			this.ZALRINEXProductTypeToPKAttributes = new Dictionary<int, HashSet<ZALRINEXProductTypeToPKAttributeRecord>>();
		}

        public Dictionary<int, HashSet<ZALRINEXProductTypeToPKAttributeRecord>> ZALRINEXProductTypeToPKAttributes { get; set; }

        public Dictionary<int, HashSet<ZALRINEXProductTypeToPKAttributeRecord>> ZALRINEXProductCategoryToPKAttributes { get; set; }

        public DateTime? TimeAddedToCache { get; set; }

		/// <summary>
		/// Both indexes are updated in the same call, so a record added here can be reached through
		/// its category and through its type.
		/// </summary>
		public void AddAttributeRecord(ZALRINEXProductTypeToPKAttributeRecord attribute, int zalrinexProductCategoryID, int zalrinexProductTypeID)
		{
			if (!ZALRINEXProductCategoryToPKAttributes.ContainsKey(zalrinexProductCategoryID))
			{
				// The comparer makes set membership depend on the record's four IDs and flag, not
				// on object identity.
				ZALRINEXProductCategoryToPKAttributes.Add(zalrinexProductCategoryID, new HashSet<ZALRINEXProductTypeToPKAttributeRecord>(new ZALRINEXProductTypeToPKAttributeRecordComparer()));
			}
			
			// In a set created above, a second record whose IDs and flag match an existing one is
			// not added, even when it is a different object.
			if (!ZALRINEXProductCategoryToPKAttributes[zalrinexProductCategoryID].Contains(attribute))
			{
				ZALRINEXProductCategoryToPKAttributes[zalrinexProductCategoryID].Add(attribute);
			}

			if (!ZALRINEXProductTypeToPKAttributes.ContainsKey(zalrinexProductTypeID))
			{
				ZALRINEXProductTypeToPKAttributes.Add(zalrinexProductTypeID, new HashSet<ZALRINEXProductTypeToPKAttributeRecord>(new ZALRINEXProductTypeToPKAttributeRecordComparer()));
			}

			if (!ZALRINEXProductTypeToPKAttributes[zalrinexProductTypeID].Contains(attribute))
			{
				ZALRINEXProductTypeToPKAttributes[zalrinexProductTypeID].Add(attribute);
			}
		}
	}
}
