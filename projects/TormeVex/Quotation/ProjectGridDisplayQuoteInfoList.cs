/*
 * The quotes shown in a project grid, with field metadata that only the constructor can set.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class ProjectGridDisplayQuoteInfoList : List<ProjectGridDisplayQuoteInfo>
    {
        /// <summary>The fields the project grid shows for each quote.</summary>
        public DisplayFieldMetaDataList MetaData { get; }

        /// <summary>
        /// Leaves MetaData null, and with no setter it stays null.
        /// </summary>
        public ProjectGridDisplayQuoteInfoList()
        {
        }

        public ProjectGridDisplayQuoteInfoList(DisplayFieldMetaDataList metaData)
        {
            MetaData = metaData;
        }

        public bool ContainsQuote(Guid quoteID)
        {
            return Exists(q => q.QuoteID == quoteID);
        }

    }
}
