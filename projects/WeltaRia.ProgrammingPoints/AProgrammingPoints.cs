namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// The base of a customer's programming points: the hooks that the quoting host raises with the
    /// parameter classes of this library. A customer assembly derives from it and overrides the hooks
    /// it needs; the host loads that class by name and raises the hooks on it.
    /// </summary>
    public abstract class AProgrammingPoints
    {
    }
}
