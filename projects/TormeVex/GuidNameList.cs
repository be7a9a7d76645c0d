/*
 * A list of Guid and name pairs, kept in the order they were added.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class GuidNameList : List<GuidName>
    {
    }
}
