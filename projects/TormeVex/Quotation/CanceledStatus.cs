namespace TormeVex.Quotation
{
    /// <summary>Whether a line item is still on the order.</summary>
    public enum CanceledStatus
    {
        // ZALDETIA.RemoteDataAccessSQL's names of the two states: its save takes a canceled line as Line and a stored line not canceled as None
        // (ZALDETIA.RemoteDataAccessSQL's form of the save names them Canceled and NotCanceled). In this order Mono prints them as Canceled and Active.
        Line = 1,
        Canceled = 1,
        None = 0,
        Cancelled = Canceled,
        NotCanceled = Active,
        Active = 0
    }
}
