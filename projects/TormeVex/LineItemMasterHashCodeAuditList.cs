/*
 * A List<LineItemMasterHashCodeAudit> under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class LineItemMasterHashCodeAuditList : List<LineItemMasterHashCodeAudit>
    {
    }
}
