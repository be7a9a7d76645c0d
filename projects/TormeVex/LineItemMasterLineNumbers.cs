using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class LineItemMasterLineNumbers : Dictionary<int, int>
    {
        /// <summary>Records the line number a line item master carried, by its number.</summary>
        public void AddItem(int masterNumber, int lineNumber)
        {
            this[masterNumber] = lineNumber;
        }

    }
}
