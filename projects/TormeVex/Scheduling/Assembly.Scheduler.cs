namespace TormeVex.Scheduling
{
    /// <summary>An assembly of a work order (no given file holds it; the rework scan lists a work order's
    /// assemblies): its name and description and the assembly it is part of (0 at the top).</summary>
    public class Assembly
    {
        public int AssemblyID { get; set; }
        public int ParentAssemblyID { get; set; }
        public string AssemblyName { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
    }
}
