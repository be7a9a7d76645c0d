namespace TormeVex.ConfiguratorAndEditor
{
    /// <summary>The tags of product tree nodes that the user's security hides.</summary>
    public class TreeTagList : System.Collections.Generic.List<string>
    {
    }
}
