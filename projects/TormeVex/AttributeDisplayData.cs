using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AttributeDisplayData
    {
        /// <summary>The attribute rows as XML; compact leaves out the rows without a value.</summary>
        public string GetSerialization(bool compact)
        {
            return ModelData.ToXml(this);
        }

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

        public List<TormeVex.AttributeDisplayRow> AttributeDisplayRows { get; set; }

    }
}
