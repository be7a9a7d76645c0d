using TormeVex;

namespace WeltaRia.Data
{
    /// <summary>A node of a window set's image overlay tree.</summary>
    public class ImageOverlayTreeNode
    {

        public int ID { get; set; }

        public string Name { get; set; }

        public InTreeTypes TreeType { get; private set; }

        public void SetTreeType(InTreeTypes treeType)
        {
            TreeType = treeType;
        }
    }
}
