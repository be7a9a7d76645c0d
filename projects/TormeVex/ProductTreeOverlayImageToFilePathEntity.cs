/*
 * Plain data record pairing an integer ID with an image location string.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ProductTreeOverlayImageToFilePathEntity
    {
        public int ID { get; set; }
        public string ImageLocation { get; set; }

    }
}
