namespace ResourceSchedulingClassLibrary
{
    /// <summary>The kind of a schedulable user; the server stores it as its number.</summary>
    public enum ContactType
    {
    }
}
