using System;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// This enum is obsolete, but retained for backwards compatibility in old PKs.
    /// </summary>
    [Obsolete("The CallParadigmMode enumeration is obsolete, but is being kept in case it is referenced by a PK released prior to 3034.", true)]
    public enum CallParadigmMode
    {
        /// <summary>
        /// Values are fixed so that stored or compiled references keep their meaning; the type is
        /// marked obsolete as an error, so any new use fails to compile.
        /// </summary>
        Local = 0,
        Remote = 1,
    }
}
