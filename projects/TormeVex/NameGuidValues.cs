using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class NameGuidValues : List<NameGuidValue>
    {


        public int Count { get; set; }

    }
}
