namespace TormeVex
{
    /// <summary>Whether a report's script file is the standard one or a custom one.</summary>
    public enum ScriptReferenceType
    {
        Standard = 0,
        Custom = 1
    }
}
