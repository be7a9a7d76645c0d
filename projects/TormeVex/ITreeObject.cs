namespace TormeVex
{
    /// <summary>
    /// Node in an ordered tree, linked to its parent by ParentTreeID and placed among siblings by
    /// TreeOrder.
    /// </summary>
    public interface ITreeObject
    {
        // Public Properties (3) 
        #region Public Properties

        /// <summary>
        /// Gets or sets the parent tree ID.
        /// </summary>
        /// <value>The parent tree ID.</value>
        int ParentTreeID { get; set; }
        /// <summary>
        /// Gets or sets the tree order.
        /// </summary>
        /// <value>The tree order.</value>
        int TreeOrder { get; set; }
        /// <summary>
        /// Gets the type.
        /// </summary>
        /// <value>The type.</value>
        InTreeTypes Type { get;}
        #endregion Public Properties

    }
}
