namespace TormeVex
{
    /// <summary>
    /// Implemented by objects whose contacts are synchronized on demand.
    /// </summary>
    public interface IContactSyncable
    {
        // Public Methods (1) 

        /// <summary>
        /// Performs the client contact sync for: ClientContacts, ClientShipTos, ClientUsers, ClientContractors.
        /// </summary>
        void PerformContactSync();
    }
}
