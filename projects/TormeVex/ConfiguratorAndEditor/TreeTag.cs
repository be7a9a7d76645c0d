namespace TormeVex.ConfiguratorAndEditor
{
    /// <summary>A tag of a product tree node that the user's security hides.</summary>
    public partial class TreeTag
    {

        public string Name { get; set; }

        public string Value { get; set; }
    }
}
