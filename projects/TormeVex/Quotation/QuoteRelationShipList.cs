/*
 * A plain List of QuoteRelationShip links with no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class QuoteRelationShipList : List<QuoteRelationShip> { }
}
