/*
 * Pairs an application kind from ApplicationTypes with its version number held as text.
 */
namespace ZALDETIA.AutoloaderLib
{
    public enum ApplicationTypes
    {
        Other,
        Braberen,
        Calnovio,
        Trackpoint
    }

    public struct ApplicationObj
    {
        public ApplicationTypes AppType;
        public string VersionNumber;
    }

}
