using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ShipDateExclusionDictionary
    {
        public List<TormeVex.ShipDateExclusionMessageList> Values { get; set; }

    }
}
