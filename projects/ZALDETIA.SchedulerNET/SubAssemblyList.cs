using System.Collections;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The sub-assemblies of a work order (SubAssembly items), as its Assemblies list holds them.</summary>
    public class SubAssemblyList : ArrayList
    {
    }
}
