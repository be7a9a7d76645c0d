using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AttributeDisplayData
    {
        public List<TormeVex.AttributeDisplayRow> AttributeDisplayRows { get; set; }

    }
}
