/*
 * A list of business segments that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class BusinessSegmentList : List<BusinessSegment>
    {
    }
}
