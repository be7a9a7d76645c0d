namespace TormeVex.ConfiguratorAndEditor
{
    public partial class TreeTag
    {
        /// <summary>The value a tag starts with (the editor's tag dialog shows and sets it).</summary>
        public string DefaultValue { get; set; }
    }
}
