namespace WeltaRia
{
    /// <summary>
    /// The quoting program's window set (the one the data access makes when the PK has no class
    /// for one). Its mulling and serialization are Windowset.cs and Windowset.GetSerialization.cs.
    /// </summary>
    public partial class Windowset : AWindowset
    {
        public Windowset()
        {
        }

        /// <summary>A window set that looks its values up through that data access.</summary>
        public Windowset(WeltaRia.Data.IDataAccess DataAccess)
        {
            this.DataAccess = DataAccess;
        }
    }
}
