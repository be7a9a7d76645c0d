namespace ZALDETIA.RemoteDataAccessSQL
{
    public class RemoteDataAccessSQLResources
    {
    }
}
