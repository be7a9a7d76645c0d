/*
 * Plain settable data for one quick code: its place and names in the product tree, its kind, size,
 * brand and window-set identifiers, and its text, with no logic of its own.
 */
using System;

namespace WeltaRia
{
    /// <summary>A quick code: a saved set of answers offered in the product tree.</summary>
    public class QuickCode
    {

        /// <summary>
        /// QuickCodeComparer orders quick codes by this value alone.
        /// </summary>
        public int TreeOrder { get; set; }

        public Guid ID { get; set; }

        public QuickCodeTypes QuickCodeType { get; set; }

        public bool StopAtLayout { get; set; }

        public float Height { get; set; }

        public float Width { get; set; }

        public int BrandID { get; set; }

        public int NumberWide { get; set; }

        public int TreeID { get; set; }

        public int WSID { get; set; }

        public string Code { get; set; }

        public string Description { get; set; }

        public string GroupName { get; set; }

        public string ProductTreeDisplayName { get; set; }

        public string ProductTreeImageRelativePath { get; set; }
    }
}
