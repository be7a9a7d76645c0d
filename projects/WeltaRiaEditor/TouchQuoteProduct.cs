/*
 * Describes a product with names, an image, a sort order, a step set ID, an enabled flag and a set
 * of window set IDs. It can copy itself with its own image array and its own set.
 */
using System;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
    public class TouchQuoteProduct
    {
        public TouchQuoteProduct()
        {
            Windowsets = new HashSet<int>();
        }

        public int Id { get; set; }
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
        public byte[] Image { get; set; }
        public int SortOrder { get; set; }
        public int StepSetID { get; set; }
        public bool Enabled { get; set; }
        public HashSet<int> Windowsets { get; set; }

        public TouchQuoteProduct Clone()
        {
            TouchQuoteProduct retval = new TouchQuoteProduct()
            {
                BackendName = this.BackendName,
                DisplayName = this.DisplayName,
                Enabled = this.Enabled,
                Id = this.Id,
                SortOrder = this.SortOrder,
                StepSetID = this.StepSetID
            };

            // A null image stays null in the copy.
            if (this.Image != null)
            {
                retval.Image = (byte[])this.Image.Clone();
            }

            // An empty set leaves the copy with the new empty set from its constructor; a null
            // Windowsets would throw at Count.
            if (this.Windowsets.Count > 0)
            {
                int[] arrayValues = new int[this.Windowsets.Count];
                this.Windowsets.CopyTo(arrayValues);
                retval.Windowsets = new HashSet<int>(arrayValues);
            }

            return retval;
        }

    }
}
