/*
 * Compares attribute records by value, so a HashSet built with this comparer treats records with
 * the same IDs and flag as one. An empty ID is replaced by -1 before comparing or hashing, so a
 * null ID and an ID of -1 count as the same.
 */
using System.Collections.Generic;

namespace WeltaRia
{
    public class ZALRINEXProductTypeToPKAttributeRecordComparer : EqualityComparer<ZALRINEXProductTypeToPKAttributeRecord>
    {
        /// <summary>
        /// Both arguments must be non-null, because their properties are read directly.
        /// </summary>
        public override bool Equals(ZALRINEXProductTypeToPKAttributeRecord firstAttribute, ZALRINEXProductTypeToPKAttributeRecord secondAttribute)
        {
            if (firstAttribute.BasePKProductTypeID.GetValueOrDefault(-1) == secondAttribute.BasePKProductTypeID.GetValueOrDefault(-1) &&
                firstAttribute.PKProductTypeID.GetValueOrDefault(-1) == secondAttribute.PKProductTypeID.GetValueOrDefault(-1) &&
                firstAttribute.ProductConfigurationID.GetValueOrDefault(-1) == secondAttribute.ProductConfigurationID.GetValueOrDefault(-1) &&
                firstAttribute.ShapeID.GetValueOrDefault(-1) == secondAttribute.ShapeID.GetValueOrDefault(-1) &&
                firstAttribute.ShapeIsExclusion == secondAttribute.ShapeIsExclusion)
            {
                return true;
            }
            return false;
        }

        public override int GetHashCode(ZALRINEXProductTypeToPKAttributeRecord attribute)
        {
            // Hashes the same five values that Equals compares, joined in one string, so equal
            // records always hash alike. For example, with only PKProductTypeID 5 and ShapeID 2
            // set and the flag false, the string is "-1|5|-1|2|False".
            return (attribute.BasePKProductTypeID.GetValueOrDefault(-1).ToString() + "|" +
                    attribute.PKProductTypeID.GetValueOrDefault(-1).ToString() + "|" + 
                    attribute.ProductConfigurationID.GetValueOrDefault(-1).ToString() + "|" +
                    attribute.ShapeID.GetValueOrDefault(-1).ToString() + "|" + attribute.ShapeIsExclusion.ToString()).GetHashCode();
         
        }
    }
}
