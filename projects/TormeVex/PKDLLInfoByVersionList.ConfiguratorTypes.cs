namespace TormeVex
{
    public partial class PKDLLInfoByVersionList
    {
        /// <summary>The entries of a list's XML serialization; with Replace, in place of those the list held.</summary>
        public void LoadSerialization(string xml, bool Replace)
        {
            if (Replace)
            {
                Clear();
            }
            LoadSerialization(xml);
        }
    }
}
