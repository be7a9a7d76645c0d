/*
 * Fills an existing repository, such as the shared Instance, in place from XML through
 * ModelData.FromXml.
 */
namespace TormeVex
{
    public partial class ProdNodeImageOverlayRepository
    {
        /// <summary>Reads back what GetSerialization wrote.</summary>
        public void LoadSerialization(string serialization)
        {
            ModelData.FromXml(this, serialization);
        }
    }
}
