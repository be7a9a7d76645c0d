namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// The programming points the client runs when no customer assembly is configured: every hook
    /// as AProgrammingPoints answers it.
    /// </summary>
    public class ProgrammingPoints : AProgrammingPoints
    {
    }
}
