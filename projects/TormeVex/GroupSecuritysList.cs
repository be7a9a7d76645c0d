/*
 * A list of group security records, kept in the order they were added.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class GroupSecuritysList : List<GroupSecuritys>
    {
    }
}
