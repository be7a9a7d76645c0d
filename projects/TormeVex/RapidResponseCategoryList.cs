/*
 * A plain list of RapidResponseCategory entries, no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class RapidResponseCategoryList : List<RapidResponseCategory>
    {
    }
}
