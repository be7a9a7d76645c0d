/*
 * A List of ProductBuilderRecord that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ProductBuilderRecordList : List<ProductBuilderRecord>
    {
    }
}
