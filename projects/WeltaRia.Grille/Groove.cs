/*
 * Holds a stained-glass groove type's ID, name and description.
 */
namespace WeltaRia
{
    /// <summary>A stained-glass groove type.</summary>
    public class Groove
    {

        public int ID { get; set; }

        public string Name { get; set; }

        public string Description { get; set; }
    }
}
