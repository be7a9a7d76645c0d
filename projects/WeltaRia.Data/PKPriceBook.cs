namespace WeltaRia.Data
{
    /// <summary>A price book of a brand.</summary>
    public class PKPriceBook
    {
        public PKPriceBook(int id, string name)
        {
            ID = id;
            Name = name;
        }

        public int ID { get; }
        public string Name { get; }
    }
}
