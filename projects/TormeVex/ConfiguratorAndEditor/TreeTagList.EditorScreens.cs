namespace TormeVex.ConfiguratorAndEditor
{
    public partial class TreeTagList
    {
        /// <summary>The tags as a tree node's tag text: each a TreeTag with its Name and Value, the form LoadSerialization reads.</summary>
        public string GetSerialization()
        {
            System.Xml.Linq.XElement tags = new System.Xml.Linq.XElement("TreeTags");
            foreach (TreeTag tag in this)
            {
                tags.Add(new System.Xml.Linq.XElement("TreeTag", new System.Xml.Linq.XElement("Name", tag.Name ?? ""), new System.Xml.Linq.XElement("Value", tag.Value ?? "")));
            }
            return tags.ToString(System.Xml.Linq.SaveOptions.DisableFormatting);
        }
    }
}
