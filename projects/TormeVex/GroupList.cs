/*
 * A list of user groups, kept in the order they were added.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class GroupList : List<Group>
    {
    }
}
