namespace TormeVex
{
    /// <summary>An NFRC field a lookup matches on: its value and how it is compared.</summary>
    public class NFRCFieldInfo
    {

        public string ID { get; set; }

        public string Value { get; set; }
    }
}
