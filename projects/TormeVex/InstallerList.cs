using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The installers read from the server.</summary>
    public class InstallerList : List<Installer>
    {
    }
}
