namespace WeltaRia.Data
{
    /// <summary>An alternate description of a tree node.</summary>
    public class AlternateDescriptions
    {
    }
}
