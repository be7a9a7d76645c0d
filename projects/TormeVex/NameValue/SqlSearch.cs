/*
 * Holds one search: the text sought, a field name and that field's type.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.NameValue
{
    public class SqlSearch
    {
        public string Search { get; set; }

        public string FieldName { get; set; }
        public System.Type FieldType { get; set; }

    }
}
