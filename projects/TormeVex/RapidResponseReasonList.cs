/*
 * A plain list of RapidResponseReason entries, no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class RapidResponseReasonList : List<RapidResponseReason>
    {
    }
}
