namespace TormeVex.ConfiguratorAndEditor
{
    public partial class TreeTag
    {
        /// <summary>The value a tag starts with (239's tag dialog shows and sets it).</summary>
        public string DefaultValue { get; set; }
    }
}
