using System.IO;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A system setting of a window set: its name and value.</summary>
    public class SystemSetting
    {

        public Guid ID { get; set; }

        public float Value { get; set; }

        public string Name { get; set; }
    }
}
