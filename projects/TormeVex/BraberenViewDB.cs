/*
 * The stored row of a view, with its field list still held as DefinitionXML text for
 * BraberenViewFields to read.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class BraberenViewDB
    {
        public int ViewID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public BraberenViewTypes BraberenViewType { get; set; }
        public bool IsDefault { get; set; }
        public bool GroupChildren { get; set; }
        public string DefinitionXML { get; set; }

    }
}
