namespace WeltaRia
{
    public partial class DimensionList
    {
        /// <summary>Whether the list holds a dimension with this back-end name.</summary>
        public bool DimensionExists(string BackendName)
        {
            return this[BackendName] != null;
        }
    }
}
