namespace TormeVex
{
    public enum ReleaseScreensOption
    {
        ReleaseAllScreens,

    }
}
