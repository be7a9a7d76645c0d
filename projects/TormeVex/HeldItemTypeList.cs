/*
 * A list of held item types, kept in the order they were added.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class HeldItemTypeList : List<HeldItemType>
    {
    }
}
