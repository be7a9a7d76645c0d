using System.Collections;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>Conversions between <see cref="PKDLLTypesFlags"/> and <see cref="PKDLLTypes"/>.</summary>
    public static class PKDLLTypesStatic
    {
        /// <summary>Adds to list each type whose flag is set, once.</summary>
        public static void ConvertFlagsToList(PKDLLTypesFlags flags, List<PKDLLTypes> list)
        {
            foreach (PKDLLTypes type in Enum.GetValues(typeof(PKDLLTypes)))
            {
                PKDLLTypesFlags flag = (PKDLLTypesFlags)Enum.Parse(typeof(PKDLLTypesFlags), type.ToString());
                if ((flags & flag) == flag && !list.Contains(type))
                {
                    list.Add(type);
                }
            }
        }
    }
}
