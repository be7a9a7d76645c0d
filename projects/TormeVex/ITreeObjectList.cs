namespace TormeVex
{ 
    /// <summary>
    /// Operations that keep parent links and sibling order consistent across a list of tree
    /// objects.
    /// </summary>
    public interface ITreeObjectList
    { 
        // Public Methods (3) 
        #region Public Methods

        /// <summary>
        /// Replaces the parent tree ID.
        /// </summary>
        /// <param name="OldTreeID">The old tree ID.</param>
        /// <param name="NewTreeID">The new tree ID.</param>
        void ReplaceParentTreeID(int OldTreeID, int NewTreeID);
        
        /// <summary>
        /// Sets the parent tree ID.
        /// </summary>
        /// <param name="TreeID">The tree ID.</param>
        void SetParentTreeID(int TreeID);
        

        /// <summary>
        /// Updates the order.
        /// </summary>
        void UpdateOrder();
        #endregion
    }
}
