/*
 * Holds a work center's ID, name, department, description and maximum capacity as plain settable
 * properties.
 */
namespace WeltaRia.Data
{
    /// <summary>A work center of a brand.</summary>
    public class AWorkCenter
    {

        public float MaxCapacity { get; set; }

        public int ID { get; set; }

        public string Dept { get; set; }

        public string Description { get; set; }

        public string Name { get; set; }
    }
}
