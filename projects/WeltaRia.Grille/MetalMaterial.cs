/*
 * Holds a metal material's ID, name and description, all freely settable.
 */
namespace WeltaRia
{
    /// <summary>A stained-glass metal material.</summary>
    public class MetalMaterial
    {

        public int ID { get; set; }

        public string Name { get; set; }

        public string Description { get; set; }
    }
}
