using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AShipDateExclusionMessage
    {
        public long ID { get; set; }


    }
}
