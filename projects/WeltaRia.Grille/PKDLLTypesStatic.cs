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
        /// <summary>Adds to list each type whose flag is set, once (a type with no flag is never set).</summary>
        public static void ConvertFlagsToList(PKDLLTypesFlags flags, List<PKDLLTypes> list)
        {
            foreach (PKDLLTypes type in Enum.GetValues(typeof(PKDLLTypes)))
            {
                PKDLLTypesFlags flag;
                if (Enum.TryParse(type.ToString(), out flag) && (flags & flag) == flag && !list.Contains(type))
                {
                    list.Add(type);
                }
            }
        }
    }
}
