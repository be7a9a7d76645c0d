using System;
using System.Collections.Generic;
using System.Drawing;

namespace ZALDETIA.Controls.PropControl
{
    /// <summary>One row of a PropControl: a name and its value.</summary>
    public class PropAttributeItem
    {
        public PropAttributeItem(string name, string value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; set; }
        public string Value { get; set; }
        public PropAttributeType Type { get; set; }
        public List<string> Values { get; } = new List<string>();
        public Guid ID { get; set; }
        public bool Locked { get; set; }
        public Color BackGroundColor { get; set; } = SystemColors.Window;
        public object Tag { get; set; }
    }
}
