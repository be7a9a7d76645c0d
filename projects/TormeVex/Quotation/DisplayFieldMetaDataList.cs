/*
 * A list of display field entries that can report whether any entry has a given field type.
 */
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class DisplayFieldMetaDataList : List<DisplayFieldMetaData>
    {
        public bool ContainsType(ProjectTreeFieldType fieldType)
        {
            // Exists stops at the first match; an empty list gives false.
            return Exists(field => field.FieldType == fieldType);
        }

    }
}
