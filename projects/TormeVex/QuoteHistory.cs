using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteHistory
    {
        public string History { get; set; }

    }
}
