/*
 * Holds one display field's type, which is the enum's default until set.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class DisplayFieldMetaData
    {
        public ProjectTreeFieldType FieldType { get; set; }

    }
}
