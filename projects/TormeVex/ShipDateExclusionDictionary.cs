/*
 * Maps dates to lists of exclusion messages. Keys match on the exact DateTime, including the time
 * of day.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ShipDateExclusionDictionary : Dictionary<DateTime, ShipDateExclusionMessageList>
    {



    }
}
