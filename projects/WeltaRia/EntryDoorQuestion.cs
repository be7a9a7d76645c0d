namespace WeltaRia
{
    /// <summary>A question assigned to an entry door group.</summary>
    public class EntryDoorQuestion
    {
    }
}
