/*
 * Describes a stored photo by size, type and creation date, with separate storage account,
 * container and path for the photo and for its thumbnail.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class FENMEROWebViewPhoto
    {
        public int PhotoID { get; set; }
        public string Name { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public string Container { get; set; }
        public string Path { get; set; }
        public WcpViewPhotoType PhotoType { get; set; }
        public string StorageAccount { get; set; }
        public DateTime CreatedDate { get; set; }
        /// <summary>
        /// The thumbnail has its own account, container and path, so it can be stored apart from
        /// the full photo.
        /// </summary>
        public string ThumbnailContainer { get; set; }
        public string ThumbnailPath { get; set; }
        public string ThumbnailStorageAccount { get; set; }



    }
}
