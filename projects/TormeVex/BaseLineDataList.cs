/*
 * A list of test baseline records that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class BaseLineDataList : List<BaseLineData>
    {
    }
}
