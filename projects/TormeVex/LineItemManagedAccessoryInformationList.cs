/*
 * A List<LineItemManagedAccessoryInformation> under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class LineItemManagedAccessoryInformationList : List<LineItemManagedAccessoryInformation>
    {
    }
}
