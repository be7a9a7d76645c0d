using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestCaseResults
    {
        public int Type { get; set; }

    }
}
