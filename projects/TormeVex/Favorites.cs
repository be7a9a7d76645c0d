using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Favorites
    {
        public int Count { get; set; }

    }
}
