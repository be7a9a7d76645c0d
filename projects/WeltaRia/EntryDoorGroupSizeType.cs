namespace WeltaRia
{
    /// <summary>How an entry door group's slabs are sized.</summary>
    public enum EntryDoorGroupSizeType
    {
        CallSize
    }
}
