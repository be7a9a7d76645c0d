/*
 * Plain data record holding a brand ID, a tree node ID and its byte type, an image ID, and start
 * and end dates.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ProductTreeOverlayImageRuleEntity
    {
        public int BrandId { get; set; }
        public int TreeNodeId { get; set; }
        public int ImageId { get; set; }
        public byte TreeNodeType { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }

    }
}
