/*
 * A named, ordered line group of a touch quote; BrandID is nullable, so null means no brand.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class TouchQuoteLineGroup
    {
        public Guid ID { get; set; }
        public string Name { get; set; }
        public int Order { get; set; }
        public int ZALRINEXCategoryID { get; set; }
        public Guid SourceID { get; set; }
        public int? BrandID { get; set; }


    }
}
