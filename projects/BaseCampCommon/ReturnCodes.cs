namespace BaseCampCommon
{
    /// <summary>Outcome of a call to the Base Camp web services.</summary>
    public enum ReturnCodes
    {
        NetworkProblems,
        Success,
        ServerError
    }
}
