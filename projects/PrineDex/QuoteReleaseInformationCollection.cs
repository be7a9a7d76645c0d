using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace PrineDex
{
    /// <summary>
    /// Collection of type QuoteReleaseInformation
    /// </summary>
    public class QuoteReleaseInformationCollection : ObservableCollection<QuoteReleaseInformation>
    {
        /// <summary>
        /// Initializes a new instance of the &lt;QuoteReleaseInformationCollection&gt; class.
        /// </summary>
        public QuoteReleaseInformationCollection()
        {
            //No code required
        }
        /// <summary>
        /// Initializes a new instance of the &lt;QuoteReleaseInformationCollection&gt; class.
        /// </summary>
        /// <param name="inList">List to initialize the new collection with</param>
        public QuoteReleaseInformationCollection(System.Collections.Generic.IEnumerable<QuoteReleaseInformation> inList): this()
        {
            foreach (QuoteReleaseInformation c in inList)
            {
                this.Add(c);
            }
        }
        /// <summary>
        /// Whether there is onselected line item
        /// </summary>
        public bool HasSelectedLines
        {
            // Returns true on the first selected line in any quote. An empty collection gives
            // false.
            get
            {
                foreach (QuoteReleaseInformation quote in this)
                {
                    foreach (LineItemReleaseInformation line in quote.LineItems)
                    {
                        if (line.IsSelected)
                            return true;
                    }
                }
                return false;
            }
        }
        /// <summary>
        /// Clone content
        /// </summary>
        /// <returns>Return colone of content</returns>
        public QuoteReleaseInformationCollection Clone()
        {
            // A deep copy: each quote and each of its lines is cloned, so edits to the copy leave
            // the original as it was.
            QuoteReleaseInformationCollection quoteClone = new QuoteReleaseInformationCollection();
            foreach (QuoteReleaseInformation quote in this)
                quoteClone.Add(quote.Clone());
            return quoteClone;
        }
    }
}
