/*
 * Builds two-way maps between table column names and NFRCFields members. The constructor keeps
 * only the columns that Enum.TryParse accepts, ignoring case, and skips all others. The CPD
 * mappings are set separately, and the table type is set separately when the parameterless
 * constructor is used.
 */
using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia.Data
{
    /// <summary>The columns of the NFRC ratings table, found on first use.</summary>
    internal class NFRCRatingsDynamicTableColumnMappings
    {

        public Dictionary<int, string> CPDIACodeReverseMapping { get; set; }

        public Dictionary<int, string> CPDManufacturerIdentifierReverseMapping { get; set; }

        public Dictionary<string, int> CPDIACodeMapping { get; set; }

        public Dictionary<string, int> CPDManufacturerIdentifierMapping { get; set; }

        public NFRCRatingsTableTypes NFRCRatingsTableType { get; set; }

        /// <summary>
        /// Both name maps are read-only and start empty, so the parameterless constructor leaves
        /// them empty.
        /// </summary>
        public Dictionary<string, NFRCFields> NameToTypeMapping { get; } = new Dictionary<string, NFRCFields>();

        public Dictionary<NFRCFields, string> TypeToNameMapping { get; } = new Dictionary<NFRCFields, string>();

        public NFRCRatingsDynamicTableColumnMappings()
        {
        }

        /// <summary>The mappings of the table's columns named after NFRC fields, for the table of that type.</summary>
        public NFRCRatingsDynamicTableColumnMappings(IEnumerable<string> columns, NFRCRatingsTableTypes tableType)
        {
            NFRCRatingsTableType = tableType;
            foreach (string column in columns)
            {
                NFRCFields field;
                // Enum.TryParse also accepts numeric text, so a column whose name is a number is
                // mapped too.
                if (Enum.TryParse(column, true, out field))
                {
                    NameToTypeMapping[column] = field;
                    // If two columns parse to the same field, for example names that differ only
                    // in case, both stay in NameToTypeMapping but this map keeps the later one.
                    TypeToNameMapping[field] = column;
                }
            }
        }
    }
}
