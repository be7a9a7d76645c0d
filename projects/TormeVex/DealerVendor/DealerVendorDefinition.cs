/*
 * Describes one dealer vendor: status, kind, ID, name, icon, remote login details and caching
 * settings, with the icon kept as PNG bytes.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.DealerVendor
{
    public class DealerVendorDefinition
    {
        public DealerVendorStatus Status { get; set; }
        public DealerVendorType Type { get; set; }


        public int ID { get; set; }
        public string Name { get; set; }
        public byte[] IconComp { get; set; }

        /// <summary>The icon, kept in IconComp as PNG bytes (null: none).</summary>
        public System.Drawing.Image Icon
        {
            // Each get decodes IconComp into a new Image, so every call returns a fresh copy.
            get { return IconComp == null ? null : System.Drawing.Image.FromStream(new System.IO.MemoryStream(IconComp)); }
            set
            {
                if (value == null)
                {
                    IconComp = null;
                    return;
                }
                // An image of any format is re-encoded as PNG before its bytes replace IconComp; a
                // null value clears the bytes.
                using (System.IO.MemoryStream stream = new System.IO.MemoryStream())
                {
                    value.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
                    IconComp = stream.ToArray();
                }
            }
        }
        public bool LoginRemotely { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public string InstallLocation { get; set; }
        public bool EnableCaching { get; set; }
        public int CachePriority { get; set; }

    }
}
