/*
 * A list of FaxQueueSecondary entries that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class FaxQueueSecondaryList : List<FaxQueueSecondary>
    {
    }
}
