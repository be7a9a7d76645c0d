namespace ResourceSchedulingClassLibrary
{
    /// <summary>The outcome of an appointment's constraint checks: it may be saved, the user is warned
    /// and may go on, or it may not be saved.</summary>
    public enum ConstraintCheck
    {
        Passed,
        Warning,
        Failed
    }
}
