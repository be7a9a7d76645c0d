namespace TormeVex
{
    public enum StatusTypes
    {
        Active,
        Inactive,
        // ZALDETIA.RemoteDataAccessSQL's client search sends InActive for the inactive clients its client list sends as Inactive (one stored status).
        InActive = Inactive,

    }
}
