using System;
using System.Collections.Generic;
using System.Reflection;

namespace ZALDETIA.EDMLCore
{
    /// <summary>The values of an EDML type enum with the names they are shown under.</summary>
    public static class EnumHelper
    {
        /// <summary>
        /// Each value of the enum and its EnumDescription (its name where it has none); with
        /// DescribedOnly, the values without a description (NotSpecified) are left out.
        /// </summary>
        public static List<KeyValuePair<Enum, string>> ToList(Type EnumType, bool DescribedOnly)
        {
            List<KeyValuePair<Enum, string>> oList = new List<KeyValuePair<Enum, string>>();
            foreach (FieldInfo oField in EnumType.GetFields(BindingFlags.Public | BindingFlags.Static))
            {
                EnumDescriptionAttribute oDescription = (EnumDescriptionAttribute)Attribute.GetCustomAttribute(oField, typeof(EnumDescriptionAttribute));
                if (oDescription == null && DescribedOnly)
                    continue;
                oList.Add(new KeyValuePair<Enum, string>((Enum)oField.GetValue(null), oDescription != null ? oDescription.Description : oField.Name));
            }
            return oList;
        }
    }
}
