using System;

namespace TormeVex.NameValue
{
    /// <summary>A name with its GUID, such as a client.</summary>
    public partial class NameGUID
    {
        public Guid ID { get; set; }
        public string Name { get; set; }

        /// <summary>The name, as a list or box shows the item (the PK test harness's client box sets no display member).</summary>
        public override string ToString() { return Name; }
    }
}
