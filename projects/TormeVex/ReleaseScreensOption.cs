namespace TormeVex
{
    public enum ReleaseScreensOption
    {
        // A bit of the client's stored option (032's client form stores 0, 1 and 3); 173 tests it as a flag.
        ReleaseAllScreens = 2,

    }
}
