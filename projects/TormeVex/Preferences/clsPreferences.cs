namespace TormeVex.Preferences
{
    /// <summary>One preference: a value the user or brand sets for a question or dimension.</summary>
    public class clsPreferences
    {
    }
}
