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

        /// <summary>The row's label: the same text as Name.</summary>
        public string Label { get { return Name; } set { Name = value; } }

        /// <summary>The row's value: the same text as Value.</summary>
        public string Attribute { get { return Value; } set { Value = value; } }

        /// <summary>The icons a DropDownImageList row shows beside its value.</summary>
        public System.Windows.Forms.ImageList ImageListIcon { get; } = new System.Windows.Forms.ImageList();
    }
}
