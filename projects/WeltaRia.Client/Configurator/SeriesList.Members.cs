namespace WeltaRia
{
    public partial class SeriesList
    {
        /// <summary>
        /// Adds the series of the list's XML (each with its name, brand and window sets). Nothing in
        /// the tree dates a series or ties it to a client, so the last two arguments are not read.
        /// </summary>
        public void LoadSerialization(string xml, bool useProductGroupDates, System.Guid clientID)
        {
            TormeVex.ModelData.FromXml(this, xml);
        }
    }
}
