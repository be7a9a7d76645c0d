using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class NameGuidValues
    {
        public int Count { get; set; }

    }
}
