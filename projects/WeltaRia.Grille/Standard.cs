using System;

namespace WeltaRia
{
    /// <summary>A standard size of a window set or window: its name, size and saved answers.</summary>
    public class Standard
    {

        public Guid GroupID { get; set; }

        public Guid ID { get; set; }

        public StandardTypes standardType { get; set; }

        public bool Visible { get; set; }

        public float Height { get; set; }

        public float Width { get; set; }

        public int HashCode { get; set; }

        public int NumberWide { get; set; }

        public string Name { get; set; }
    }
}
