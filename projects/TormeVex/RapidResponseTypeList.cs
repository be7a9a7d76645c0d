/*
 * A plain list of RapidResponseType entries, no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class RapidResponseTypeList : List<RapidResponseType>
    {
    }
}
