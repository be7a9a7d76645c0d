/*
 * A list type for LineItemOptionsDatum entries that adds no members.
 */
using System.Collections.Generic;

namespace ZALDETIA.DealerIntegration.Framework
{
    public class LineItemOptionsDatumList : List<LineItemOptionsDatum>
    {
    }
}
