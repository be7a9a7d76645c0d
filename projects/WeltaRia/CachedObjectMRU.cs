namespace WeltaRia
{
    /// <summary>
    /// How recently one PK object of a brand was used: the higher MRUNumber, the more recent. A PK
    /// library's entry also names its class.
    /// </summary>
    public class CachedObjectMRU
    {
        public int ID { get; set; }
        public int BrandID { get; set; }
        public int MRUNumber { get; set; }
        public string ClassName { get; set; }
    }
}
