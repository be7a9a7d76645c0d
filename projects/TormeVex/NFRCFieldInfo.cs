namespace TormeVex
{
    /// <summary>An NFRC field a lookup matches on: its value and how it is compared.</summary>
    public class NFRCFieldInfo
    {
        public NFRCFieldInfo() { }

        /// <summary>A field the PK's NFRC rules set (its ID and value), as the generated rules make it.</summary>
        public NFRCFieldInfo(string id, string value) { SetData(id, value); }

        public void SetData(string id, string value) { ID = id; Value = value; }

        public string ID { get; set; }

        public string Value { get; set; }
    }
}
