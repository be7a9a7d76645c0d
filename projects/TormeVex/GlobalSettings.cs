using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The server-wide settings by name.</summary>
    public class GlobalSettings : Dictionary<string, GlobalSetting>
    {
    }
}
