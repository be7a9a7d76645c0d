namespace ZALDETIA.IDataAccess
{
    /// <summary>The client list as the contact tabs read it through IDataAccess (an ArrayList of NameGUID).</summary>
    public abstract partial class ARemoteDataAccessSQL
    {
        System.Collections.ArrayList IDataAccess.GetClientsForUser(System.Guid UserID, bool bManufacturer, bool DisplayIntegrationID)
        {
            return new System.Collections.ArrayList(GetClientsForUser(UserID, bManufacturer, DisplayIntegrationID));
        }
    }
}
