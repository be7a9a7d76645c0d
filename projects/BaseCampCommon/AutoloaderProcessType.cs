/*
 * Names two Autoloader process kinds, numbered 0 and 1 by declaration order.
 */
namespace BaseCampCommon
{
    public enum AutoloaderProcessType
    {
        Autoloader,
        AutoloaderUpdater
    }
}
