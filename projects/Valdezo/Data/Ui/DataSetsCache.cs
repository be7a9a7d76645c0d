using System;
using System.Collections;

namespace Valdezo.Data.Ui
{
    /// <summary>
    /// Data sets cache
    /// </summary>
    public class DataSetsCache
    {
        private ArrayList dataSets;

        /// <summary>
        /// Create an instance of the cache
        /// </summary>
        public DataSetsCache()
        { 
            
        }
        /// <summary>
        /// Insert a new data
        /// </summary>
        /// <param name="o"></param>
        public void Add(Object o)
        {
            // Contains uses Equals, so an object equal to one already held is not added again. The
            // check is a linear scan.
            if ( !this.DataSets.Contains( o ))
                this.DataSets.Add( o );
        }
        /// <summary>
        /// Gets/Sets the dataset structure
        /// </summary>
        public System.Collections.ArrayList DataSets
        {
            get 
            {
                // The list is created lazily so Add works without the setter. Setting null makes
                // the next get create a new empty list.
                if (this.dataSets == null)
                    this.dataSets = new ArrayList();
                return this.dataSets;
            }
            set { this.dataSets = value; }
        }
    }
}
