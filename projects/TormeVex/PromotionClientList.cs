/*
 * Named list of PromotionClient items that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PromotionClientList : List<PromotionClient>
    {
    }
}
