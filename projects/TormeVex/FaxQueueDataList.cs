/*
 * A list of FaxQueueData entries that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class FaxQueueDataList : List<FaxQueueData>
    {
    }
}
