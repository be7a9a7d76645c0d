/*
 * Groups the image overlays for one product tree node of one brand, identified by brand ID, node
 * ID and node type, all set by the constructor.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class ProdNodeImageOverlay
    {
        public int BrandID { get; set; }
        public int TreeNodeID { get; set; }
        public InTreeTypes TreeNodeType { get; set; }
        public List<IImageOverlay> ImageOverlays { get; set; }

        public ProdNodeImageOverlay(int brandID, int treeNodeID, InTreeTypes treeNodeType, List<IImageOverlay> imageOverlays)
        {
            BrandID = brandID;
            TreeNodeID = treeNodeID;
            TreeNodeType = treeNodeType;
            // The list is stored by reference, not copied, so later changes to it show here.
            ImageOverlays = imageOverlays;
        }

    }
}
