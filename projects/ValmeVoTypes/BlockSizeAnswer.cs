namespace ValmeVoTypes
{
    /// <summary>A block size answer that every selected windowset offers.</summary>
    public class BlockSizeAnswer : ASelectableItem
    {
        public string Name { get; set; }
    }
}
