using System;

namespace TormeVex.NameValue
{
    /// <summary>A name with its GUID, such as a client.</summary>
    public partial class NameGUID
    {
        public Guid ID { get; set; }
        public string Name { get; set; }
    }
}
