namespace WeltaRia
{
    /// <summary>One attribute record of a product group: its three keys, value and dates.</summary>
    public partial class FullAttributeRecord
    {

        public FullAttributeRecord(int groupID, string attr1, string attr2, string attr3, string attrValue)
        {
            GroupID = groupID;
            Attr1 = attr1;
            Attr2 = attr2;
            Attr3 = attr3;
            AttrValue = attrValue;
        }

        public int GroupID { get; set; }

        public string Attr1 { get; set; }

        public string Attr2 { get; set; }

        public string Attr3 { get; set; }

        public string AttrValue { get; set; }
    }
}
