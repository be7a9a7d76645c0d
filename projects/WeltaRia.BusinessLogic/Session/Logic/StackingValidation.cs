namespace WeltaRia.BusinessLogic
{
    /// <summary>The outcome of checking the mulling sites chosen for a stack: OK, or an error that blocks the stack.</summary>
    public enum StackingValidation
    {
        OK,
        HardError
    }
}
