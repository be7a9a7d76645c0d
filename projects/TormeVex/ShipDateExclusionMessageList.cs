/*
 * A list of ship date exclusion messages, used as the dictionary's values.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ShipDateExclusionMessageList : List<AShipDateExclusionMessage>
    {
    }
}
