/*
 * A List of ResponsibilityCode that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ResponsibilityCodeList : List<ResponsibilityCode>
    {
    }
}
