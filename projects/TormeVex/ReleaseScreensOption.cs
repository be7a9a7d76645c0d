namespace TormeVex
{
    public enum ReleaseScreensOption
    {
        // A bit of the client's stored option (ZALDETIA.AdministrativeUI's client form stores 0, 1 and 3); ZALDETIA.RemoteDataAccessSQL tests it as a flag.
        ReleaseAllScreens = 2,
        // The form's combo indexes 0, 1 and 2 stand for the stored 0, 1 and 3, read as the first names and saved as the second.
        DoNotRelease = 0,
        AlwaysRelease = 0,
        UseSystemDefault = 1,
        ReleaseAfterPartialPayment = 1,
        ReleaseAfterFullPayment = 3,

    }
}
