using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The global changes (or the configurator's preferences) in the order they apply.</summary>
    public partial class GlobalChangeList : List<GlobalChange>
    {
    }
}
