/*
 * Adds the node's ID, image location, start and end dates, type code and tree type to the partial
 * class, with SetTreeType as a method that sets TreeType.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public partial class ImageOverlayTreeNode
    {
        public InTreeTypes TreeType { get; set; }

        public void SetTreeType(InTreeTypes treeType)
        {
            TreeType = treeType;
        }

        public int ID { get; set; }
        public string ImageLocation { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public int Type { get; set; }

    }
}
