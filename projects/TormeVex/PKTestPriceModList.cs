/*
 * A plain list of price modifiers with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PKTestPriceModList : List<PKTestPriceMod>
    {
    }
}
