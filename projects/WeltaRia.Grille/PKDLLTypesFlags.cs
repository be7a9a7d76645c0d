using System;

namespace TormeVex
{
    /// <summary>A set of <see cref="PKDLLTypes"/>, one flag each under the same name, as a configuration writes it ("Window, Advantage").</summary>
    [Flags]
    public enum PKDLLTypesFlags
    {
        None = 0,
        Common = 1 << 0,
        Library = 1 << 1,
        PKLibrary = 1 << 2,
        Window = 1 << 3,
        WindowGroup = 1 << 4,
        WindowSet = 1 << 5,
        GrilleApp = 1 << 6,
        GrilleEngine = 1 << 7,
        GrillePattern = 1 << 8,
        Parametric = 1 << 9,
        Wrap = 1 << 10,
        VBNET = 1 << 11,
        Advantage = 1 << 12,
        Attributes = 1 << 13,
        ProductLine = 1 << 14,
        MullWindowGroup = 1 << 15
    }
}
