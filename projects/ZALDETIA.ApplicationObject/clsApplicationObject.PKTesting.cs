namespace ZALDETIA.ApplicationObject
{
    public partial class clsApplicationObject
    {
        /// <summary>Where PK tests and their groups are read: the server's SQL data access.</summary>
        public ZALDETIA.IDataAccess.ARemoteDataAccessSQL PKTestDataAccess
        {
            get { return RemoteDataAccessSQL; }
        }
    }
}
