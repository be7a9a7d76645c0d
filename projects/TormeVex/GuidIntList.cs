/*
 * A list of Guid and int key pairs, kept in the order they were added.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class GuidIntList : List<GuidInt>
    {
    }
}
