namespace WeltaRia
{
    /// <summary>
    /// Stand-in: the sun room configurator, which a configurator version whose class is SunRoom
    /// loads (WeltaRia.Client's CreateConfigurator), is in no given file. It runs the window-and-door configurator
    /// so that such a version opens (README, WeltaRia.Client).
    /// </summary>
    public partial class SunRoomConfigurator : WindowAndDoorConfigurator
    {
    }
}
