using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TranslationTables
    {
        public static string Stocks { get; set; }
        public static string Features { get; set; }

    }
}
