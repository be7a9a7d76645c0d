namespace WeltaRia.Data
{
    /// <summary>A group of preferences.</summary>
    public class PreferenceGroup
    {
    }
}
