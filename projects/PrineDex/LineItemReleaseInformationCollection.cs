using System.Collections.ObjectModel;

namespace PrineDex
{
    /// <summary>
    /// Collection of type LineItemReleaseInformation
    /// </summary>
    public class LineItemReleaseInformationCollection : ObservableCollection<LineItemReleaseInformation>
    {
        /// <summary>
        /// Initializes a new instance of the &lt;LineItemReleaseInformationCollection&gt; class.
        /// </summary>
        public LineItemReleaseInformationCollection()
        {
            //No code required
        }
        /// <summary>
        /// Initializes a new instance of the &lt;LineItemReleaseInformationCollection&gt; class.
        /// </summary>
        /// <param name="inList">List to initialize the new collection with</param>
        public LineItemReleaseInformationCollection(System.Collections.Generic.IEnumerable<LineItemReleaseInformation> inList): this()
        {
            // Items are added one at a time, so each Add raises its own collection-changed event.
            foreach (LineItemReleaseInformation c in inList)
            {
                this.Add(c);
            }
        }
    }
}
