using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class DisplayFieldMetaData
    {
        public string FieldType { get; set; }

    }
}
